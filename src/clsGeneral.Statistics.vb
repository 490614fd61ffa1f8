' Computes statistics and checks for chart readings: mean, skewness, kurtosis, the share of
' readings in sigma bands, defects per million from a standard-normal table read through
' DataSetReturn, a chi-square goodness-of-fit test, red marking of trend samples, and the
' intersection point of two lines. The methods share their working values through class fields
' rather than parameters. CalculateSkewness, CalculateKurtosis and ChiSquareTest set d_lclMean
' before CalDeviation or TransformData read it, while d_lclStandardDeviation is read but never set
' here, so it must be filled beforehand. ColouringTrends must run before ColourSampleRed, and
' ChiSquareTest drives TransformData, FindNoOfClasses and CalculateRange through the shared count
' l_lclNoOfReadings. Errors caught by the handlers go to DisplayError, and the function then
' returns any value already assigned to it, otherwise its type's default.
Option Strict Off
Option Explicit On

Partial Friend Class clsGeneral


    'Moved All variables here

    Public Function CalculateSkewness(ByRef Readings() As Double, ByRef NoOfReadings As Integer) As Double
        ' CalDeviation reads the mean from the shared d_lclMean, so the mean is stored there
        ' before the loop. The spread comes from d_lclStandardDeviation, which this method does
        ' not set, so it must already describe the same readings; after an error the function
        ' returns 0.
        On Error GoTo Herr
        Dim i_lclI As Short
        Dim d_lclSum As Double
        Dim d_lclTemp As Double
        Dim d_lclDivider As Double
        i_lclI = 0
        d_lclSum = 0
        d_lclTemp = 0
        d_lclDivider = 0
        d_lclMean = CalculateMean(Readings, NoOfReadings)
        For i_lclI = 0 To NoOfReadings - 1
            d_lclSum = d_lclSum + CalDeviation(Readings(i_lclI), 3)
        Next
        ' Skewness is n·Σz³ / ((n−1)(n−2)); e.g. n = 5 and Σz³ = 2 give 10 / 12 ≈ 0.833 before
        ' rounding.
        d_lclTemp = NoOfReadings * d_lclSum
        d_lclDivider = NoOfReadings - 1.0
        d_lclDivider = d_lclDivider * (NoOfReadings - 2.0)
        ' With one or two readings the divisor is 0, and the function leaves early returning 0
        ' instead of dividing.
        If d_lclDivider = 0 Then
            Exit Function
        End If
        ' FormatNumber yields a string that Option Strict Off converts back to Double, so the
        ' result is rounded to i_lclPrecisionInd decimals.
        Return FormatNumber(d_lclTemp / d_lclDivider, i_lclPrecisionInd)
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Computes excess kurtosis as n(n+1)Σz⁴ / ((n−1)(n−2)(n−3)) − 3(n−1)² / ((n−2)(n−3)), with the
    ''' same shared mean and standard deviation as skewness. Worked: n = 4 and Σz⁴ = 6 give 120 / 6
    ''' = 20, minus 27 / 2 = 13.5, so 6.5.
    ''' </summary>
    Public Function CalculateKurtosis(ByRef Readings() As Double, ByRef NoOfReadings As Integer) As Double
        On Error GoTo Herr
        Dim i_lclI As Short
        Dim d_lclSum As Double
        Dim d_lclTemp As Double
        Dim d_lclDivider As Double
        Dim d_lclFirstPart As Double
        Dim d_lclSecondPart As Double
        Dim d_lclTempSecondPart As Double
        Dim d_lclFinalSecondPart As Double
        i_lclI = 0
        d_lclSum = 0
        d_lclTemp = 0
        d_lclDivider = 0
        d_lclFirstPart = 0
        d_lclSecondPart = 0
        d_lclTempSecondPart = 0
        d_lclFinalSecondPart = 0
        d_lclMean = CalculateMean(Readings, NoOfReadings)
        For i_lclI = 0 To NoOfReadings - 1
            d_lclSum = d_lclSum + CalDeviation(Readings(i_lclI), 4)
        Next
        d_lclTemp = NoOfReadings
        d_lclTemp = d_lclTemp * (NoOfReadings + 1) * d_lclSum
        d_lclDivider = NoOfReadings - 1
        d_lclDivider = d_lclDivider * (NoOfReadings - 2)
        d_lclDivider = d_lclDivider * (NoOfReadings - 3)
        ' Each part stays 0 when its divisor is 0, so with three or fewer readings the parts that
        ' cannot be formed drop out instead of raising an error.
        If d_lclDivider <> 0 Then
            d_lclFirstPart = d_lclTemp / d_lclDivider
        End If
        d_lclSecondPart = 3 * ((NoOfReadings - 1) ^ 2)
        d_lclTempSecondPart = NoOfReadings - 2
        d_lclTempSecondPart = d_lclTempSecondPart * (NoOfReadings - 3)
        If d_lclTempSecondPart <> 0 Then
            d_lclFinalSecondPart = d_lclSecondPart / d_lclTempSecondPart
        End If
        Return FormatNumber(d_lclFirstPart - d_lclFinalSecondPart, i_lclPrecisionInd)
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Returns z = (Reading − d_lclMean) / d_lclStandardDeviation raised to Power, or 0 when the
    ''' standard deviation is 0. For negative z the base becomes |z| for even powers and −|z| for
    ''' odd ones, which equals z^Power; e.g. z = −2 gives −8 for Power 3 and 16 for Power 4.
    ''' </summary>
    Private Function CalDeviation(ByRef Reading As Double, ByRef Power As Short) As Double
        On Error GoTo Herr

        If d_lclStandardDeviation = 0 Then
            Exit Function
        End If
        If ((Reading - d_lclMean) / d_lclStandardDeviation) >= 0 Then
            Return (((Reading - d_lclMean) / d_lclStandardDeviation) ^ Power)
        Else
            If Power Mod 2 = 0 Then
                Return (Math.Abs((Reading - d_lclMean) / d_lclStandardDeviation) ^ Power)
            Else
                Return ((-Math.Abs((Reading - d_lclMean) / d_lclStandardDeviation)) ^ Power)
            End If
        End If
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Averages the first Number entries of Data; e.g. {2, 4, 9} with Number 3 gives 5. When Number
    ''' is 0 or less the loop does not run and 0 is returned; Data must hold at least Number
    ''' entries, or the index error is reported and 0 returned.
    ''' </summary>
    Public Function CalculateMean(ByRef Data() As Double, ByRef Number As Integer) As Double
        On Error GoTo Herr
        Dim i_lclI As Short
        Dim d_lclSum As Double
        i_lclI = 0
        d_lclSum = 0
        For i_lclI = 0 To Number - 1
            d_lclSum = d_lclSum + Data(i_lclI)
        Next i_lclI
        If Number > 0 Then
            Return d_lclSum / Number
        End If
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Returns the percentage of readings inside one sigma band on one side of the mean. PosNegVal
    ''' picks the side: True places both band edges above the mean at FirstSigmaVal and
    ''' SecondSigmaVal standard deviations, False places them below. SigmaVal picks the band and
    ''' must match that side; a positive SigmaVal with PosNegVal False gives an empty band.
    ''' </summary>
    Public Function CalculateSigma(ByRef Mean As Double, ByRef FirstSigmaVal As Short, ByRef SecondSigmaVal As Short, ByRef StdDev As Double, ByRef arrChartReadings() As Double, ByRef NoOfReadings As Integer, ByRef PosNegVal As Boolean, ByRef SigmaVal As Short) As Double
        On Error GoTo Herr
        Dim i_lclI As Short
        Dim i_lclCount As Short
        Dim d_lclPercentage As Double
        Dim d_lclCurrentMeanVal As Double
        Dim d_lclCurrentSigmaVal As Double
        i_lclI = 0
        i_lclCount = 0
        d_lclPercentage = 0
        d_lclCurrentMeanVal = 0
        d_lclCurrentSigmaVal = 0
        If PosNegVal = True Then
            d_lclCurrentMeanVal = Mean + (FirstSigmaVal * StdDev)
            d_lclCurrentSigmaVal = Mean + (SecondSigmaVal * StdDev)
        End If
        If PosNegVal = False Then
            d_lclCurrentMeanVal = Mean - (FirstSigmaVal * StdDev)
            d_lclCurrentSigmaVal = Mean - (SecondSigmaVal * StdDev)
        End If
        ' Worked: Mean 10, StdDev 2, FirstSigmaVal 1, SecondSigmaVal 2, PosNegVal True and
        ' SigmaVal 2 count readings with 12 < x ≤ 14, so 3 of 20 give 15. Edges are strict on the
        ' inner side and inclusive on the outer side, so a reading on a shared edge falls in one
        ' band only, and a reading equal to the mean in none. Any other SigmaVal counts nothing.
        For i_lclI = 0 To NoOfReadings - 1
            Select Case SigmaVal
                Case 1
                    If (arrChartReadings(i_lclI) > Mean) And (arrChartReadings(i_lclI) <= d_lclCurrentMeanVal) Then
                        i_lclCount = i_lclCount + 1
                    End If
                Case 2, 3 'Changed to GreaterThen Symbol from GreaterThen Equal To
                    If (arrChartReadings(i_lclI) > d_lclCurrentMeanVal) And (arrChartReadings(i_lclI) <= d_lclCurrentSigmaVal) Then
                        i_lclCount = i_lclCount + 1
                    End If
                Case -1
                    If (arrChartReadings(i_lclI) < Mean) And (arrChartReadings(i_lclI) >= d_lclCurrentMeanVal) Then
                        i_lclCount = i_lclCount + 1
                    End If
                Case -3, -2 ' Changed to LessThen symbol from LessThen Equal to
                    If (arrChartReadings(i_lclI) < d_lclCurrentMeanVal) And (arrChartReadings(i_lclI) >= d_lclCurrentSigmaVal) Then
                        i_lclCount = i_lclCount + 1
                    End If
            End Select
        Next i_lclI
        ' The divisor is every reading, not just those on the chosen side of the mean.
        d_lclPercentage = (i_lclCount * 100) / NoOfReadings
        Return FormatNumber(d_lclPercentage, i_lclPrecisionInd)
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    Public Function DefectPerMillion(ByRef USLValue As Single, ByRef LSLvalue As Single, ByRef Mean As Double, ByRef StdDev As Double) As Double
        '*********************************************
        '**
        '**  The method is used to calculate the Defects Per Millions
        '**
        '*********************************************

        On Error GoTo Herr
        Dim d_lclUSPPLH As Double
        Dim d_lclLSPPLH As Double
        d_lclUSPPLH = 0
        d_lclLSPPLH = 0
        If StdDev = 0 Then
            Exit Function
        End If
        'Calculating  (Rectifing Error no : '2775)
        d_lclUSPPLH = CDbl(FormatNumber((USLValue - Mean) / StdDev, 2))
        ' A zero StdDev returns 0. A z beyond 8 puts no defect on its side, and one beyond -8 puts
        ' all of them there.
        If d_lclUSPPLH > 8 Or d_lclUSPPLH < -8 Then ''001
            d_lclUSPPLH = IIf(d_lclUSPPLH > 8, 0, 100)
        Else
            ' The upper z, already rounded to two decimals, is looked up in the normal table;
            ' CalZUpperZLower returns the percentage of the distribution beyond it.
            d_lclUSPPLH = CalZUpperZLower(d_lclUSPPLH) ''001
        End If
        ' The lower side uses (Mean − LSL) / StdDev, so a mean inside both limits gives positive z
        ' on both sides and each is looked up the same way.
        d_lclLSPPLH = CDbl(FormatNumber((Mean - LSLvalue) / StdDev, 2))
        If d_lclLSPPLH > 8 Or d_lclLSPPLH < -8 Then ''001
            d_lclLSPPLH = IIf(d_lclLSPPLH > 8, 0, 100)
        Else
            d_lclLSPPLH = CalZUpperZLower(d_lclLSPPLH) ''001
        End If
        ' Adding the two side percentages and multiplying by 10 000 turns percent into parts per
        ' million. Worked: USL 16, LSL 4, Mean 10, StdDev 2 give z = 3 on both sides; if each
        ' lookup returned 0.135 percent, the result would be 0.27 × 10 000 = 2 700.
        Return (d_lclUSPPLH + d_lclLSPPLH) * 10000
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Looks up z in the ZValue table, where Z holds the value to one decimal and X the second
    ''' decimal written as .0d, and returns (1 − StdNormalProb) × 100, the percentage above z.
    ''' </summary>
    Private Function CalZUpperZLower(ByRef ZUpperZLower As Double) As Double
        On Error GoTo Herr
        Dim d_lclZUpperZLower As Double
        Dim d_lclZTemp As Double
        Dim d_lclZMin As Double
        Dim i_lclIndex As Short
        Dim oRs As DataSet
        Dim s_lclSqlStr As String
        d_lclZUpperZLower = 0
        d_lclZTemp = 0
        d_lclZMin = 0
        i_lclIndex = 0
        ' Worked: for 1.96 the last character 6 is the column, and with the separator at position
        ' 2 the first three characters 1.9 are the row, so the query asks for Z = 1.9 and X = .06
        ' (the concatenated 0.0 renders as 0).
        d_lclZUpperZLower = Right(ZUpperZLower, 1)
        d_lclZTemp = Mid(ZUpperZLower, 1, InStr(1, CStr(ZUpperZLower), g_DecimalSep) + 1)
        ' Inputs with magnitude below 0.1 all map to row Z = 0, so the sign of the input chooses
        ' the smallest probability for negative z and the largest for positive z among the
        ' matching rows.
        If d_lclZTemp = 0 Then
            i_lclIndex = InStr(1, CStr(ZUpperZLower), "-")
            If i_lclIndex = 1 Then
                s_lclSqlStr = "select min(StdNormalProb) as StdNormalProbValue from ZValue where Z =" & ReplaceCommaByDecimal(d_lclZTemp) & " and X=." & 0.0 & ReplaceCommaByDecimal(d_lclZUpperZLower)
            Else
                s_lclSqlStr = "select max(StdNormalProb) as StdNormalProbValue from ZValue where Z =" & ReplaceCommaByDecimal(d_lclZTemp) & " and X=." & 0.0 & ReplaceCommaByDecimal(d_lclZUpperZLower)
            End If
        Else
            s_lclSqlStr = "select StdNormalProb as StdNormalProbValue from ZValue where Z =" & ReplaceCommaByDecimal(d_lclZTemp) & " and X=." & 0.0 & ReplaceCommaByDecimal(d_lclZUpperZLower)
        End If
        oRs = DataSetReturn(s_lclSqlStr)
        ' If no row matches, the probability stays 0 and the result is 100. g_DecimalSep must
        ' match the separator CStr produces, otherwise InStr returns 0 and only the first
        ' character is taken as the row.
        If oRs.Tables(0).Rows.Count > 0 Then
            d_lclZMin = oRs.Tables(0).Rows(0).Item("StdNormalProbValue").ToString
        End If
        d_lclZMin = (1 - d_lclZMin) * 100
        CalZUpperZLower = d_lclZMin
        oRs.Dispose()
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Collects the sample numbers listed in TrendSampleNos of the matching corrective-action rows
    ''' into the shared i_lclarrTrendColor array, which ColourSampleRed tests afterwards. An s_type
    ''' of "Avg" or "Range" limits the rows to one of two fixed sets of Trend codes.
    ''' </summary>
    Public Function ColouringTrends(ByRef s_WODate As String, ByRef JobSrNo As Integer, ByRef s_PartParaCode As String, ByRef s_PartNo As String, ByRef s_Wono As String, ByRef s_ProcessCode As String, ByRef s_MachineNo As String, ByRef s_Batchno As String, ByRef s_StationNo As String, ByRef s_type As Object)

        '**************************************************************************
        '**  This method gets the data from the table for displaying the
        '**  Colour mixed sample code in red to the form
        '**************************************************************************

        On Error GoTo Herr
        Dim oRs As DataSet
        Dim i_lclI As Short
        Dim i_lclTrendIndex As Short
        Dim i_lclRowCount As Short
        Dim s_lclWONoCond As String
        Dim i_lclTrendSampleNoLen As Short
        Dim s_lclTrendSampleNos As String
        Dim s_lclSqlStr As String
        i_lclI = 0
        i_lclTrendIndex = 0
        i_lclRowCount = 0
        i_lclTrendSampleNoLen = 0
        i_lclArraySize = 0
        If s_type = "Avg" Then
            s_lclWONoCond = "((Trend=1) or (Trend=2)or (Trend=4)or (Trend=5) or (Trend=8) or (Trend=9)or (Trend=12) or (Trend=14) or (Trend=15)or (Trend=16)or (Trend=17)or (Trend=18) or (Trend=19))"
        Else
            If s_type = "Range" Then
                s_lclWONoCond = "((Trend=3) or (Trend=6)or (Trend=7)or (Trend=10) or (Trend=11) or (Trend=13)or (Trend=20) or (Trend=21) or (Trend=22)or (Trend=23)or (Trend=24)or (Trend=25))"
            End If
        End If
        ' CorrectiveAction is read unless b_lclHistoryChart is set, in which case
        ' HistCorrectiveAction is read. The date goes through ChangeDateFormat except when a
        ' history chart is shown without b_lclHistoryForm, where s_WODate is used as given. Text
        ' values have single quotes doubled before being placed between quotes.
        If Not b_lclHistoryChart Then
            s_lclSqlStr = "Select distinct(SampleNo),TrendSampleNos from CorrectiveAction " & " where WorkOrderDate= " & ChangeDateFormat(s_WODate) & " and JobSerialno= " & JobSrNo & " and PartParaCode= '" & Replace(s_PartParaCode, "'", "''") & "' and PartNo = '" & Replace(s_PartNo, "'", "''") & "' and WorkOrderNo = '" & Replace(s_Wono, "'", "''") & "' and ProcessCode = '" & Replace(s_ProcessCode, "'", "''") & "' and MachineNo= '" & Replace(s_MachineNo, "'", "''") & "' and BatchNo= '" & Replace(s_Batchno, "'", "''") & "' and " & s_lclWONoCond
        Else
            If b_lclHistoryForm = True Then
                s_lclSqlStr = "Select distinct(SampleNo),TrendSampleNos from HistCorrectiveAction " & " where WorkOrderDate= " & ChangeDateFormat(s_WODate) & " and JobSerialno= " & JobSrNo & " and PartParaCode= '" & Replace(s_PartParaCode, "'", "''") & "' and PartNo = '" & Replace(s_PartNo, "'", "''") & "' and WorkOrderNo = '" & Replace(s_Wono, "'", "''") & "' and ProcessCode = '" & Replace(s_ProcessCode, "'", "''") & "' and MachineNo= '" & Replace(s_MachineNo, "'", "''") & "' and BatchNo= '" & Replace(s_Batchno, "'", "''") & "' and " & s_lclWONoCond
            Else
                s_lclSqlStr = "Select distinct(SampleNo),TrendSampleNos from HistCorrectiveAction " & " where WorkOrderDate= " & s_WODate & " and JobSerialno= " & JobSrNo & " and PartParaCode= '" & Replace(s_PartParaCode, "'", "''") & "' and PartNo = '" & Replace(s_PartNo, "'", "''") & "' and WorkOrderNo = '" & Replace(s_Wono, "'", "''") & "' and ProcessCode = '" & Replace(s_ProcessCode, "'", "''") & "' and MachineNo= '" & Replace(s_MachineNo, "'", "''") & "' and BatchNo= '" & Replace(s_Batchno, "'", "''") & "' and " & s_lclWONoCond
            End If
        End If
        oRs = DataSetReturn(s_lclSqlStr)

        ' The array is sized to the total character length of all TrendSampleNos strings, which is
        ' at least the number of entries because each entry takes at least one character; e.g.
        ' "3,7,12" adds 6 slots for 3 entries.
        If oRs.Tables(0).Rows.Count > 0 Then
            i_lclRowCount = oRs.Tables(0).Rows.Count
            For i_lclI = 0 To i_lclRowCount - 1
                If Not IsDBNull(oRs.Tables(0).Rows(i_lclI).Item("TrendSampleNos").ToString) Then
                    i_lclArraySize = i_lclArraySize + Len(oRs.Tables(0).Rows(i_lclI).Item("TrendSampleNos").ToString)
                End If
            Next
            ReDim i_lclarrTrendColor(i_lclArraySize)
            ' Entries from all rows go into one array, with i_lclTrendIndex carrying on across
            ' rows. Each loop pass takes the text before the first comma and drops it with the
            ' comma. A non-blank tail after the last comma is added too, so "3,7," gives 3 and 7,
            ' and "3,7,12" gives 3, 7 and 12. A non-numeric entry makes CShort fail and goes to
            ' DisplayError.
            For i_lclI = 0 To i_lclRowCount - 1
                If Not IsDBNull(oRs.Tables(0).Rows(i_lclI).Item("TrendSampleNos").ToString) Then
                    s_lclTrendSampleNos = oRs.Tables(0).Rows(i_lclI).Item("TrendSampleNos").ToString
                    i_lclTrendSampleNoLen = Len(s_lclTrendSampleNos)
                End If
                Do While i_lclTrendSampleNoLen > 1 And InStr(s_lclTrendSampleNos, ",") > 0
                    i_lclarrTrendColor(i_lclTrendIndex) = CShort(Mid(s_lclTrendSampleNos, 1, InStr(s_lclTrendSampleNos, ",") - 1))
                    s_lclTrendSampleNos = Right(s_lclTrendSampleNos, Len(s_lclTrendSampleNos) - InStr(s_lclTrendSampleNos, ","))
                    i_lclTrendIndex = i_lclTrendIndex + 1
                    i_lclTrendSampleNoLen = Len(s_lclTrendSampleNos)
                Loop
                If Trim(s_lclTrendSampleNos) <> "" Then
                    i_lclarrTrendColor(i_lclTrendIndex) = CShort(s_lclTrendSampleNos)
                    i_lclTrendIndex = i_lclTrendIndex + 1
                End If
            Next i_lclI
        End If
        oRs.Dispose()
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Scans the first i_lclArraySize slots filled by the last ColouringTrends call and returns
    ''' True on the first match, otherwise False; when that call read no rows the size is 0 and
    ''' every sample gives False.
    ''' </summary>
    Public Function ColourSampleRed(ByRef SampleNo As Integer) As Boolean
        '*****************************************************************************
        '**  This method tells whether the row is to be displayed red or blue.
        '**
        '*******************************************************************************

        On Error GoTo Herr
        Dim i_lclI As Short
        For i_lclI = 0 To i_lclArraySize - 1
            If SampleNo = i_lclarrTrendColor(i_lclI) Then
                Return True
            End If
            ColourSampleRed = False
        Next
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Writes the intersection of the unbounded lines through the two point pairs to the shared
    ''' s_lclInterx and s_lclIntery rather than returning it. Line one is P1 + t·(its change), where
    ''' t is a cross product of the start offset and line two's direction divided by s_lclUaQty.
    ''' Worked: (0,0)–(2,2) and (0,2)–(2,0) give s_lclUaQty = 8 and t = 0.5, so the point is (1,1).
    ''' </summary>
    Public Sub FindLineIntersection(ByRef d_XFirstLinePt1 As Double, ByRef d_YFirstLinePt1 As Double, ByRef d_XFirstLinePt2 As Double, ByRef d_YFirstLinePt2 As Double, ByRef d_XSecondLinePt1 As Double, ByRef d_YSecondLinePt1 As Double, ByRef d_XSecondLinePt2 As Double, ByRef d_YSecondLinePt2 As Double)
        '******************************************************************************
        '**
        '**  This function finds the point of intersection of two lines, say Line1 and Line2.
        '**
        '**  It takes pairs of points that lie on the lines and not the equation of the lines.
        '**  All the ordered pair Points are (X,Y) where X is consider as ordinate and Y as abscissa
        '**
        '******************************************************************************

        On Error GoTo Herr
        Dim s_lclTempA As Single
        Dim s_lclTempB1 As Single
        Dim s_lclTempB2 As Single
        Dim s_lclTempBQty As Single
        Dim s_lclUaQty As Single
        Dim s_lclTempUa As Single
        Dim s_lclTempUb As Single
        s_lclTempA = d_XFirstLinePt2 - d_XFirstLinePt1              ' change in X coordinate for Line one.
        s_lclTempB1 = d_YFirstLinePt2 - d_YFirstLinePt1              ' change in Y coordinate for Line one.
        s_lclTempB2 = d_XSecondLinePt2 - d_XSecondLinePt1            ' change in X coordinate for Line two.
        s_lclTempBQty = d_YSecondLinePt2 - d_YSecondLinePt1           ' change in Y coordinate for Line two.
        ''  Risky
        On Error Resume Next

        s_lclUaQty = s_lclTempB1 * s_lclTempB2 - s_lclTempA * s_lclTempBQty
        ' Dividing Singles by zero gives infinity or NaN rather than raising, so the test on
        ' s_lclUaQty below is what catches parallel lines.
        s_lclTempUa = ((d_XFirstLinePt1 - d_XSecondLinePt1) * s_lclTempBQty + (d_YSecondLinePt1 - d_YFirstLinePt1) * s_lclTempB2) / s_lclUaQty ' ( X1 + Ua*ChgInXLine1 , y1 + Ua*ChgInYline1 ) = ( X2 + Va*ChgInXline2 , Y2 + Va*ChgInYline2 )

        ' Parallel lines (a zero divisor) set this marker, as does an error in the division; 10^38
        ' still fits in a Single.
        If Err.Number Or s_lclUaQty = 0 Then
            s_lclInterx = 10 ^ 38
            s_lclIntery = 10 ^ 38
            Exit Sub
        End If
        ' From here errors are not caught in this method and pass to the caller.
        On Error GoTo 0

        s_lclTempUb = ((d_XSecondLinePt1 - d_XFirstLinePt1) * s_lclTempB1 + (d_YFirstLinePt1 - d_YSecondLinePt1) * s_lclTempA) / -s_lclUaQty
        s_lclInterx = d_XFirstLinePt1 + s_lclTempA * s_lclTempUa
        s_lclIntery = d_YFirstLinePt1 + s_lclTempB1 * s_lclTempUa
        Exit Sub
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    ''' <summary>
    ''' Runs a chi-square goodness-of-fit test on the standardized readings. It copies them into
    ''' d_lclarrData, standardizes them, splits their range into classes and compares the computed
    ''' statistic with a table value. Returns 1 when the table value is at least the computed one,
    ''' and 0 when it is smaller. It returns 2 when FindExpectedFrequency clears b_lclSuccessFlag,
    ''' and 0 after an error.
    ''' </summary>
    Public Function ChiSquareTest(ByRef Readings() As Double, ByRef NoOfReadings As Integer) As Short
        ''001
        On Error GoTo Herr
        Dim i_lclI As Short
        ' The count is stored first because TransformData, FindNoOfClasses called without an
        ' argument, and CalculateRange all take their loop bounds from it.
        l_lclNoOfReadings = NoOfReadings
        ReDim d_lclarrData(l_lclNoOfReadings)
        i_lclI = 0
        For i_lclI = 0 To l_lclNoOfReadings - 1
            d_lclarrData(i_lclI) = Readings(i_lclI)
        Next
        d_lclMean = CalculateMean(d_lclarrData, l_lclNoOfReadings)
        TransformData()
        i_lclNoOfClasses = FindNoOfClasses()
        d_lclRange = CalculateRange(d_lclarrStdNormalData)
        If i_lclNoOfClasses > 0 Then
            ' Class width in standard-deviation units; e.g. a standardized range of 3.3 split into
            ' 7 classes gives about 0.471.
            d_lclClassWidth = d_lclRange / i_lclNoOfClasses
        End If
        ' Setting the flag here means only FindExpectedFrequency can clear it before the check
        ' below.
        b_lclSuccessFlag = True
        FindExpectedFrequency()
        If Not b_lclSuccessFlag Then
            ChiSquareTest = 2
            Exit Function
        End If
        CalculateChiSquare()
        FindChiSquareTableValue()
        If d_lclChiSquareTableVal >= d_lclCalChiSquare Then
            ChiSquareTest = 1
        Else
            ChiSquareTest = 0
        End If
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Fills d_lclarrStdNormalData with z = (x − d_lclMean) / d_lclStandardDeviation for each
    ''' copied reading, rounded to 13 decimals; e.g. x = 12, mean 10 and standard deviation 2 give
    ''' 1. When the standard deviation is 0, d_lclTemp is never assigned and every value is 0.
    ''' </summary>
    Private Function TransformData()
        On Error GoTo Herr
        Dim i_lclI As Integer
        Dim d_lclTemp As Double
        i_lclI = 0
        d_lclTemp = 0
        ReDim d_lclarrStdNormalData(l_lclNoOfReadings)
        For i_lclI = 0 To l_lclNoOfReadings - 1
            If d_lclStandardDeviation <> 0 Then
                d_lclTemp = (d_lclarrData(i_lclI) - d_lclMean) / d_lclStandardDeviation
            End If
            d_lclarrStdNormalData(i_lclI) = FormatNumber(d_lclTemp, 13)
        Next
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Picks the class count from the number of readings: under 50 gives 7, 50–99 gives 10, 100–249
    ''' gives 12 and 250 or more gives 20; e.g. 120 readings give 12. A positive NoOfPoints
    ''' overwrites the shared l_lclNoOfReadings, which also changes the count that CalculateRange
    ''' uses later.
    ''' </summary>
    Public Function FindNoOfClasses(Optional ByRef NoOfPoints As Integer = 0) As Short
        '''001
        On Error GoTo Herr
        If NoOfPoints > 0 Then
            l_lclNoOfReadings = NoOfPoints
        End If
        Select Case l_lclNoOfReadings
            Case Is < 50
                ''001
                Return 7
            Case Is < 100
                Return 10
            Case Is < 250
                Return 12
            Case Is >= 250
                Return 20
        End Select
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Returns max − min over the first l_lclNoOfReadings entries of Data rather than the whole
    ''' array, and leaves both extremes in d_lclMax and d_lclMin; e.g. {−1.2, 0.4, 2.1} gives 3.3.
    ''' Data must hold at least one entry, or the index error is reported and 0 returned.
    ''' </summary>
    Public Function CalculateRange(ByRef Data() As Double) As Double
        On Error GoTo Herr
        Dim i_lclI As Short
        i_lclI = 0
        d_lclMax = Data(0)
        d_lclMin = Data(0)
        For i_lclI = 1 To l_lclNoOfReadings - 1
            If d_lclMax < Data(i_lclI) Then
                d_lclMax = Data(i_lclI)
            End If
            If d_lclMin > Data(i_lclI) Then
                d_lclMin = Data(i_lclI)
            End If
        Next
        CalculateRange = d_lclMax - d_lclMin
        Exit Function
Herr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
End Class
