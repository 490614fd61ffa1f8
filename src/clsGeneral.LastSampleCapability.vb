' Grades readings against the chart spec limits to approve a setting, trims a station's temporary
' parameter table by chart type, and computes last-sample capability indices (Cp, Cpk, Pp, Ppk)
' over the most recent samples of a job parameter. CalculateLastSampleNo drives the capability
' path. It calls SampleStartEnd to find the sample-number window, sums XBar and SampleRange over
' that window in SQL, and gets sigma from StdDeviationForLastSampleNo. It then hands these to
' LastSampleNoCpkValue and LastSampleNoPpkValue, which write the shared d_lclLast* fields. Those
' routines read class fields (s_lclOneSidedInd, d_lclUSL, d_lclLSL, d_lclD2, i_lclPrecisionInd)
' that must already be set. Every routine sends runtime errors to DisplayError, so after a failure
' a function returns whatever its result held at that point.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Drawing.Printing
Imports ADODB
Partial Friend Class clsGeneral
#Region "Variables"

    Private Structure ChartData
        Dim YPosG() As Double
        Dim YPosL() As Double
        Dim XPosG() As Double
        Dim XPosL() As Double
        Dim XBarValues() As String
        Dim samplenos() As Integer
        'Specification limits drawing
        Dim OutSpecValues() As String
        Dim OutSpecYPosG() As Double
        Dim OutSpecYPosL() As Double
        Dim OutSpecXPosG() As Double
        Dim OutSpecXPosL() As Double
        Dim BelowOutSpecValues() As String
        Dim BelowOutSpecYPosG() As Double
        Dim BelowOutSpecYPosL() As Double
        Dim BelowOutSpecXPosG() As Double
        Dim BelowOutSpecXPosL() As Double
    End Structure


    'Variables for Normal distribution chart
#End Region

    ''' <summary>
    ''' Adds one to the red, yellow or green counter for a reading, using the chart limits
    ''' d_lclUSLChart and d_lclLSLChart. For a two-sided spec ("B") the warning zone is a quarter of
    ''' the band width inside each limit. With LSL 10 and USL 20 the quarter is 2.5, so 21 is red,
    ''' 11 is yellow (below 12.5) and 15 is green. The comparisons are strict, so a reading exactly
    ''' on a limit is never red. Any other indicator value counts nothing.
    ''' </summary>
    Public Sub UpdateReadingCounts(ByRef CReading As Double)
        On Error GoTo ErrHand
        Select Case s_lclOneSidedInd
            Case "B"
                If CReading > d_lclUSLChart Or CReading < d_lclLSLChart Then
                    i_lclRedCount = i_lclRedCount + 1
                Else
                    If CReading > d_lclUSLChart - (d_lclUSLChart - d_lclLSLChart) / 4 Or CReading < d_lclLSLChart + (d_lclUSLChart - d_lclLSLChart) / 4 Then
                        i_lclYellowCount = i_lclYellowCount + 1
                    Else
                        i_lclGreenCount = i_lclGreenCount + 1
                    End If
                End If
            ' Lower-only spec: below LSL is red, and within a quarter of the band above LSL is
            ' yellow.
            Case "L"
                If CReading < d_lclLSLChart Then
                    i_lclRedCount = i_lclRedCount + 1
                Else
                    If CReading < d_lclLSLChart + (d_lclUSLChart - d_lclLSLChart) / 4 Then
                        i_lclYellowCount = i_lclYellowCount + 1
                    Else
                        i_lclGreenCount = i_lclGreenCount + 1
                    End If
                End If
            ' Upper-only spec: the yellow zone starts at the midpoint of the limits, not a quarter
            ' from USL. With LSL 10 and USL 20, a reading of 16 is yellow because it is above 15.
            Case "U"
                If CReading > d_lclUSLChart Then
                    i_lclRedCount = i_lclRedCount + 1
                Else
                    If CReading > (d_lclLSLChart + d_lclUSLChart) / 2 Then
                        i_lclYellowCount = i_lclYellowCount + 1
                    Else
                        i_lclGreenCount = i_lclGreenCount + 1
                    End If
                End If
        End Select
        Exit Sub
ErrHand:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Reads the counters built by UpdateReadingCounts and does not reset them. The result,
    ''' mirrored into b_lclApproveSetting, is True only with no red, no yellow and exactly five
    ''' greens, so four or six greens with no others still give False.
    ''' </summary>
    Public Function ValidateSettingOnUnload() As Boolean
        On Error GoTo lclErr
        ValidateSettingOnUnload = False
        b_lclApproveSetting = False

        If i_lclRedCount > 0 Then
            ValidateSettingOnUnload = False
            b_lclApproveSetting = False
            Exit Function
        End If

        ' A single yellow or several yellows both reject the setting.
        If i_lclYellowCount = 1 Then
            ValidateSettingOnUnload = False
            b_lclApproveSetting = False
            Exit Function
        ElseIf i_lclYellowCount > 1 Then
            ValidateSettingOnUnload = False
            b_lclApproveSetting = False
            Exit Function
        End If

        If i_lclGreenCount = 5 Then
            ValidateSettingOnUnload = True
            b_lclApproveSetting = True
        End If
        Exit Function

lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

	''' <summary>
	''' Works out whether every parameter row queued for this station uses the chart type whose
	''' fourth Chart character is 2. It collects the matching variable-type (PartParaType 'V')
	''' PartParaCodes from the work-order QAP table and compares their count with the station's
	''' temp-table row count. Only counts are compared, not the codes themselves. On a full match it
	''' returns True and leaves the temp table alone. On a partial match it raises the multilingual
	''' message and deletes the matching codes, returning False. With no match it returns False and
	''' deletes nothing.
	''' </summary>
	Public Function NonPreControlChart(ByRef s_WorkOrderNo As String, ByRef s_PartNo As String, ByRef s_ProcessCode As String, ByRef s_TableNameWoQAP As String, ByRef s_TempTable As String) As Boolean
        On Error GoTo lclErr
        Dim i_lclCount As Short
        Dim i_lclTotalCount As Short
        Dim lclSql As String = ""
        Dim lclRec As ADODB.Recordset
        Dim rsReady As ADODB.Recordset
        Dim lclstring As String = ""
        Dim lclstring1 As String = ""
        NonPreControlChart = False

        i_lclCount = 0
        ' The station key is the window-handle host name on the network setup and the local host
        ' name otherwise, so temp rows are only counted for the key this process wrote them under.
        If g_LGNetwork Then
            lclSql = " Select * from " & s_TempTable & " where StationNo = '" & Replace(gblHostnameWinHandle, "'", "''") & "' order by stationno"
        Else
            lclSql = " Select * from " & s_TempTable & " where StationNo = '" & Replace(gblLocalHostName, "'", "''") & "' order by stationno"
        End If
        rsReady = db.Execute(lclSql)
        If Not rsReady.EOF Then
            i_lclTotalCount = rsReady.RecordCount
        End If
        lclstring1 = "Select Chart,PartParaCode from " & s_TableNameWoQAP & " where WorkOrderNo='" & Replace(s_WorkOrderNo, "'", "''") & _
                                   "' and  PARTNO='" & Replace(s_PartNo, "'", "''") & "' and  PROCESSCODE='" & Replace(s_ProcessCode, "'", "''") & "' and PartParaType='V'"
        lclRec = db.Execute(lclstring1)
        Do While Not lclRec.EOF
            ' Mid takes the fourth character of Chart. If Chart is shorter or that character is
            ' not numeric, CDbl raises and control jumps to the error handler.
            If CDbl(Mid(lclRec.Fields("Chart").Value, 4, 1)) = 2 Then
                i_lclCount = i_lclCount + 1
                ' Builds a quoted, comma-separated list such as 'P1','P2' for the IN clause of the
                ' delete below.
                If lclstring = "" Then
                    lclstring = "'" & lclRec.Fields("PartParaCode").Value & "'"
                Else
                    lclstring = lclstring & "," & "'" & lclRec.Fields("PartParaCode").Value & "'"
                End If
            End If
            lclRec.MoveNext()
        Loop
        ' Both conditions are needed. Without i_lclCount > 0, an empty temp table with no matching
        ' parameters would count as a full match.
        If i_lclCount = i_lclTotalCount And i_lclCount > 0 Then
            NonPreControlChart = True
            Exit Function
        ElseIf i_lclCount > 0 Then 'Chart type is Pre Control chart
            Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgReportForVariableParameterNonPreCtrl, "", "", Nothing, Nothing, "", "")
        End If
        lclSql = ""
        If lclstring <> "" Then
            lclSql = "delete from " & s_TempTable & " where PartParaCode in (" & lclstring & ")"
            db.Execute(lclSql)
        End If
        lclRec = Nothing
        rsReady = Nothing
        Exit Function
lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Returns the readings of non-homogenized samples for one job and parameter. The array is
    ''' grown one slot after each row, so it always ends with one unused zero slot. For three
    ''' readings, slots 0 to 2 hold them and slot 3 is 0, which means the upper bound equals the
    ''' reading count. Cnt is a Short, so more than 32767 rows ends in the error handler.
    ''' </summary>
    Public Function ReadingArrayWithCount(ByVal l_JobSrNo As Integer, ByRef s_PartParaCode As String) As Double()
        On Error GoTo lclErr
        Dim lclSql As String = ""
        Dim lclRec As New ADODB.Recordset
        Dim Cnt As Short
        Dim d_lclXbarDataArr() As Double

        lclSql = ""
        lclSql = " Select JR.Reading from Jobsample JS,JobReading JR " & _
                    " where JR.JobSerialNo = " & l_JobSrNo & " and JR.PartParaCode = '" & Replace(Trim(s_PartParaCode), "'", "''") & "' and JR.HomogenizationInd = 'N'" & _
                    " and JR.JobSerialNo=JS.JobSerialNo " & _
                    " and JR.PartParaCode=JS.PartParaCode" & _
                    " AND Jr.SampleNo=Js.SampleNo" & _
                    " and JS.HomogenizationInd = 'N'"

        lclRec = db.Execute(lclSql)
        ReDim d_lclXbarDataArr(lclRec.RecordCount)

        Do While Not lclRec.EOF
            d_lclXbarDataArr(Cnt) = lclRec.Fields("Reading").Value
            Cnt = Cnt + 1
            ReDim Preserve d_lclXbarDataArr(Cnt)
            lclRec.MoveNext()
        Loop
        lclRec = Nothing

        ReadingArrayWithCount = VB6.CopyArray(d_lclXbarDataArr)
        Exit Function

lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Sets the last-sample capability fields for the last i_LastSampleNo samples out of
    ''' i_SampleCount. With 30 samples and a window of 25, SampleStartEnd supplies the start and end
    ''' sample numbers. With 10 samples and a window of 25, the window runs from sample 1 to the
    ''' last sample. With no window, no samples, or a count equal to the window size, the overall
    ''' Cp, Cpk, Pp and Ppk values are copied over unchanged.
    ''' </summary>
    Public Sub CalculateLastSampleNo(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String, ByVal i_SampleCount As Short, ByVal i_LastSampleNo As Short, Optional ByRef i_CurrentRow As Short = 0, Optional ByRef s_ProcName As String = "")
        On Error GoTo lclErr
        Dim d_lclXDoubleBarSum As Double
        Dim d_lclRangeSum As Double
        Dim d_lclStandardDeviation As Double
        Dim lclRec As DataSet
        Dim s_lclSql As String = "'"
        Dim a_lclCpkLastsample(2) As Short
        Dim i_lclSampleNoStart As Short
        Dim i_lclSampleNoEnd As Short
        d_lclRangeSum = 0
        d_lclXDoubleBarSum = 0
        d_lclStandardDeviation = 0
        i_lclSampleNoStart = 0
        i_lclSampleNoEnd = 0

        ' Only queried for a positive window size. Otherwise the array stays zero, and every
        ' branch that would read it has already been excluded.
        If i_LastSampleNo > 0 Then
            a_lclCpkLastsample = SampleStartEnd(l_JobSerialNo, s_PartParaCode, i_LastSampleNo)
        End If

        If (i_SampleCount > i_LastSampleNo) And (i_LastSampleNo <> 0) Then
            i_lclSampleNoStart = a_lclCpkLastsample(0)
            i_lclSampleNoEnd = a_lclCpkLastsample(1)
        ElseIf (i_SampleCount < i_LastSampleNo) And (i_LastSampleNo <> 0) And (i_SampleCount <> 0) Then
            i_lclSampleNoStart = 1
            i_lclSampleNoEnd = a_lclCpkLastsample(1)
        Else
            d_lclLastCpValue = d_lclCpValue
            d_lclLastCpkValue = d_lclCpkValue
            d_lclLastPpValue = d_lclPpValue
            d_lclLastPpkValue = d_lclPpkValue
            Exit Sub
        End If

        ' One aggregate row gives the XBar sum, the range sum and the number of non-homogenized
        ' samples inside the window. These become the inputs for both index routines.
        s_lclSql = "Select sum(XBar),sum(SampleRange),count(*) from JobSample" & _
                    " where JobSerialNo=" & l_JobSerialNo & _
                    " and  PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "'" & _
                    " and (SampleNo>=" & i_lclSampleNoStart & " and  SampleNo<=" & i_lclSampleNoEnd & ")" & _
                    " And (HomogenizationInd Is Null Or HomogenizationInd='N')"

        lclRec = DataSetReturn(s_lclSql)
        If lclRec.Tables(0).Rows.Count > 0 Then
            d_lclXDoubleBarSum = Val((lclRec.Tables(0).Rows(0).Item(0)).ToString)
            d_lclRangeSum = Val((lclRec.Tables(0).Rows(0).Item(1)).ToString)
            ' i_LastSampleNo is ByVal and is reused here as the real sample count in the window,
            ' which becomes the divisor downstream. It can be smaller than the requested window
            ' when sample numbers have gaps.
            i_LastSampleNo = CShort(Val((lclRec.Tables(0).Rows(0).Item(2)).ToString))
        End If

        d_lclStandardDeviation = StdDeviationForLastSampleNo(l_JobSerialNo, s_PartParaCode, i_lclSampleNoStart, i_lclSampleNoEnd)

        ' Cpk takes sigma from the average range, while Ppk takes the sigma computed from the
        ' individual readings.
        LastSampleNoCpkValue(i_LastSampleNo, d_lclXDoubleBarSum, d_lclRangeSum, i_CurrentRow, s_ProcName)
        LastSampleNoPpkValue(i_LastSampleNo, d_lclXDoubleBarSum, d_lclStandardDeviation, i_CurrentRow)
        lclRec.Dispose()

        Exit Sub
lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Estimates sigma as mean range divided by d_lclD2 and derives the indices from it. Cp is
    ''' (USL-LSL)/6σ, CPL is (Xbar-LSL)/3σ, CPU is (USL-Xbar)/3σ, and each is rounded to
    ''' i_lclPrecisionInd places before the minimum is taken. Take 10 samples with an XBar sum of
    ''' 260, a range sum of 20, d2 of 2.326, LSL 22 and USL 28. That gives Xbar 26 and σ about 0.86,
    ''' so CPL is about 1.55, CPU about 0.78, and Cpk is 0.78.
    ''' </summary>
    Public Sub LastSampleNoCpkValue(ByVal i_SampleCount As Short, ByVal d_XDoubleBarSum As Double, ByVal d_RangeSum As Double, Optional ByRef i_CurrentRow As Short = 0, Optional ByRef s_ProcName As String = "")
        On Error GoTo lclErr
        Dim d_lclXbar As Double
        Dim d_lclMovingRange As Double
        Dim d_lclStandardDeviation As Double

        d_lclMovingRange = 0
        d_lclXbar = 0
        d_lclStandardDeviation = 0

        Dim d_lclCPYValue As Double = 0
        Dim d_lclCPXValue As Double = 0
        Dim d_lclCPUValue As Double = 0

        If i_SampleCount > 0 Then
            ' Both inspection modes compute the same averages. Any other value leaves Xbar and the
            ' range at 0, so sigma is 0 and Cp and Cpk come out 0.
            If s_lcl100PercentInsp = "N" Then
                d_lclXbar = d_XDoubleBarSum / i_SampleCount
                d_lclMovingRange = d_RangeSum / i_SampleCount
            ElseIf s_lcl100PercentInsp = "Y" Then
                d_lclMovingRange = d_RangeSum / i_SampleCount
                d_lclXbar = d_XDoubleBarSum / i_SampleCount
            End If

            If i_SampleCount <> 0 Then
                d_lclStandardDeviation = d_lclMovingRange / d_lclD2
            End If

            If s_lclOneSidedInd = "B" Then
                If d_lclStandardDeviation <> 0 Then
                    d_lclLastCpValue = (d_lclUSL - d_lclLSL) / (6 * d_lclStandardDeviation)
                    d_lclLastCpValue = FormatNumber(d_lclLastCpValue, i_lclPrecisionInd)
                Else
                    d_lclLastCpValue = 0
                End If
            Else
                d_lclLastCpValue = 0
            End If

            ' When sigma is 0, CPL and CPU stay 0, so Cpk is 0 for every indicator.
            If d_lclStandardDeviation <> 0 Then
                d_lclCPXValue = (d_lclXbar - d_lclLSL) / (3 * d_lclStandardDeviation)
                d_lclCPXValue = FormatNumber(d_lclCPXValue, i_lclPrecisionInd)
                d_lclCPUValue = (d_lclUSL - d_lclXbar) / (3 * d_lclStandardDeviation)
                d_lclCPUValue = FormatNumber(d_lclCPUValue, i_lclPrecisionInd)
            End If

            ' For an indicator other than B, L or U, d_lclLastCpkValue keeps its previous value
            ' and is only re-rounded.
            Select Case s_lclOneSidedInd
                Case "B"
                    If d_lclCPXValue < d_lclCPUValue Then
                        d_lclLastCpkValue = d_lclCPXValue
                    Else
                        d_lclLastCpkValue = d_lclCPUValue
                    End If
                Case "L"
                    d_lclLastCpkValue = d_lclCPXValue
                Case "U"
                    d_lclLastCpkValue = d_lclCPUValue
            End Select

            d_lclLastCpkValue = FormatNumber(d_lclLastCpkValue, i_lclPrecisionInd)
            d_lclStandardDeviation = FormatNumber(d_lclStandardDeviation, i_lclPrecisionInd)
        Else
            d_lclLastCpValue = 0
            d_lclLastCpkValue = 0
            d_lclStandardDeviation = 0
        End If

        Exit Sub
lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Uses the same formulas as LastSampleNoCpkValue, but sigma is the standard deviation of the
    ''' individual readings passed in, and the results go to d_lclLastPpValue and d_lclLastPpkValue.
    ''' The average is the XBar sum divided by the sample count.
    ''' </summary>
    Public Sub LastSampleNoPpkValue(ByVal i_SampleCount As Short, ByVal d_XDoubleBarSum As Double, ByVal d_StandardDeviation As Double, Optional ByRef i_CurrentRow As Short = 0)
        On Error GoTo lclErr
        Dim d_lclXbar As Double
        Dim d_lclCPYValue As Double = 0
        Dim d_lclCPXValue As Double = 0
        Dim d_lclCPUValue As Double = 0

        d_lclXbar = 0

        If i_SampleCount > 0 Then
            d_lclXbar = d_XDoubleBarSum / i_SampleCount

            If s_lclOneSidedInd = "B" Then
                ' On a two-sided spec with zero sigma, Pp is set to 0.
                If d_StandardDeviation <> 0 Then
                    d_lclLastPpValue = (d_lclUSL - d_lclLSL) / (6 * d_StandardDeviation)
                    d_lclLastPpValue = FormatNumber(d_lclLastPpValue, i_lclPrecisionInd)
                Else
                    d_lclLastPpValue = 0
                End If
            Else
                d_lclLastPpValue = 0
            End If

            If d_StandardDeviation <> 0 Then
                d_lclCPXValue = (d_lclXbar - d_lclLSL) / (3 * d_StandardDeviation)
                d_lclCPXValue = FormatNumber(d_lclCPXValue, i_lclPrecisionInd)
                d_lclCPUValue = (d_lclUSL - d_lclXbar) / (3 * d_StandardDeviation)
                d_lclCPUValue = FormatNumber(d_lclCPUValue, i_lclPrecisionInd)
            End If

            ' As with Cpk, the two-sided case takes the smaller of the lower-side and upper-side
            ' values. An unmatched indicator keeps the previous Ppk.
            Select Case s_lclOneSidedInd
                Case "B"
                    If d_lclCPXValue < d_lclCPUValue Then
                        d_lclLastPpkValue = d_lclCPXValue
                    Else
                        d_lclLastPpkValue = d_lclCPUValue
                    End If
                Case "L"
                    d_lclLastPpkValue = d_lclCPXValue
                Case "U"
                    d_lclLastPpkValue = d_lclCPUValue
            End Select

            d_lclLastPpkValue = FormatNumber(d_lclLastPpkValue, i_lclPrecisionInd)

            d_lclLastPpValue = FormatNumber(d_lclLastPpValue, i_lclPrecisionInd)
        Else
            d_lclLastPpValue = 0
            d_lclLastPpkValue = 0
        End If

        Exit Sub
lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    ''' <summary>
    ''' Fetches the individual non-homogenized readings whose sample numbers fall in the inclusive
    ''' start-to-end window, ordered by sample and reading serial. It then passes them with their
    ''' non-NULL count to cPQMS.StandardDeviation.
    ''' </summary>
    Public Function StdDeviationForLastSampleNo(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String, ByVal i_SampleNoStart As Short, ByVal i_SampleNoEnd As Short) As Double
        On Error GoTo lclErr
        Dim s_lclSql As String = ""
        Dim d_lclAryRDR() As Double
        Dim rsSampleReading As DataSet
        Dim i_lclCount As Integer = 0
        Dim i_lclValidCount As Integer = 0

        s_lclSql = " Select JR.Reading, JR.ReadingSerialNo" & _
                                        " from JobReading JR, " & _
                                        " JobSample JS" & _
                                        " where JR.JobSerialNo= " & l_JobSerialNo & " and JR.PartParaCode= '" & Replace(s_PartParaCode, "'", "''") & _
                                        "' and  JR.JobSerialNo = JS.JobSerialNo and  JR.PartParaCode = JS.PartParaCode" & _
                                        " and JR.sampleno = JS.SampleNo" & _
                                        " and (JR.HomogenizationInd is null or  JR.HomogenizationInd = 'N')" & _
                                        " and (JR.SampleNo>=" & i_SampleNoStart & " and JR.SampleNo<=" & i_SampleNoEnd & ")  order by JR.SampleNo, JR.ReadingSerialNo"

        rsSampleReading = DataSetReturn(s_lclSql)

        ' The array is sized to row count + 1. Only the non-NULL readings are packed into it and
        ' counted, so the slots after them lie outside the count.
        ReDim Preserve d_lclAryRDR(rsSampleReading.Tables(0).Rows.Count)
        If rsSampleReading.Tables(0).Rows.Count > 0 Then
            For i_lclCount = 0 To rsSampleReading.Tables(0).Rows.Count - 1
                If Not IsDBNull(rsSampleReading.Tables(0).Rows(i_lclCount).Item("Reading")) Then
                    d_lclAryRDR(i_lclValidCount) = CDbl((rsSampleReading.Tables(0).Rows(i_lclCount).Item("Reading")).ToString)
                    i_lclValidCount = i_lclValidCount + 1
                End If
            Next i_lclCount
        End If

        StdDeviationForLastSampleNo = cPQMS.StandardDeviation(d_lclAryRDR, i_lclValidCount)

        rsSampleReading.Dispose()

        Exit Function
lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Lists the non-homogenized sample numbers in ascending order and returns the window as
    ''' element 0 (start) and element 1 (end). End is always the highest sample number. Start is the
    ''' sample i_CpkLastSample positions from the end, at row index lastIndex - N + 1. For 30 rows
    ''' numbered 1 to 30 and N = 25, the last index is 29, so start is at row 5, giving samples 6 to
    ''' 30.
    ''' </summary>
    Public Function SampleStartEnd(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String, ByRef i_CpkLastSample As Short) As Short()
        On Error GoTo lclErr
        Dim s_lclSq As String = ""
        Dim rsSampleReading As DataSet
        Dim a_lclSampleNo(2) As Short
        Dim i_lclSampleNoForStart As Short = 0
        Dim i_lclSampleNoForEnd As Short = 0
        Dim lclRowCount As Integer

        s_lclSq = " Select SampleNo from JobSample JS where  JS.PartParaCode = '" & Replace(s_PartParaCode, "'", "''") & "' "
        s_lclSq = s_lclSq & " and  JS.JobSerialNo = " & l_JobSerialNo & " And (JS.HomogenizationInd Is Null Or  Js.HomogenizationInd='N') "
        s_lclSq = s_lclSq & "order by SampleNo"
        rsSampleReading = DataSetReturn(s_lclSq)

        If rsSampleReading.Tables(0).Rows.Count > 0 Then
            lclRowCount = rsSampleReading.Tables(0).Rows.Count - 1
            i_lclSampleNoForEnd = CShort(rsSampleReading.Tables(0).Rows(lclRowCount).Item("SampleNo").ToString)
            ' When there are N rows or fewer, the whole set is used from sample 1. For example, 25
            ' rows have a last index of 24, which is less than 25. With no rows, both start and
            ' end stay 0.
            If lclRowCount >= i_CpkLastSample Then
                lclRowCount = (lclRowCount - i_CpkLastSample) + 1
                i_lclSampleNoForStart = CShort(rsSampleReading.Tables(0).Rows(lclRowCount).Item("SampleNo").ToString)
            Else
                i_lclSampleNoForStart = 1
            End If
        End If
        a_lclSampleNo(0) = i_lclSampleNoForStart
        a_lclSampleNo(1) = i_lclSampleNoForEnd
        SampleStartEnd = VB6.CopyArray(a_lclSampleNo)
        rsSampleReading.Dispose()
        Exit Function
lclErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function


#Region "Properties for Ver5.0"
    Public Property CalculationMethod() As String
        Get
            Return s_lclCalcMethod
        End Get
        Set(ByVal value As String)
            s_lclCalcMethod = value
        End Set
    End Property
#End Region

End Class
