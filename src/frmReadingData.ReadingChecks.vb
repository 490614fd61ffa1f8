' Validates each reading typed into grdReadings against its limits and keeps the per-job
' statistics and database records that go with it. Every method reads or writes the form-level
' fields: the current reading, the spec and control limits, and the j_lclJobs array addressed by
' job and parameter index. ValidateIndividualReading calls CheckForPreControl to decide whether to
' prompt, and calls Variation to fill the grid's Variation column. The remaining methods use
' DataSetReturn and ExecuteNonQueryForDML to query and update sample, message, best-sample and
' machine-event tables. Every method handles errors by passing them to DisplayError, so callers
' get back whatever result was set before the failure.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
	
	
	
    ''' <summary>
    ''' Copies the form's running sums, sample count and computed limits and capability indices into
    ''' the parameter entry at i_lclParaIndex of the job at i_lcljobIndex. The next sample for that
    ''' parameter therefore starts from these totals, so both indexes must point at the current job
    ''' and parameter when this is called.
    ''' </summary>
    Private Sub UpdateJobArrayDetails()
        On Error GoTo ErrHandler
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_XBarSum = d_lclXBarSum
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_RangeSum = d_lclRangeSum
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_SDSum = d_lclSDSum
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).l_SampleCount = l_lclSampleCount
        End With
        With j_lclJobs(i_lcljobIndex)
            ' Stores the number of the next sample rather than the one just finished. For example,
            ' after sample 4 the entry holds 5.
            .JobPrameters(i_lclParaIndex).l_SampleNumber = l_lclSampleNo + 1
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_LCLx = d_lclLCL
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_UCLx = d_lclUCL
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_LCLr = d_lclLCLr
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_UCLr = d_lclUCLr
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_LCLs = d_lclLCLs
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_UCLs = d_lclUCLs
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_Cpk = d_lclCpkValue
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_CP = d_lclCpValue
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_Ppk = d_lclPpkValue
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_PP = d_lclPpValue
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_sdLCLX = d_lclLCLxS
        End With
        With j_lclJobs(i_lcljobIndex)
            .JobPrameters(i_lclParaIndex).d_sdUCLX = d_lclUCLxS
        End With
        Exit Sub
ErrHandler:
        ' An out-of-range index or an empty array lands here, which can leave the entry partly
        ' updated.
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Returns True when correctiveaction already has at least one row for this job serial,
    ''' parameter code and sample number. The trend is added as a filter only when it is non-zero.
    ''' </summary>
    Private Function CheckSampleNoExist(ByVal l_JobSerialNumber As Double, ByRef s_ParameterCode As String, ByVal l_lclSampleNo As Short, Optional ByVal i_Trend As Short = 0) As Boolean
        On Error GoTo ErrHandler
        Dim rs_Action As DataSet
        Dim s_CheckSampleSql As String

        ' Single quotes in the parameter code are doubled so the text literal stays intact. The
        ' numeric job serial and sample number are concatenated as they are.
        s_CheckSampleSql = "select * from correctiveaction where JobSerialno=" & l_JobSerialNumber & " and PartParaCode='" & _
                            Replace(s_ParameterCode, "'", "''") & "' and sampleNo=" & l_lclSampleNo
        ' When the trend is 0, rows of every trend count as a match.
        If i_Trend <> 0 Then
            s_CheckSampleSql = s_CheckSampleSql & " and Trend = " & i_Trend
        End If

        rs_Action = DataSetReturn(s_CheckSampleSql)
        If rs_Action.Tables(0).Rows.Count > 0 Then
            CheckSampleNoExist = True
        Else
            CheckSampleNoExist = False
        End If
        rs_Action.Dispose()
        Exit Function
ErrHandler:
        ' On a query failure the function returns its default, False, so the sample is treated as
        ' not yet recorded.
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Inserts one Messages row for each user whose RoleID is SUPER. Each row carries today's date,
    ''' this machine's host name and the given text.
    ''' </summary>
    Private Sub InsertSampleFrequencyMessage(ByRef s_MessageStr As String)
        On Error GoTo ErrHandler
        Dim rs_Msg As DataSet
        Dim p As Integer = 0
        Dim lclMsgStr As String = ""
        Dim s_Sql As String = ""
        s_Sql = "Select UserCode From Users Where RoleID = 'SUPER' "
        rs_Msg = DataSetReturn(s_Sql)
        ' When no supervisor exists, nothing is inserted.
        If rs_Msg.Tables(0).Rows.Count = 0 Then Exit Sub
        ' The insert is built once up to the opening quote of UserCode. Each user's code and the
        ' closing quote and parenthesis are appended to a fresh copy inside the loop.
        s_Sql = " Insert Into Messages (SendDate,FromMachineNo,Message,UserCode) values ( "
        s_Sql = s_Sql & ChangeDateFormat(Now.Date) & ","
        s_Sql = s_Sql & "'" & Replace(gblLocalHostName, "'", "''") & "','" &
        Replace(s_MessageStr, "'", "''") & "','"
        If rs_Msg.Tables(0).Rows.Count = 0 Then Exit Sub
        For p = 0 To rs_Msg.Tables(0).Rows.Count - 1
            ' Rows whose UserCode is null are skipped, so they get no message.
            If IsDBNull(rs_Msg.Tables(0).Rows(p).Item("UserCode")) = False Then
                lclMsgStr = ""
                lclMsgStr = s_Sql & Replace(rs_Msg.Tables(0).Rows(p).Item("UserCode").ToString, "'", "''") & "')"
                ExecuteNonQueryForDML(lclMsgStr)
            End If
        Next
        rs_Msg.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Returns True once the parameter's sampling interval, in minutes, has passed since its stored
    ''' start time. It then clears that start time, so the next call returns False until a new start
    ''' time is stored.
    ''' </summary>
    Private Function ElapseSampleFreq(ByRef i_JobIndex As Short, ByRef i_ParaIndex As Short) As Boolean
        On Error GoTo ErrHandler
        Dim i_SampleFreq As Short = 0
        Dim v_lclElapseTime As Object
        Dim v_lclADDTime As Object = 0
        v_lclElapseTime = 0
        ElapseSampleFreq = False

        v_lclElapseTime = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).v_lclStartTime
        i_SampleFreq = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).i_SampleFrequency
        ' An interval of a full day (1440 minutes) or more is never reported as elapsed.
        If i_SampleFreq >= (24 * 60) Then
            Exit Function
        Else
            ' A start time of 0 means no timer is running for this parameter.
            If v_lclElapseTime = 0 Then
                Exit Function
            Else
                ' The start time is reduced to its time of day and TimeOfDay carries no date
                ' either, so the clock time since the start is taken, wrapping past midnight.
                ' Example: a start of 10:50:00 AM with a frequency of 15 is due at 11:05:00 AM,
                ' and the check turns True from then on.
                v_lclADDTime = CDate(VB6.Format(v_lclElapseTime, "hh:mm:ss AM/PM"))
                ' The elapsed seconds are taken modulo one day. For example, a start of 11:50:00
                ' PM checked at 12:05:00 AM gives -85500 + 86400 = 900 seconds, which meets a
                ' 15-minute interval.
                If (DateDiff(DateInterval.Second, CDate(v_lclADDTime), TimeOfDay) + 86400) Mod 86400 >= i_SampleFreq * 60 Then
                    ElapseSampleFreq = True
                    ' The start time is reset to 0 so that the same interval does not trigger a
                    ' second time.
                    v_lclElapseTime = 0
                    j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).v_lclStartTime = v_lclElapseTime
                End If
            End If
        End If
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function

    ''' <summary>
    ''' Checks the form's current reading against the limits for the chosen side and returns False
    ''' only when an operator rejects an out-of-limit value. In every other case it returns True,
    ''' and then fills in the variation when g_Ofm is set.
    ''' </summary>
    Private Function ValidateIndividualReading(ByVal s_AckChannelNo As String, ByVal i_MyRowIndex As Short) As Boolean
        On Error GoTo ErrHandler
        Dim iResp As Short = 0
        Dim lclErrMsg As PROQMSErrorsMultiLang
        Dim lclErrTitle1 As String
        Dim lclErrBtn1 As PROQMSErrorsMultiLang
        Dim lclErrBtn2 As PROQMSErrorsMultiLang
        Dim lblKey1 As String
        Dim lblKey2 As String
        

        ' For pre-control parameters the acknowledgement channel is recorded before any check is
        ' made.
        If CheckForPreControl(i_MyRowIndex) = True Then cGeneral.AckChannelNo = s_AckChannelNo
        With Me
            'CHECK FOR BEYOND LIMIT
            Select Case s_lclOneSidedIndicator
                ' B checks both sides. Specification limits (LSL/USL) are tested first, and
                ' control limits (LCL/UCL) only when the reading is within specification.
                Case "B"
                    If d_lclReading < d_lclLSL Or d_lclReading > d_lclUSL Then
                        ' Only manned stations on non-pre-control parameters are asked to confirm.
                        ' Otherwise the out-of-limit reading is accepted without a prompt.
                        If b_lclMannedStation And CheckForPreControl(i_MyRowIndex) = False Then
                            lclErrMsg = PROQMSErrorsMultiLang.MsgBeyondSpecificationLimits
                            lclErrTitle1 = ""
                            lblKey1 = "Yes/No"
                            lclErrBtn1 = 0
                            lclErrBtn2 = 0
                            lblKey2 = ""

                            iResp = CShort(RaiseErrorsMultiLang(lclErrMsg, lclErrTitle1, lblKey1, lclErrBtn1, lclErrBtn2, lblKey2, ""))
                            ' A reply of 7, the value of MsgBoxResult.No, rejects the reading. The
                            ' grid cell is blanked and its back colour reset, d_lclReading is
                            ' zeroed, and the function returns False without computing a
                            ' variation.
                            If iResp = 7 Then
                                grdReadings.CellValue(i_MyRowIndex, "Reading") = " "
                                grdReadings.CellBackColor(i_MyRowIndex, "Reading") = _
                                    Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.ColorTranslator.FromOle(-1)))
                                d_lclReading = 0
                                ValidateIndividualReading = False
                                Exit Function
                            End If
                        Else
                            If b_lclAutomatic = True Then
                            End If
                        End If
                    Else
                        If d_lclReading < d_lclLCL Or d_lclReading > d_lclUCL Then
                            ' When g_IsLimit is True, readings outside the control limits are
                            ' accepted without a prompt.
                            If g_IsLimit = False Then
                                If b_lclMannedStation And CheckForPreControl(i_MyRowIndex) = False Then
                                    lclErrMsg = PROQMSErrorsMultiLang.MsgBeyondLimits
                                    lclErrTitle1 = ""
                                    lblKey1 = "Yes/No"
                                    lclErrBtn1 = 0
                                    lclErrBtn2 = 0
                                    lblKey2 = ""

                                    iResp = CShort(RaiseErrorsMultiLang(lclErrMsg, lclErrTitle1, lblKey1, lclErrBtn1, lclErrBtn2, lblKey2, ""))
                                    If iResp = 7 Then
                                        grdReadings.CellValue(i_MyRowIndex, "Reading") = " "
                                        grdReadings.CellBackColor(i_MyRowIndex, "Reading") = _
                                            Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.ColorTranslator.FromOle(-1)))
                                        d_lclReading = 0
                                        ValidateIndividualReading = False
                                        Exit Function
                                    End If
                                Else
                                    If b_lclAutomatic = True Then
                                    End If
                                End If
                            End If
                        End If
                    End If
                ' L checks only the lower side, against LSL first and then LCL. A reading above
                ' either upper limit passes.
                Case "L"
                    If d_lclReading < d_lclLSL Then
                        If b_lclMannedStation And CheckForPreControl(i_MyRowIndex) = False Then
                            lclErrMsg = PROQMSErrorsMultiLang.MsgBeyondSpecificationLimits
                            lclErrTitle1 = ""
                            lblKey1 = "Yes/No"
                            lclErrBtn1 = 0
                            lclErrBtn2 = 0
                            lblKey2 = ""

                            iResp = CShort(RaiseErrorsMultiLang(lclErrMsg, lclErrTitle1, lblKey1, lclErrBtn1, lclErrBtn2, lblKey2, ""))
                            If iResp = 7 Then
                                grdReadings.CellValue(i_MyRowIndex, "Reading") = " "
                                grdReadings.CellBackColor(i_MyRowIndex, "Reading") = _
                                    Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.ColorTranslator.FromOle(-1)))
                                d_lclReading = 0
                                ValidateIndividualReading = False
                                Exit Function
                            End If
                        Else
                            If b_lclAutomatic = True Then
                            End If
                        End If
                    Else
                        If d_lclReading < d_lclLCL Then
                            If g_IsLimit = False Then
                                If b_lclMannedStation And CheckForPreControl(i_MyRowIndex) = False Then
                                    lclErrMsg = PROQMSErrorsMultiLang.MsgBeyondLimits
                                    lclErrTitle1 = ""
                                    lblKey1 = "Yes/No"
                                    lclErrBtn1 = 0
                                    lclErrBtn2 = 0
                                    lblKey2 = ""

                                    iResp = CShort(RaiseErrorsMultiLang(lclErrMsg, lclErrTitle1, lblKey1, lclErrBtn1, lclErrBtn2, lblKey2, ""))
                                    If iResp = 7 Then
                                        grdReadings.CellValue(i_MyRowIndex, "Reading") = " "
                                        grdReadings.CellBackColor(i_MyRowIndex, "Reading") = _
                                            Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.ColorTranslator.FromOle(-1)))
                                        d_lclReading = 0
                                        ValidateIndividualReading = False
                                        Exit Function
                                    End If
                                Else
                                    If b_lclAutomatic = True Then
                                    End If
                                End If
                            End If
                        End If
                    End If
                ' U checks only the upper side, against USL first and then UCL. A reading below
                ' either lower limit passes.
                Case "U"
                    If d_lclReading > d_lclUSL Then
                        If b_lclMannedStation And CheckForPreControl(i_MyRowIndex) = False Then
                            lclErrMsg = PROQMSErrorsMultiLang.MsgBeyondSpecificationLimits
                            lclErrTitle1 = ""
                            lblKey1 = "Yes/No"
                            lclErrBtn1 = 0
                            lclErrBtn2 = 0
                            lblKey2 = ""

                            iResp = CShort(RaiseErrorsMultiLang(lclErrMsg, lclErrTitle1, lblKey1, lclErrBtn1, lclErrBtn2, lblKey2, ""))
                            If iResp = 7 Then
                                grdReadings.CellValue(i_MyRowIndex, "Reading") = " "
                                grdReadings.CellBackColor(i_MyRowIndex, "Reading") = _
                                    Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.ColorTranslator.FromOle(-1)))
                                d_lclReading = 0
                                ValidateIndividualReading = False
                                Exit Function
                            End If
                        Else
                            If b_lclAutomatic = True Then
                            End If
                        End If
                    Else
                        If d_lclReading > d_lclUCL Then
                            If g_IsLimit = False Then
                                If b_lclMannedStation And CheckForPreControl(i_MyRowIndex) = False Then
                                    lclErrMsg = PROQMSErrorsMultiLang.MsgBeyondLimits
                                    lclErrTitle1 = ""
                                    lblKey1 = "Yes/No"
                                    lclErrBtn1 = 0
                                    lclErrBtn2 = 0
                                    lblKey2 = ""

                                    iResp = CShort(RaiseErrorsMultiLang(lclErrMsg, lclErrTitle1, lblKey1, lclErrBtn1, lclErrBtn2, lblKey2, ""))
                                    If iResp = 7 Then
                                        grdReadings.CellValue(i_MyRowIndex, "Reading") = " "
                                        grdReadings.CellBackColor(i_MyRowIndex, "Reading") = _
                                            Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.ColorTranslator.FromOle(-1)))
                                        d_lclReading = 0
                                        ValidateIndividualReading = False
                                        Exit Function
                                    End If
                                Else
                                    If b_lclAutomatic = True Then
                                    End If
                                End If
                            End If
                        End If
                    End If
            End Select
            ' This point is reached for accepted readings and for any indicator value other than
            ' B, L or U.
            ValidateIndividualReading = True

            ' The variation is computed with the specification limits, whatever side indicator is
            ' set.
            If g_Ofm = True Then
                Call Variation(d_lclReading, d_lclLSL, d_lclUSL, i_MyRowIndex)
            End If
        End With
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Returns True when the job and parameter named by the row's JobIndex and ParaIndex columns
    ''' use the PCT online chart.
    ''' </summary>
    Private Function CheckForPreControl(ByRef i_grdCurRow As Short) As Boolean
        On Error GoTo ErrHandler
        Dim tmpJobSerial As String = ""
        Dim PartCode As String = ""
        Dim ParaCode As String = ""
        Dim ProcessCode As String
        Dim i As Short = 0

        ProcessCode = ""
        ' Row 0 is mapped to row 1 when the grid has rows. Because the argument is passed ByRef,
        ' the caller's variable changes to 1 as well.
        If grdReadings.RowCount > 0 And i_grdCurRow = 0 Then i_grdCurRow = 1
        tmpJobSerial = grdReadings.CellValue(i_grdCurRow, 1)
        PartCode = grdReadings.CellValue(i_grdCurRow, 3)
        ' The parameter code is the text in column 4 before "||". If the separator is missing, Mid
        ' receives a negative length and the error handler returns False.
        ParaCode = Trim(Mid(grdReadings.CellValue(i_grdCurRow, 4), 1, InStr(1, grdReadings.CellValue(i_grdCurRow, 4), "||") - 1))
        ProcessCode = j_lclJobs(grdReadings.CellValue(i_grdCurRow, "JobIndex")).s_ProcessCode
        i = CShort(grdReadings.RowCount)
        ' Only s_OnlineChart decides the result. The values read from the grid above do not affect
        ' it.
        If j_lclJobs(grdReadings.CellValue(i_grdCurRow, "JobIndex")).JobPrameters(grdReadings.CellValue(i_grdCurRow, "ParaIndex")).s_OnlineChart = "PCT" Then
            Return True
        End If
        Return False
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Writes d_lclBestSample to the Jobparameter row for this part, work order, work order date,
    ''' process, current parameter code and job serial number.
    ''' </summary>
    Private Sub UpdateBestSample(ByRef s_WorkOrderNo As String, ByRef s_WorkOrderDate As String, ByRef s_PartCode As String, ByRef s_ProcessCode As String)
        On Error GoTo ErrHandler
        Dim s_Sql As String
        ' Text keys are trimmed and their quotes are doubled. The numeric values and the date,
        ' formatted by ChangeDateFormat, are concatenated into the statement.
        s_Sql = "Update Jobparameter set BestSample = " & d_lclBestSample & " Where partno = '" & Replace(Trim(s_PartCode), "'", "''") & "'"
        s_Sql = s_Sql & " and workorderno = '" & Replace(Trim(s_WorkOrderNo), "'", "''") & "' and workorderdate = " & ChangeDateFormat(s_WorkOrderDate) & " "
        s_Sql = s_Sql & " and processcode = '" & Replace(Trim(s_ProcessCode), "'", "''") & "' and partparacode = '" & Replace(Trim(s_lclParameterCode), "'", "''") & "'"
        s_Sql = s_Sql & "  and Jobserialno = " & l_lclJobSerialNumber
        ExecuteNonQueryForDML(s_Sql)
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Turns pending machine events linked to one reading into event remarks, each recorded only
    ''' once. For each event it inserts an EventRemarks row, marks the event's detail row as done,
    ''' and updates the event master through cPQMS.
    ''' </summary>
    Private Sub InsertEventRemarkForMachineEvent(ByRef l_JobSrNo As Integer, ByRef s_PartParaCode As String, ByRef i_RdSrNo As Short, ByRef l_SampleNo As Integer, ByRef d_Reading As Double, ByRef d_ReadingDate As Date, ByRef s_ReadingTime As String, ByRef s_UserCode As String, ByRef d_EventDate As Date, ByRef s_EventTime As String)
        On Error GoTo ErrHandler
        Dim i As Integer = 0
        Dim rs_EventRem As DataSet
        Dim rs_EventMaster As DataSet
        Dim rsEvent As DataSet
        Dim s_sql As String = ""
        Dim s_Sql1 As String = ""
        Dim s_Sql2 As String = ""
        Dim s_Sql3 As String = ""
        Dim bln_EventMaster As Boolean = False
        Dim lng_SrNo As Short = 0
        ' Selects machine events on this machine whose detail rows match the job serial and
        ' parameter and are not yet marked Y. Each event must also be tied to the reading with
        ' this sample and reading serial number, and its event code must be a parameter of type
        ' MEVENT.
        s_sql = "SELECT distinct MD.SrNo,ME.EventDate,ME.EventTime,ReadingDate,ReadingTime,PR.ParaDesc,ME.EventCode FROM MachineEvent ME, MachineEventDetail MD,JobReading JR,Parameter PR where ME.SrNo=MD.SrNo and MD.JobSerialNo=JR.JobSerialNo and  MD.PartParaCode=JR.PartParaCode and ME.EventCode=PR.ParaCode and MD.JobSerialNo=" & l_JobSrNo & " and  MD.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and MD.Status<>'Y' and ME.MachineNo='" & Replace(s_lclMachineNo, "'", "''") & "' and JR.SampleNo=" & l_SampleNo & " and JR.ReadingSerialNo=" & i_RdSrNo & " and PR.ParaTypeCode='MEVENT'"

        rsEvent = DataSetReturn(s_sql)
        For i = 0 To rsEvent.Tables(0).Rows.Count - 1
            ' Because SrNo is converted to Short, a value above 32767 raises an overflow. That
            ' error goes to the handler and ends the loop.
            lng_SrNo = CShort(rsEvent.Tables(0).Rows(i).Item("SrNo").ToString)
            ' The event is processed only if the query built by DateTimeQuery, from the reading
            ' and event dates and times and this SrNo, returns rows.
            s_Sql1 = DateTimeQuery(s_sql, d_ReadingDate, s_ReadingTime, d_EventDate, s_EventTime, lng_SrNo)
            rs_EventMaster = DataSetReturn(s_Sql1)
            If rs_EventMaster.Tables(0).Rows.Count > 0 Then
                ' An existing machine-event remark with the same job, SrNo and parameter blocks a
                ' second insert.
                s_Sql2 = "Select SrNo from EventRemarks where JobSerialNo=" & l_JobSrNo & " and MachineEvent='Y' and "
                s_Sql2 = s_Sql2 & " SrNo=" & rsEvent.Tables(0).Rows(i).Item("SrNo").ToString & " "
                s_Sql2 = s_Sql2 & " and PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "'"
                rs_EventRem = DataSetReturn(s_Sql2)
                If rs_EventRem.Tables(0).Rows.Count > 0 Then bln_EventMaster = True
                If bln_EventMaster = False Then
                    ' The event code becomes the remark text. The remark is recorded under
                    ' gblLoggedInUser with the event date and time as the remark date and time.
                    s_Sql3 = "Insert Into EventRemarks(JobSerialno,ReadingSerialNo,PartParaCode,SampleNo,Remarks,Reading, "
                    s_Sql3 = s_Sql3 & " ReadingDate,ReadingTime,USERCODE,RemarksDate,RemarksTime,MachineEvent,SrNo) "
                    s_Sql3 = s_Sql3 & "values(" & l_JobSrNo & "," & i_RdSrNo & ",'" & Replace(s_PartParaCode, "'", "''") & "'," & l_SampleNo & ","
                    s_Sql3 = s_Sql3 & "'" & Replace(rsEvent.Tables(0).Rows(i).Item("EventCode").ToString, "'", "''") & "'," & d_Reading & ","
                    s_Sql3 = s_Sql3 & "" & ChangeDateFormat(d_ReadingDate) & ",'" & Replace(s_ReadingTime, "'", "''") & "','" & Replace(gblLoggedInUser, "'", "''") & "',"
                    s_Sql3 = s_Sql3 & "" & ChangeDateFormat(d_EventDate) & ", '" & Replace(s_EventTime, "'", "''") & "','Y',"
                    s_Sql3 = s_Sql3 & "" & rsEvent.Tables(0).Rows(i).Item("SrNo").ToString & ")"
                    ExecuteNonQueryForDML(s_Sql3)
                    ' Setting Status to Y drops this detail row from the first query on later
                    ' calls, so each event is processed once.
                    s_Sql3 = "Update MachineEventDetail set Status='Y' where JobSerialNo=" & l_JobSrNo & " "
                    s_Sql3 = s_Sql3 & " and SrNo=" & rsEvent.Tables(0).Rows(i).Item("SrNo").ToString & ""
                    s_Sql3 = s_Sql3 & " and PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "'"
                    ExecuteNonQueryForDML(s_Sql3)
                    cPQMS.UpdateMachineEventMaster(l_JobSrNo, CShort(rsEvent.Tables(0).Rows(i).Item("SrNo").ToString), "Y")
                End If
                ' The flag is cleared for each event so that a duplicate found earlier does not
                ' block the next event.
                bln_EventMaster = False
                rs_EventRem.Dispose()
            End If
            rs_EventMaster.Dispose()
        Next
        rsEvent.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Sets the Variation cell and d_lclVariation to the distance from the nearer specification
    ''' limit that was exceeded, rounded to i_lclPrecisionInd decimals. Out-of-spec cells are
    ''' coloured red and in-spec cells lime.
    ''' </summary>
    Private Sub Variation(ByRef d_lclReading As Double, ByRef d_lclLSL As Double, ByRef d_lclUSL As Double, ByRef i_MyRowIndex As Short)
        On Error GoTo ErrHandler
        With Me

            ' For example, a reading of 9.7 with LSL 10 and precision 2 gives -0.3. A reading of
            ' 10.45 with USL 10.2 gives 0.25.
            If (d_lclReading < d_lclLSL Or d_lclReading > d_lclUSL) Then
                If d_lclReading < d_lclLSL Then
                    d_lclVariation = CDbl(FormatNumber(d_lclReading - d_lclLSL, i_lclPrecisionInd))
                    grdReadings.CellValue(i_MyRowIndex, "Variation") = d_lclVariation
                    grdReadings.CellBackColor(i_MyRowIndex, "Variation") = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red))
                    grdReadings.CellSelected(i_MyRowIndex, "Variation") = False
                Else
                    If d_lclReading > d_lclUSL Then
                        d_lclVariation = CDbl(FormatNumber(d_lclReading - d_lclUSL, i_lclPrecisionInd))
                        grdReadings.CellValue(i_MyRowIndex, "Variation") = d_lclVariation
                        grdReadings.CellBackColor(i_MyRowIndex, "Variation") = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red))
                        grdReadings.CellSelected(i_MyRowIndex, "Reading") = True
                    End If
                End If
            Else
                ' Readings within specification, including those exactly on a limit, get a
                ' variation of 0.
                grdReadings.CellValue(i_MyRowIndex, "Variation") = 0
                d_lclVariation = 0
                grdReadings.CellBackColor(i_MyRowIndex, "Variation") = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Lime))
            End If
        End With
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub
    End Sub
End Class
