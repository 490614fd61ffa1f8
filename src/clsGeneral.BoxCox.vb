' Fits a Box-Cox transform to the class's readings, then derives the transformed mean, standard
' deviation and spec limits. OptimizeLamda builds a log-likelihood sheet in the Excel instance
' objexcel and lets Solver choose lambda, storing it in d_lclOptimizedLamda.
' TransformDataForBoxCox uses that lambda to fill d_lclarrTransData from d_lclarrData.
' MeanForTranformedData and StdDevForTransData read that array, so they must run after the
' transform. TransformSpecLimit applies the same transform to a single limit, and errors in each
' routine go to DisplayError.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Friend Class clsGeneral
	
	Private Function OptimizeLamda() As Object
        Err.Clear()
        On Error GoTo ErrorHandler
        Dim i As Short
        Dim dLamda As Double
        dLamda = 0
		
		objexcel.Cells(1, 1) = "Lamda = "
		' Cell B1 holds lambda, starting at 1, and it is the cell Solver changes.
		objexcel.Cells(1, 2) = 1
		objexcel.Cells(2, 1) = "Xi"
		objexcel.Cells(2, 2) = "Xi(Lamda)"
        For i = 0 To l_lclNoOfReadings - 1
            objexcel.Cells(i + 3, 1) = d_lclarrData(i)
            ' Column B holds the Box-Cox value of each reading using lambda from B1. A negative
            ' reading is raised as -(|x|^λ). For example, x=4 with λ=0.5 gives (2-1)/0.5 = 2.
            objexcel.Cells(i + 3, 2).Formula = "=(IF(A" & i + 3 & "<0,-(ABS(A" & i + 3 & ")^B1),(A" & i + 3 & "^B1))-1)/B1"
        Next i
		objexcel.Cells(1, 3) = "X(Lamda)Bar ="
		' D1 is the mean of the transformed values in rows 3 to n+2.
		objexcel.Cells(1, 4).Formula = "=Average(B3:B" & 3 + (l_lclNoOfReadings - 1) & ")"
		objexcel.Cells(2, 3) = "Xi(Lamda) -X(Lamda)Bar"
		objexcel.Cells(2, 4) = "(Xi(Lamda) -X(Lamda)Bar)^2"
		objexcel.Cells(2, 5) = "(Xi(Lamda) -X(Lamda)Bar)^2/n"
		objexcel.Cells(1, 17) = "N"
		' R1 counts the numeric readings in column A and serves as n in columns E and J.
		objexcel.Cells(1, 18) = "=Count(A3:A" & 3 + (l_lclNoOfReadings - 1) & ")"
        For i = 0 To l_lclNoOfReadings - 1
            objexcel.Cells(i + 3, 3).Formula = "=(B" & i + 3 & "-D1)"
            objexcel.Cells(i + 3, 4).Formula = "=Power(ABS(C" & i + 3 & "),2)"
            ' Column E divides each squared deviation by n, so the sum in F1 is the variance with
            ' divisor n.
            objexcel.Cells(i + 3, 5).Formula = "=(D" & i + 3 & "/R1)"
        Next i
		objexcel.Cells(1, 5) = "sum((Xi(Lamda) -X(Lamda)Bar)^2)/n)"
		objexcel.Cells(1, 6).Formula = "=Sum(E3:E" & 3 + (l_lclNoOfReadings - 1) & ")"
		objexcel.Cells(1, 7) = "LN(sum((Xi(Lamda) -X(Lamda)Bar)^2)/n))"
		' If the variance is 0, the log is set to 0 instead of ln(0).
		objexcel.Cells(1, 8).Formula = "=if(F1=0,0,ln(F1))"
		objexcel.Cells(1, 9) = "(-n/2)*LN(sum((Xi(Lamda) -X(Lamda)Bar)^2)/n))"
		objexcel.Cells(1, 10).Formula = "=Product((-R1/" & 2 & "),H1)"
		objexcel.Cells(2, 6) = "ln(Xi)"
        For i = 0 To l_lclNoOfReadings - 1
            'UPGRADE_WARNING: Couldn't resolve default property of object objexcel.Cells(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If objexcel.Cells(i + 3, 1) <> 0 Then
                objexcel.Cells(i + 3, 6).Formula = "=ln(ABS(A" & i + 3 & "))"
            Else
                objexcel.Cells(i + 3, 6).Formula = "=0"
            End If
        Next i
		objexcel.Cells(1, 11) = "sum(ln(xi))"
		objexcel.Cells(1, 12).Formula = "=Sum(F3:F" & 3 + (l_lclNoOfReadings - 1) & ")"
		objexcel.Cells(1, 13) = "(lamda-1)*sum(ln(x))"
		objexcel.Cells(1, 14).Formula = "=Product(B1-1,L1)"
		objexcel.Cells(1, 15) = "((-n/2)*LN(sum((Xi(Lamda) -X(Lamda)Bar)^2)/n)))+(lamda-1)+((lamda-1)*sum(ln(x)))"
		' P1 = -n/2·ln(variance) + (λ-1)·Σln|x|, the profile log-likelihood that Solver maximises.
		' The formula sums only J1 and N1.
		objexcel.Cells(1, 16).Formula = "=Sum(J1,N1)"
		objexcel.Cells(3, 7) = "Min acceptable Lamda"
		objexcel.Cells(4, 7) = -10
		objexcel.Cells(5, 7) = "Max acceptable Lamda"
		' G4 and G6 are the lower and upper bounds that constrain B1 during solving.
		objexcel.Cells(6, 7) = 10
		
		
		' Adds the Solver add-in from the application folder as a reference, so its macros can be
		' run by name.
		objexcel.VBE.ActiveVBProject.References.AddFromFile(My.Application.Info.DirectoryPath & "\Solver.xla")
		
		objexcel.Run("Solver.xla!SolverReset")
		objexcel.Range("P1").Select()
		' Sets P1 as the target, MaxMinVal 1 (maximise), and B1 as the changing cell. The two
		' SolverAdd calls then apply relation 3 (>=) against G4 and relation 1 (<=) against G6.
		objexcel.Run("Solver.xla!SolverOk", "$P$1", 1, "0", "$B$1")
		objexcel.Run("Solver.xla!SolverAdd", "$B$1", 3, "$G$4")
		objexcel.Run("Solver.xla!SolverAdd", "$B$1", 1, "$G$6")
		' Passing True suppresses Solver's results dialog, and Solverfinish keeps the solution in
		' the sheet.
		objexcel.Run("Solver.xla!SolverSolve", True)
		objexcel.Run("Solver.xla!Solverfinish")
		
		' After solving, B1 holds the fitted lambda.
		d_lclOptimizedLamda = objexcel.Cells(1, 2).value
		
		Exit Function
ErrorHandler: 
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
	
	Private Function TransformDataForBoxCox() As Object
        Err.Clear()
        On Error GoTo ErrorHandler
        Dim i As Short
        ' The array is sized n+1, but only indices 0 to n-1 are filled.
        ReDim d_lclarrTransData(l_lclNoOfReadings)
        For i = 0 To l_lclNoOfReadings - 1
            If d_lclOptimizedLamda <> 0 Then
                If d_lclarrData(i) >= 0 Then
                    d_lclarrTransData(i) = (System.Math.Pow(d_lclarrData(i), d_lclOptimizedLamda) - 1) / d_lclOptimizedLamda
                Else
                    ' Mod on the Double lambda picks the branch. An even integer such as 2 keeps
                    ' the sign, so x=-2 gives (4-1)/2 = 1.5. Any other lambda negates the power,
                    ' so λ=3 gives (-8-1)/3 = -3.
                    If d_lclOptimizedLamda Mod 2 = 0 Then
                        d_lclarrTransData(i) = (System.Math.Pow(System.Math.Abs(d_lclarrData(i)), d_lclOptimizedLamda) - 1) / d_lclOptimizedLamda
                    Else
                        d_lclarrTransData(i) = (-System.Math.Pow(System.Math.Abs(d_lclarrData(i)), d_lclOptimizedLamda) - 1) / d_lclOptimizedLamda
                    End If
                End If
                
            Else
                ' When lambda is 0, the natural log is used, and zero readings map to 0.
                If d_lclarrData(i) <> 0 Then
                    d_lclarrTransData(i) = objexcel.WorksheetFunction.ln(d_lclarrData(i))
                Else
                    d_lclarrTransData(i) = 0
                End If
            End If
        Next i
		Exit Function
ErrorHandler: 
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
	
	Private Function MeanForTranformedData() As Object
        Err.Clear()
        On Error GoTo ErrorHandler
        Dim i As Short
        Dim dMean As Double
        dMean = 0
		d_lclMeanBoxCox = 0
		
        For i = 0 To l_lclNoOfReadings - 1
            dMean = dMean + d_lclarrTransData(i)
        Next i
        ' With no readings the mean stays 0 instead of dividing by zero.
        If l_lclNoOfReadings > 0 Then
            d_lclMeanBoxCox = dMean / l_lclNoOfReadings
        End If
		Exit Function
ErrorHandler: 
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
	
	Private Function TransformSpecLimit(ByRef SpecLimit As Double) As Double
        Err.Clear()
        On Error GoTo ErrorHandler
        Dim dTransSpecLimit As Double
        dTransSpecLimit = 0
		
        ' When b_lclNegative is set, the limit is shifted by d_lclAbsNominalValue before it is
        ' transformed.
        If b_lclNegative Then
            dTransSpecLimit = SpecLimit + d_lclAbsNominalValue
        Else
            dTransSpecLimit = SpecLimit
        End If
		
        ' Uses the same branches as TransformDataForBoxCox, so limits and data share one scale.
        If d_lclOptimizedLamda <> 0 Then
            If dTransSpecLimit >= 0 Then
                TransformSpecLimit = (System.Math.Pow(dTransSpecLimit, d_lclOptimizedLamda) - 1) / d_lclOptimizedLamda
            Else
                If d_lclOptimizedLamda Mod 2 = 0 Then
                    TransformSpecLimit = (System.Math.Pow(System.Math.Abs(dTransSpecLimit), d_lclOptimizedLamda) - 1) / d_lclOptimizedLamda
                Else
                    TransformSpecLimit = (-System.Math.Pow(System.Math.Abs(dTransSpecLimit), d_lclOptimizedLamda) - 1) / d_lclOptimizedLamda
                End If
            End If


        Else
            If dTransSpecLimit <> 0 Then
                TransformSpecLimit = objexcel.WorksheetFunction.ln(dTransSpecLimit)
            Else
                TransformSpecLimit = 0
            End If

        End If
		
		Exit Function
' After an error, the result is whatever was assigned before it, or 0 if nothing was.
ErrorHandler: 
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
	
	Private Function StdDevForTransData() As Object
        Dim rsD2 As New ADODB.Recordset
        Err.Clear()
        On Error GoTo ErrorHandler
        Dim dArDiff() As Double
        Dim dD2 As Double
        Dim dArSum As Double
        Dim dArAvg As Double
        Dim i As Short
		
		dArSum = 0
		dD2 = 0
		dArAvg = 0
		d_lclStdDevBoxCox = 0
		
        ' Reads the d2 constant for subgroup size 2 from statsconstants.
        rsD2.Open("Select d2 from statsconstants where samplesize = 2", _
            db, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

        If rsD2.RecordCount > 0 Then
            If Not IsDBNull(rsD2.Fields("D2").Value) Then
                dD2 = rsD2.Fields("D2").Value
            Else
                dD2 = 0
            End If
        End If

        ' With a single reading the loop never runs, so the average and the result stay 0.
        ReDim dArDiff(l_lclNoOfReadings - 1)
        For i = 1 To l_lclNoOfReadings - 1
            ' Moving ranges of consecutive transformed values. For 1, 3, 2 the ranges are 2 and 1,
            ' averaging 1.5; with d2 of 1.128, sigma is about 1.33.
            dArDiff(i - 1) = System.Math.Abs(d_lclarrTransData(i) - d_lclarrTransData(i - 1))
            dArSum = dArSum + dArDiff(i - 1)
        Next i
		
        If l_lclNoOfReadings - 1 > 0 Then
            dArAvg = dArSum / (l_lclNoOfReadings - 1)
        End If

		
        ' A missing or null d2 leaves the standard deviation at 0.
        If dD2 > 0 Then
            d_lclStdDevBoxCox = dArAvg / dD2
        End If
		
        If rsD2.State = ObjectStateEnum.adStateOpen Then rsD2.Close()
        rsD2 = Nothing
		
		Exit Function
ErrorHandler: 
        Call DisplayError(Err.Number, Err.Description, "", "")
        ' Closes the recordset on the error path, since the normal close above is skipped.
        If Not rsD2 Is Nothing Then
            If rsD2.State = ObjectStateEnum.adStateOpen Then rsD2.Close()
        End If
    End Function
End Class
