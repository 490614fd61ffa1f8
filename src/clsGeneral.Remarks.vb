' Serves chart display: it cuts per-point date and time text out of the chart's X-bar labels,
' reads remarks, machine events, corrective actions, reading serial numbers and sample numbers
' through the shared db connection, and keeps fill colours and font settings in class fields.
' ReadingDateMM and ReadingTimeMM size their output from UBoundYPosG and parse the same
' c_ChartData entry by the same s_lclCurrentChart rules, so entry k of each result describes the
' same point. The query helpers double single quotes in string parameters and use the history
' tables when gblChartType is "HISTR". Failures go to DisplayError, and the function then returns
' its default value.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class clsGeneral

    ''' <summary>
    ''' Has no declared return type, so it returns an Object. Error 9 (subscript out of range, for
    ''' example when the index or YPosG is not dimensioned) is ignored and Nothing is returned,
    ''' which the Short callers receive as 0.
    ''' </summary>
    Public Function UBoundYPosG(ByRef i_Index As Short)


        On Error GoTo Err_Handler

        UBoundYPosG = VB.UBound(c_ChartData(i_Index).YPosG)


        Exit Function
Err_Handler:
        If Err.Number = 9 Then
        Else
            Call DisplayError(Err.Number, Err.Description, "", "")

        End If
    End Function

    ''' <summary>
    ''' Returns an array of UBound+1 entries but fills only indexes 0 to UBound-1, so the last entry
    ''' stays Nothing. Empty labels, and chart types other than XCHT, XMRCT, PCT and XCHTWRAP, also
    ''' leave their entries empty.
    ''' </summary>
    Public Function ReadingDateMM(ByRef index As Short) As String()

        Dim k As Short
        Dim i As Short

        Dim lclctr As Short
        Dim lclTime As String
        Dim i_UBound As Short
        Dim sPlotReadingDateTime() As String
        On Error GoTo ErrHandler
        lclctr = 2
        i = 0
        i_UBound = UBoundYPosG(index)
        ReDim sPlotReadingDateTime(i_UBound)
        For k = 0 To i_UBound - 1

            ' With g_ValdenexSingapore, values are read by fixed position after trimming. The date
            ' is the 12 characters from position 7, and ReadingTimeMM takes the time from position
            ' 28.
            If Not (c_ChartData(index).XBarValues(k) = "") Then
                ' With g_ValdenexSingapore, values are read by fixed position after trimming. The
                ' date is the 12 characters from position 7, and ReadingTimeMM takes the time from
                ' position 28.
                If g_ValdenexSingapore And _
                (s_lclCurrentChart = "XCHT" Or s_lclCurrentChart = "XMRCT" Or _
                s_lclCurrentChart = "PCT") Then
                    sPlotReadingDateTime(k) = Trim(VB.Mid(Trim(c_ChartData(index).XBarValues(k)), 7, 12))

                Else
                    If s_lclCurrentChart = "XCHT" Or s_lclCurrentChart = "XMRCT" Or _
                  s_lclCurrentChart = "PCT" Then
                        If s_lclCurrentChart = "XCHT" Or s_lclCurrentChart = "PCT" Then
                            ' For XCHT and PCT, the text up to and including the first colon is
                            ' removed before the shared parsing starts, while XMRCT parses the
                            ' whole label. If there is no colon, InStr returns 0 and Mid keeps the
                            ' whole string.
                            lclTime = VB.Mid(c_ChartData(index).XBarValues(k), InStr(c_ChartData(index).XBarValues(k), ":") + 1, Len(c_ChartData(index).XBarValues(k)))
                        Else
                            lclTime = c_ChartData(index).XBarValues(k)
                        End If
                        ' Each pass removes text up to the next colon and trims the rest. For
                        ' example, the XMRCT label "R: 05-Mar-2021 : 10:15 AM" becomes
                        ' "05-Mar-2021 : 10:15 AM" after pass 1, giving the date "05-Mar-2021"
                        ' from its first 11 characters. Pass 2 leaves "10:15 AM", which
                        ' ReadingTimeMM uses.
                        For i = 1 To lclctr
                            lclTime = Trim(VB.Mid(lclTime, InStr(lclTime, ":") + 1, Len(lclTime)))
                            If i = 1 Then
                                sPlotReadingDateTime(k) = Trim(VB.Mid(lclTime, 1, 11))
                            End If
                        Next
                    ElseIf s_lclCurrentChart = "XCHTWRAP" Then
                        ' Wrapped charts keep the date in the first 11 characters of the raw
                        ' label, with no colon parsing.
                        sPlotReadingDateTime(k) = Trim(VB.Mid(c_ChartData(index).XBarValues(k), 1, 11))


                    End If
                End If
            End If

        Next k

        ' A copy is returned. If an error occurs, the handler runs instead and the function
        ' returns Nothing.
        ReadingDateMM = VB6.CopyArray(sPlotReadingDateTime)
        Exit Function
ErrHandler:

        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Produces the time for each point in the same layout as ReadingDateMM: same size, same empty
    ''' entries, and same chart-type rules.
    ''' </summary>
    Public Function ReadingTimeMM(ByRef index As Short) As String()
        Dim i As Short

        Dim k As Short
        Dim lclctr As Short
        Dim lcltime As String
        Dim i_UBound As Short
        Dim sPlotReadingDateTime() As String
        On Error GoTo ErrHandler
        lclctr = 2
        i = 0
        i_UBound = UBoundYPosG(index)
        ReDim sPlotReadingDateTime(i_UBound)
        For k = 0 To i_UBound - 1

            If Not (c_ChartData(index).XBarValues(k) = "") Then
                If g_ValdenexSingapore And _
                (s_lclCurrentChart = "XCHT" Or s_lclCurrentChart = "XMRCT" Or _
                s_lclCurrentChart = "PCT") Then
                    sPlotReadingDateTime(k) = Trim(VB.Mid(Trim(c_ChartData(index).XBarValues(k)), 28, 12))

                Else
                    If s_lclCurrentChart = "XCHT" Or s_lclCurrentChart = "XMRCT" Or _
                    s_lclCurrentChart = "PCT" Then
                        If s_lclCurrentChart = "XCHT" Or s_lclCurrentChart = "PCT" Then
                            ' Uses the same colon stripping as ReadingDateMM. The time is taken
                            ' after the second pass rather than the first.
                            lcltime = VB.Mid(c_ChartData(index).XBarValues(k), InStr(c_ChartData(index).XBarValues(k), ":") + 1, Len(c_ChartData(index).XBarValues(k)))
                        Else
                            lcltime = c_ChartData(index).XBarValues(k)
                        End If
                        For i = 1 To lclctr
                            lcltime = Trim(VB.Mid(lcltime, InStr(lcltime, ":") + 1, Len(lcltime)))
                            If i = 2 Then
                                ' Removes the last two characters of the text left after pass 2,
                                ' then trims. "10:15 AM" becomes "10:15". Text shorter than two
                                ' characters gives a negative length, which raises an error that
                                ' goes to the handler.
                                sPlotReadingDateTime(k) = Trim(VB.Mid(lcltime, 1, Len(lcltime) - 2))
                            End If
                        Next
                    ElseIf s_lclCurrentChart = "XCHTWRAP" Then
                        ' For wrapped charts, the time is the 12 characters from position 12 of
                        ' the raw label.
                        sPlotReadingDateTime(k) = Trim(VB.Mid(c_ChartData(index).XBarValues(k), 12, 12))


                    End If
                End If
            End If

        Next k

        ReadingTimeMM = VB6.CopyArray(sPlotReadingDateTime)
        Exit Function
ErrHandler:

        Call DisplayError(Err.Number, Err.Description, "", "")

    End Function

    ''' <summary>
    ''' Returns the Remarks value of the first matching row as an Object, or Nothing when no row
    ''' matches. "N" matches rows whose MachineEvent is null or 'N' and requires the exact reading
    ''' serial. "Y" with reading 0 ignores the reading serial. Any other flag leaves the statement
    ''' empty.
    ''' </summary>
    Public Function EventRemarks(ByRef i_JobSerialNo As Integer, ByRef s_PartParaCode As String, ByRef i_SampleNo As Integer, Optional ByRef i_ReadingSrNo As Short = 0, Optional ByRef s_MachineEvent As String = "N")
        Dim s_SqlStatement As String
        Dim rs As ADODB.Recordset
        On Error GoTo ErrHandler:
        s_SqlStatement = ""
        If s_MachineEvent = "N" Then
            s_SqlStatement = "SELECT ER.Remarks FROM EventRemarks ER where ER.JobSerialno=" & i_JobSerialNo & " and ER.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and ER.SampleNo=" & i_SampleNo & " and  ER.ReadingSerialNo = " & i_ReadingSrNo & " and (MachineEvent is Null or MachineEvent='N')"
        ElseIf s_MachineEvent = "Y" Then
            If i_ReadingSrNo = 0 Then
                s_SqlStatement = "SELECT ER.Remarks FROM EventRemarks ER where ER.JobSerialno=" & i_JobSerialNo & " and ER.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and ER.SampleNo=" & i_SampleNo & " and MachineEvent='Y'"
            Else
                s_SqlStatement = "SELECT ER.Remarks FROM EventRemarks ER where ER.JobSerialno=" & i_JobSerialNo & " and ER.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and ER.SampleNo=" & i_SampleNo & " and  ER.ReadingSerialNo = " & i_ReadingSrNo & " and MachineEvent='Y'"

            End If
        End If

        rs = db.Execute(s_SqlStatement)

        ' Only the first row is read, so any further matching remarks are ignored.
        If rs.EOF = False Then EventRemarks = rs.Fields("Remarks").Value
        rs.Close()
        rs = Nothing
        Exit Function
ErrHandler:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Joins EventRemarks to Parameter rows of type MEVENT, matching the stored Remarks code
    ''' against ParaCode. It returns a flat array of triples: formatted date, time, and description.
    ''' </summary>
    Public Function MachineEventRemarks(ByRef i_JobSerialNo As Integer, ByRef s_PartParaCode As String, ByRef i_SampleNo As Integer, Optional ByRef i_ReadingSrNo As Short = 0, Optional ByRef s_MachineEvent As String = "Y", Optional ByRef b_NoMachineRemark As Boolean = False) As String()
        Dim s_SqlStatement As String
        Dim i_ctr As Short
        Dim rs As New ADODB.Recordset
        Dim s_EventRem() As String
        On Error GoTo ErrHandler:
        s_SqlStatement = ""
        i_ctr = 0
        ' Is set to True before the query and cleared only when rows are counted, so the caller
        ' can detect the case where nothing was found.
        b_NoMachineRemark = True
        If s_MachineEvent = "Y" Then
            If i_ReadingSrNo = 0 Then
                s_SqlStatement = "SELECT ER.RemarksDate,ER.RemarksTime,PR.ParaDesc FROM EventRemarks ER,Parameter PR where  ER.JobSerialno=" & i_JobSerialNo & " and ER.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and  ER.SampleNo=" & i_SampleNo & " and ER.MachineEvent='Y' and PR.ParaCode=ER.Remarks and  PR.ParaTypeCode='MEVENT'"
            Else
                s_SqlStatement = "SELECT ER.RemarksDate,ER.RemarksTime,PR.ParaDesc FROM EventRemarks ER,Parameter PR where  ER.JobSerialno=" & i_JobSerialNo & " and ER.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and  ER.SampleNo=" & i_SampleNo & " and ER.ReadingSerialNo = " & i_ReadingSrNo & " and  ER.MachineEvent='Y' and PR.ParaCode=ER.Remarks and PR.ParaTypeCode='MEVENT'"
            End If
        End If
        rs = db.Execute(s_SqlStatement)

        If rs.RecordCount > 0 Then
            ' Makes room for three entries per row plus one spare slot. Two rows give ReDim(6):
            ' indexes 0 to 5 are filled and index 6 stays empty.
            ReDim s_EventRem(rs.RecordCount * 3)
            b_NoMachineRemark = False
        End If
        Do While rs.EOF = False
            s_EventRem(i_ctr) = VB6.Format(rs.Fields("RemarksDate").Value, "dd-MMM-yyyy")
            s_EventRem(i_ctr + 1) = VB6.Format(rs.Fields("RemarksTime").Value, "hh:mm:ss AM/PM")
            s_EventRem(i_ctr + 2) = rs.Fields("ParaDesc").Value
            i_ctr = i_ctr + 3
            rs.MoveNext()

        Loop
        MachineEventRemarks = VB6.CopyArray(s_EventRem)
        rs.Close()
        rs = Nothing
        Exit Function
ErrHandler:
        If Not rs Is Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
        rs = Nothing
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function


    ''' <summary>
    ''' Returns the first matching CorrectiveAction text, turning DBNull into "". It returns Nothing
    ''' when no row exists or after an error.
    ''' </summary>
    Public Function CorrectiveAction(ByRef i_JobSerialNo As Integer, ByRef s_PartParaCode As String, ByRef i_SampleNo As Integer, Optional ByRef s_TableName As String = "") As String
        Dim s_SqlStatement As String
        Dim rs As ADODB.Recordset
        On Error GoTo ErrHandler:
        s_SqlStatement = ""
        If gblChartType = "HISTR" Then
            s_SqlStatement = "SELECT CA.CorrectiveAction FROM HistCorrectiveAction CA where CA.JobSerialno=" & i_JobSerialNo & " and CA.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and CA.SampleNo=" & i_SampleNo & ""
        Else
            s_SqlStatement = "SELECT CA.CorrectiveAction FROM CorrectiveAction CA where CA.JobSerialno=" & i_JobSerialNo & " and CA.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and CA.SampleNo=" & i_SampleNo & ""

        End If
        rs = db.Execute(s_SqlStatement)

        If rs.EOF = False Then CorrectiveAction = IIf(IsDBNull(rs.Fields("CorrectiveAction").Value), "", rs.Fields("CorrectiveAction").Value)
        rs = Nothing
        Exit Function
ErrHandler:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function


    ''' <summary>
    ''' Style 1 makes all four colours white. Any other style uses yellow, lime, and a colour built
    ''' with RGB. The second colour is lime under the TELTAREL flags and the ScrollBar system colour
    ''' otherwise.
    ''' </summary>
    Private Sub SetColors(ByRef FillingStyle As Short)

        On Error GoTo ErrHandler
        If FillingStyle = 1 Then

            c_lclFirstColor = System.Drawing.Color.White
            c_lclSecondColor = System.Drawing.Color.White
            c_lclThirdColor = System.Drawing.Color.White
            c_lclFourthColor = System.Drawing.Color.White


        Else
            c_lclFirstColor = System.Drawing.Color.Yellow
            If g_TELTAREL Or g_TELTARELValtatix Then
                c_lclSecondColor = System.Drawing.Color.Lime
            Else
                c_lclSecondColor = System.Drawing.SystemColors.ScrollBar
            End If
            c_lclThirdColor = System.Drawing.Color.Lime
            c_lclFourthColor = System.Drawing.ColorTranslator.FromOle(RGB(450, 0, 110))


        End If

        Exit Sub
ErrHandler:
        Call DisplayError(Err.Number, Err.Description, "", "")

    End Sub

    ''' <summary>
    ''' Starts with element 0 and scans from index 1 to UBound-1, so the last element is never
    ''' compared. For {3, 7, 9}, only index 1 is checked and the result is 7. An empty array raises
    ''' an error, is reported, and returns 0.
    ''' </summary>
    Public Function MaxOfArray(ByRef ValueArray() As Single) As Single
        On Error GoTo Err_Handler
        Dim i As Short
        Dim fMax As Single
        i = 0
        fMax = 0

        fMax = ValueArray(0)
        For i = 1 To VB.UBound(ValueArray, 1) - 1
            If fMax < ValueArray(i) Then fMax = ValueArray(i)


        Next i
        MaxOfArray = fMax
        Exit Function

Err_Handler:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Copies the font and alignment settings into class fields so later drawing code can read
    ''' them. The chart and measurement flags default to False.
    ''' </summary>
    Public Sub VariableForFont(ByRef d_Height As Double, ByRef d_Width As Double, ByRef d_Escapement As Double, ByRef d_Orientation As Double, ByRef d_Weight As Double, ByRef i_Align As Short, Optional ByRef b_Chart As Boolean = False, Optional ByRef b_Measurement As Boolean = False)
        On Error GoTo Err_Handler
        d_lclHeight = d_Height
        d_lclWidth = d_Width
        d_lclEscapement = d_Escapement
        d_lclOrientation = d_Orientation
        d_lclWeight = d_Weight
        i_lclAlign = i_Align
        b_lclChart = b_Chart
        b_lclMeasurement = b_Measurement

        Exit Sub
Err_Handler:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Finds the reading serial for a job, parameter, date and time in JobReading, or in
    ''' HistoryJobReading for HISTR charts. It returns 0 when no row is counted.
    ''' </summary>
    Public Function RetrieveReadingNo(ByRef l_JobSrlNo As Integer, ByRef s_ParameterCode As String, ByRef s_ReadingDate As String, ByRef s_ReadingTime As String) As Short
        Dim s_Sql As String
        Dim rs As ADODB.Recordset
        On Error GoTo Err_Handler
        s_Sql = ""
        Dim s_Temp As String = "long time"
        ' Because s_ReadingTime is ByRef, changing dots to colons here also changes the caller's
        ' variable.
        s_ReadingTime = Replace(s_ReadingTime, ".", ":")
        If gblChartType = "HISTR" Then
            ' The date comes from ChangeDateFormat and is inserted as returned, without quotes.
            ' The time is compared as quoted text.
            s_Sql = "Select ReadingSerialNo from HistoryJobReading  where JobSerialno = " & l_JobSrlNo & " and PartParaCode= '" & Replace(s_ParameterCode, "'", "''") & "' and readingdate= " & ChangeDateFormat(s_ReadingDate) & " and ReadingTime= '" & Replace(Replace(s_ReadingTime, ".", ":"), "'", "''") & "'"
        Else
            s_Sql = "Select ReadingSerialNo from JobReading  where JobSerialno = " & l_JobSrlNo & " and PartParaCode= '" & Replace(s_ParameterCode, "'", "''") & "' and ReadingDate= " & ChangeDateFormat(s_ReadingDate) & " and ReadingTime= '" & Replace(Replace(s_ReadingTime, ".", ":"), "'", "''") & "'"
        End If
        rs = db.Execute(s_Sql)
        If rs.RecordCount > 0 Then
            RetrieveReadingNo = rs.Fields("ReadingSerialNo").Value
        End If
        rs = Nothing
        Exit Function
Err_Handler:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Works like RetrieveReadingNo but returns SampleNo. Here the dot-to-colon change happens only
    ''' inside the SQL text, so the caller's time string is left unchanged.
    ''' </summary>
    Public Function RetrieveSampleNo(ByRef l_JobSrlNo As Integer, ByRef s_ParameterCode As String, ByRef s_ReadingDate As String, ByRef s_ReadingTime As String) As Integer
        Dim s_Sql As String
        Dim rs As ADODB.Recordset
        On Error GoTo Err_Handler
        s_Sql = ""
        Dim s_Temp As String = "long time"
        If gblChartType = "HISTR" Then
            s_Sql = "Select SampleNo from HistoryJobReading  where JobSerialno = " & l_JobSrlNo & " and PartParaCode= '" & Replace(s_ParameterCode, "'", "''") & "' and readingdate= " & ChangeDateFormat(s_ReadingDate) & " and ReadingTime= '" & Replace(Replace(s_ReadingTime, ".", ":"), "'", "''") & "'"
        Else
            s_Sql = "Select SampleNo from JobReading  where JobSerialno = " & l_JobSrlNo & " and PartParaCode= '" & Replace(s_ParameterCode, "'", "''") & "' and readingdate= " & ChangeDateFormat(s_ReadingDate) & " and ReadingTime= '" & Replace(Replace(s_ReadingTime, ".", ":"), "'", "''") & "'"

        End If
        rs = db.Execute(s_Sql)
        ' Only the first row's SampleNo is used. When RecordCount is 0 or less, the function keeps
        ' its default value of 0.
        If rs.RecordCount > 0 Then
            RetrieveSampleNo = rs.Fields("SampleNo").Value
        End If
        rs = Nothing
        Exit Function
Err_Handler:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
End Class
