Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Partial Friend Class clsGeneral
    ''' <summary>
    ''' Builds the expected count for each class from the normal probability between its lower and
    ''' upper bounds, times the number of readings. If any class expects fewer than 5, it drops one
    ''' class, widens the rest (range divided by the new count) and recurses. It only fills the
    ''' observed counts once every class reaches 5.
    ''' </summary>
    Private Function FindExpectedFrequency()
        On Error GoTo ErrHandler
        Dim d_lclProbPrev As Double, d_lclProbNext As Double, d_lclPrevInterval As Double, d_lclNextInterval As Double
        Dim i_lclColCnt As Short

        i_lclColCnt = 0 : d_lclPrevInterval = 0 : d_lclNextInterval = 0 : d_lclProbPrev = 0 : d_lclProbNext = 0

        ' Each recursive pass re-sizes the array, so counts from a rejected class layout are
        ' discarded.
        ReDim s_lclarrExpectedFreq(i_lclNoOfClasses)

        For i_lclColCnt = 0 To i_lclNoOfClasses - 1
            d_lclPrevInterval = FormatNumber(d_lclMin + i_lclColCnt * d_lclClassWidth, 2)
            d_lclProbPrev = FindStdNormalProbability(System.Math.Round(d_lclPrevInterval, 2))

            ' The last class ends at the data maximum rather than at min + k·width, so rounding in
            ' the width cannot cut off the top readings.
            If i_lclColCnt = i_lclNoOfClasses - 1 Then
                d_lclNextInterval = System.Math.Round(d_lclMax, 2)
            Else
                d_lclNextInterval = System.Math.Round(d_lclMin + (i_lclColCnt + 1) * d_lclClassWidth, 2)
            End If
            d_lclProbNext = FindStdNormalProbability(d_lclNextInterval)
            ' Example: 25 readings and a class probability of 0.18 give 25 × 0.18 = 4.5, which is
            ' below 5 and triggers a merge.
            s_lclarrExpectedFreq(i_lclColCnt) = l_lclNoOfReadings * (d_lclProbNext - d_lclProbPrev)

            If s_lclarrExpectedFreq(i_lclColCnt) < 5 Then
                ' With one class left there is nothing to merge. The error is raised and the
                ' success flag cleared so callers can stop the test.
                If i_lclNoOfClasses = 1 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInProperDataForChiSquareTest, "", "", 0, 0, "", "")
                    b_lclSuccessFlag = False
                    Exit Function
                End If
                i_lclNoOfClasses = i_lclNoOfClasses - 1
                If i_lclNoOfClasses > 0 Then
                    d_lclClassWidth = d_lclRange / i_lclNoOfClasses
                End If
                FindExpectedFrequency()
                Exit Function
            End If
        Next i_lclColCnt

        ' Observed counts are binned from the transformed data using the final class count and
        ' width left by the merges above.
        FindObservedFrequency(d_lclarrStdNormalData)
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Degrees of freedom are the class count minus 1, so this must run after FindExpectedFrequency
    ''' has settled that count. If no company level or no table row is found, the earlier confidence
    ''' level and table value stay as they were.
    ''' </summary>
    Private Function FindChiSquareTableValue() 'Output paramaters are i_lclDegressOfFreedom <input>, d_lclConfidenceLevel <Input>, d_lclChiSquareTable <Output>.
        Dim ds_lclChiSquareTable As New DataSet
        On Error GoTo ErrHandler
        Dim dsCompany As DataSet
        dsCompany = DataSetReturn("select ConfidenceLevel from company")
        If dsCompany.Tables(0).Rows.Count > 0 Then
            If IsDBNull(dsCompany.Tables(0).Rows(0)("ConfidenceLevel")) = False Then
                d_lclConfidenceLevel = CDbl((dsCompany.Tables(0).Rows(0)("ConfidenceLevel")).ToString)
            End If
        End If

        i_lclDegreeOfFreedom = i_lclNoOfClasses - 1
        ds_lclChiSquareTable = DataSetReturn("select ChiSquareVal from ChiSquare where DegreeOfFreedom = " & i_lclDegreeOfFreedom & " and ConfidenceLevel = " & d_lclConfidenceLevel)

        If ds_lclChiSquareTable.Tables(0).Rows.Count > 0 Then
            If IsDBNull(ds_lclChiSquareTable.Tables(0).Rows(0)("ChiSquareVal")) = False Then
                d_lclChiSquareTableVal = CDbl((ds_lclChiSquareTable.Tables(0).Rows(0)("ChiSquareVal")).ToString)
            End If
        End If

        dsCompany.Dispose()
        ds_lclChiSquareTable.Dispose()
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Each reading goes into the first class whose upper bound exceeds it. Readings below the
    ''' minimum therefore land in class 1, and readings at or above the last bound land in the last
    ''' class. Example: with min 0, width 2 and 3 classes, 5.9 goes in class 3 and 6 also goes in
    ''' class 3.
    ''' </summary>
    Private Function FindObservedFrequency(ByRef Data() As Double) 'Output paramaters are Data() <Input>,s_lclarrObservedFreq <Output>, i_lclNoOfClasses <input> and l_lclNoOfReadings <input>.
        On Error GoTo ErrHandler
        Dim i_lclColCnt, i_lclRowCnt As Short

        i_lclColCnt = 0 : i_lclRowCnt = 0
        ' Re-sizing clears the counts, so each call starts from zero.
        ReDim s_lclarrObservedFreq(i_lclNoOfClasses)
        For i_lclRowCnt = 0 To l_lclNoOfReadings - 1
            For i_lclColCnt = 1 To i_lclNoOfClasses
                If Data(i_lclRowCnt) < d_lclMin + (i_lclColCnt) * d_lclClassWidth Then
                    s_lclarrObservedFreq(i_lclColCnt - 1) = s_lclarrObservedFreq(i_lclColCnt - 1) + 1
                    Exit For
                ElseIf i_lclColCnt = i_lclNoOfClasses Then
                    If Data(i_lclRowCnt) >= d_lclMin + (i_lclColCnt) * d_lclClassWidth Then
                        s_lclarrObservedFreq(i_lclColCnt - 1) = s_lclarrObservedFreq(i_lclColCnt - 1) + 1
                        Exit For
                    End If
                End If
            Next i_lclColCnt
        Next i_lclRowCnt
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    Private Function FindStdNormalProbability(ByRef value As Double) As Double
        Dim rsStd As New ADODB.Recordset
        On Error GoTo ErrHandler
        Dim d_lclProb As Double
        Dim i_lclDecimalPos As Short
        Dim s_lclXValue, s_lclZValue As String

        i_lclDecimalPos = 0 : d_lclProb = 0 : s_lclZValue = "" : s_lclXValue = ""
        ' The value's text is split into a table row and column. Example: 1.96 gives z "1.9" and X
        ' "0.06", and 2 gives z "2" and X "0.00". Callers round to two decimals first, so a third
        ' digit never reaches the lookup.
        i_lclDecimalPos = InStr(1, CStr(value), ".")

        If i_lclDecimalPos <> 0 Then
            'z value is fetched
            s_lclZValue = Mid(value, 1, i_lclDecimalPos + 1)
            s_lclXValue = "0.0" & Mid(value, i_lclDecimalPos + 2, 1)
        Else
            s_lclZValue = Mid(value, 1, Len(value))
            s_lclXValue = "0.00"
        End If
        rsStd.Open("Select StdNormalProb from ZValue where z = " & CDbl(s_lclZValue) & " and X = " & CDbl(s_lclXValue), db, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rsStd.RecordCount > 0 Then
            rsStd.MoveFirst()
            ' d_lclProb is still 0 here. For a positive value whose z part is 0.0, such as 0.05,
            ' the second matching row is read instead of the first.
            If value > 0 And d_lclProb = Round(CDbl(s_lclZValue), 2) Then
                rsStd.MoveNext()
            End If
            If IsDBNull(rsStd.Fields("StdNormalProb").Value) = False Then
                ' If no row matches, nothing is assigned and the result stays 0.
                FindStdNormalProbability = CDbl(FormatNumber(rsStd.Fields("StdNormalProb").Value, 13))
            Else
                FindStdNormalProbability = 0
            End If
        End If
        rsStd.Close()
        rsStd = Nothing
        Exit Function
ErrHandler:
        If Not rsStd Is Nothing AndAlso rsStd.State = ADODB.ObjectStateEnum.adStateOpen Then rsStd.Close()
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Sums (observed − expected)² / expected, skipping classes with zero expected count. Example:
    ''' observed 8 and expected 5 add 9/5 = 1.8.
    ''' </summary>
    Private Function CalculateChiSquare() 'Output parameter is d_lclCalChiSquare <output>. Input parametrs are i_lclNoOfClasses, s_lclarrExpectedFreq and s_lclarrObservedFreq
        On Error GoTo ErrHandler
        Dim d_lclChiSquareReading As Double
        Dim i_lclColCnt As Short

        i_lclColCnt = 0 : d_lclChiSquareReading = 0 : d_lclCalChiSquare = 0
        For i_lclColCnt = 0 To i_lclNoOfClasses - 1
            If Not s_lclarrExpectedFreq(i_lclColCnt) = 0 Then
                d_lclChiSquareReading = (s_lclarrObservedFreq(i_lclColCnt) - s_lclarrExpectedFreq(i_lclColCnt)) ^ 2 / s_lclarrExpectedFreq(i_lclColCnt)
                d_lclCalChiSquare = d_lclCalChiSquare + d_lclChiSquareReading
            End If
        Next i_lclColCnt

        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    Public Function NonParametric(ByRef Readings() As Double, ByRef NoOfReadings As Integer)
        On Error GoTo ErrHandler
        Dim d_lclForGrp As Double
        Dim i_lclColCnt_lcl, i_lclRowCnt_lcl As Short
        i_lclRowCnt_lcl = 0 : i_lclColCnt_lcl = 0 : d_lclForGrp = 0

        l_lclNoOfReadings = NoOfReadings

        ReDim d_lclarrData(l_lclNoOfReadings)
        For i_lclRowCnt_lcl = 0 To l_lclNoOfReadings - 1
            d_lclarrData(i_lclRowCnt_lcl) = Readings(i_lclRowCnt_lcl)
        Next i_lclRowCnt_lcl

        ' The class count is the square root of the readings, converted to Short. Example: 30
        ' readings give √30 ≈ 5.48, so 5 classes.
        i_lclNoOfClasses = Sqrt(l_lclNoOfReadings)
        d_lclRange = CalculateRange(d_lclarrData)
        If i_lclNoOfClasses > 0 Then
            d_lclClassWidth = d_lclRange / i_lclNoOfClasses
        End If

        ' Class counts are taken before sorting, since binning does not depend on order. The
        ' percentile lookups below do need the sorted array.
        Call FindObservedFrequency(d_lclarrData)

        ' Exchange sort puts the copy in ascending order, which CalculatePercentile and
        ' CalculateMedian index into directly.
        For i_lclRowCnt_lcl = 0 To l_lclNoOfReadings - 1
            For i_lclColCnt_lcl = i_lclRowCnt_lcl + 1 To l_lclNoOfReadings - 1
                If d_lclarrData(i_lclRowCnt_lcl) > d_lclarrData(i_lclColCnt_lcl) Then
                    d_lclForGrp = d_lclarrData(i_lclRowCnt_lcl)
                    d_lclarrData(i_lclRowCnt_lcl) = d_lclarrData(i_lclColCnt_lcl)
                    d_lclarrData(i_lclColCnt_lcl) = d_lclForGrp
                End If
            Next i_lclColCnt_lcl
        Next i_lclRowCnt_lcl

        ' The 99.865th and 0.135th percentiles bound the spread that Pp and Ppk use in place of
        ' six standard deviations.
        d_lclPercentile1 = CalculatePercentile(0.99875)
        d_lclPercentile2 = CalculatePercentile(0.00135)
        CalculatePpNonParametric()
        CalculatePpkNonParametric()
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    Private Function CalculateMedian() As Double
        On Error GoTo ErrHandler
        Dim sngMedianPos1, sngMedianPos2 As Short
        sngMedianPos1 = 0 : sngMedianPos2 = 0

        ' Expects sorted data. Example: 7 readings give position 4 (index 3). 8 readings average
        ' positions 4 and 5 (indices 3 and 4).
        If l_lclNoOfReadings Mod 2 <> 0 Then
            sngMedianPos1 = FormatNumber(l_lclNoOfReadings / 2, 0)
            CalculateMedian = d_lclarrData(sngMedianPos1 - 1)
        Else
            sngMedianPos1 = Round(l_lclNoOfReadings / 2)
            sngMedianPos2 = Round((l_lclNoOfReadings / 2) + 1)
            CalculateMedian = (d_lclarrData(sngMedianPos1 - 1) + d_lclarrData(sngMedianPos2 - 1)) / 2
        End If

        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    Private Function CalculatePercentile(ByRef value As Double) As Double
        On Error GoTo ErrHandler
        Dim d_lclPosition, d_lclPercentileVal, d_lclFrequency, d_lclIntervalPrev, d_lclPercentileCorr, d_lclSumFrequency As Double
        Dim i_lclCalCnt, i_lclCntClasses As Short
        d_lclPosition = 0 : d_lclPercentileVal = 0 : d_lclIntervalPrev = 0 : d_lclFrequency = 0 : d_lclSumFrequency = 0 : d_lclPercentileCorr = 0
        i_lclCalCnt = 0 : i_lclCntClasses = 0

        ' Interpolates within the grouped frequency table. It takes the sorted value at the
        ' position to choose the class, then adds width × (position − readings in earlier classes)
        ' / class count to that class's lower bound. Example: 30 readings at 0.5 give position 15.
        ' If that value falls in class 3 (lower bound 4, width 2, 8 readings) after 13 earlier
        ' readings, the result is 4 + 2 × (15 − 13) / 8 = 4.5.
        d_lclPosition = l_lclNoOfReadings * value

        'value Checking
        If Int(d_lclPosition) > 0 Then
            ' Int(position) − 1 converts the 1-based position to an array index. A position below
            ' 1 reads index 0.
            d_lclPercentileVal = d_lclarrData(Int(d_lclPosition) - 1)
        Else
            d_lclPercentileVal = d_lclarrData(Int(d_lclPosition))
        End If

        For i_lclCntClasses = 1 To i_lclNoOfClasses
            If d_lclPercentileVal <= d_lclMin + (i_lclCntClasses * d_lclClassWidth) Then
                d_lclIntervalPrev = d_lclMin + (i_lclCntClasses - 1) * d_lclClassWidth
                Exit For
            End If
        Next i_lclCntClasses

        d_lclFrequency = s_lclarrObservedFreq(i_lclCntClasses - 1)
        For i_lclCalCnt = 1 To i_lclCntClasses - 1
            d_lclSumFrequency = d_lclSumFrequency + s_lclarrObservedFreq(i_lclCalCnt - 1)
        Next i_lclCalCnt
        ' An empty class gives no correction, so the lower bound is returned as it is.
        If d_lclFrequency > 0 Then
            d_lclPercentileCorr = d_lclClassWidth * ((d_lclPosition - d_lclSumFrequency) / d_lclFrequency)
        Else
            d_lclPercentileCorr = 0
        End If
        CalculatePercentile = d_lclIntervalPrev + d_lclPercentileCorr
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    Private Function CalculatePpNonParametric()
        On Error GoTo ErrHandler
        ' This local shadows the class's d_lclRange, so the range that NonParametric used for the
        ' class width is left unchanged.
        Dim d_lclRange As Double
        d_lclRange = 0

        d_lclRange = d_lclPercentile1 - d_lclPercentile2

        If Not d_lclRange = 0 Then
            ' Example: USL 13, LSL 4 and percentiles 12 and 6 give 9/6 = 1.5. A zero spread skips
            ' this line and keeps the earlier Pp.
            d_lclPpNonParametric = (d_lclUSL - d_lclLSL) / d_lclRange
        End If
        ' The result is rounded to i_lclPrecisionInd decimals through the text that FormatNumber
        ' returns.
        d_lclPpNonParametric = FormatNumber(d_lclPpNonParametric, i_lclPrecisionInd)
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    Private Function CalculatePpkNonParametric()
        On Error GoTo ErrHandler
        Dim d_lclMedian, d_lclPpkPrev, d_lclPpkNext, d_lclRangeMedianP99875, d_lclRangeP00135ToMedian As Double

        d_lclPpkNext = 0 : d_lclPpkPrev = 0 : d_lclMedian = 0 : d_lclRangeMedianP99875 = 0 : d_lclRangeP00135ToMedian = 0

        ' The median here comes from interpolated grouped data, not from CalculateMedian.
        d_lclMedian = CalculatePercentile(0.5)
        ' Despite its name, this holds the median minus the lower (0.135th) percentile, the spread
        ' below the median.
        d_lclRangeMedianP99875 = d_lclMedian - d_lclPercentile2
        If Not d_lclRangeMedianP99875 = 0 Then
            d_lclPpkPrev = (d_lclMedian - d_lclLSL) / d_lclRangeMedianP99875
        End If
        d_lclRangeP00135ToMedian = d_lclPercentile1 - d_lclMedian
        If Not d_lclRangeP00135ToMedian = 0 Then
            d_lclPpkNext = (d_lclUSL - d_lclMedian) / d_lclRangeP00135ToMedian
        End If
        ' Ppk is the smaller side. Example: median 9, LSL 4, USL 13 and percentiles 6 and 12 give
        ' 5/3 ≈ 1.667 and 4/3 ≈ 1.333, so Ppk is 1.333. A zero spread leaves its side at 0, so Ppk
        ' comes out no greater than 0.
        If d_lclPpkPrev <= d_lclPpkNext Then
            d_lclPpkNonParametric = d_lclPpkPrev
        Else
            d_lclPpkNonParametric = d_lclPpkNext
        End If
        d_lclPpkNonParametric = FormatNumber(d_lclPpkNonParametric, i_lclPrecisionInd)
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
End Class
