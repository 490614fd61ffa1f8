' Scans every loaded job's parameters and raises a sample-frequency alarm for each whose next
' sample time has come. A parameter's due time is its start time plus its frequency in minutes.
' That time is compared with the clock by hour and minute in 12-hour form, and only when it falls
' on today's date. For a due parameter the code updates the matching trend-analysis control and
' clears the start time so the alarm fires once. When no matching sample record exists and a
' sample is expected, it also writes a CorrectiveAction row marked manned or unmanned. It reads
' form-level state (the job array, the station flags, the CSV reading date and time), and the only
' values it writes back into the job array are the cleared start times.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
	
	
    Private Sub CheckSampleFrequency()
        ' Any runtime error jumps to the handler at the end, which reports it and leaves the sub,
        ' so the jobs and parameters after the failing one are not checked on that call.
        On Error GoTo Error_renamed

        Dim Temp1 As Boolean
        Dim Temp4 As Boolean
        Dim NowHr As Short
        Dim NowMin As Short
        Dim i_lclK1 As Short
        Dim i As Short
        Dim i_lclK2 As Short
        Dim j As Short
        Dim SampleHr As Short
        Dim SampleMin As Short
        Dim i_lclIndx As Short
        Dim s_lcl100PercentInsp As String
        Dim s_lclAckChannelNo As String
        Dim s_lclWorkOrderNo As String
        Dim INITIAL_CATALOG As String
        Dim s_lclMachineNo As String
        Dim s_lclTrendAlarmMessage As String
        Dim s_lclParaCode As String = ""
        Dim s_lclPartCode As String = ""
        Dim sMySql As String
        Dim SampleStartTime As Object
        Dim SampleTime As Object
        Dim SampleDate As Object
        Dim SampleStartDate As Object

        s_lclMachineNo = ""
        s_lclWorkOrderNo = ""
        s_lclTrendAlarmMessage = ""
        s_lclAckChannelNo = ""
        s_lcl100PercentInsp = ""
        INITIAL_CATALOG = ""
        ' The label for the order number in the alarm text depends on whether jobs and work orders
        ' are combined; "y" in either case counts.
        If UCase(ModCommon.g_WoJobCombine) = "Y" Then
            INITIAL_CATALOG = "Job No"
        Else
            INITIAL_CATALOG = "Work Order No"
        End If

        ' With a job count of zero the loop body never runs.
        For i_lclK1 = 0 To i_lcljobCount - 1
            ' i holds the parameter array's upper bound, and the inner loop stops at i - 1, so the
            ' element at index i is not visited; an upper bound of 0 visits none.
            i = UBound(j_lclJobs(i_lclK1).JobPrameters)
            s_lclPartCode = j_lclJobs(i_lclK1).s_PartCode
            s_lclMachineNo = j_lclJobs(i_lclK1).s_MachineNo
            s_lclWorkOrderNo = j_lclJobs(i_lclK1).s_WorkOrderNumber
            ' The alarm text is reset to a single space for each job.
            s_lclTrendAlarmMessage = " "
            For i_lclK2 = 0 To i - 1
                s_lclParaCode = j_lclJobs(i_lclK1).JobPrameters(i_lclK2).s_Code
                SampleStartTime = j_lclJobs(i_lclK1).JobPrameters(i_lclK2).v_lclStartTime
                j = j_lclJobs(i_lclK1).JobPrameters(i_lclK2).i_SampleFrequency
                s_lclAckChannelNo = j_lclJobs(i_lclK1).JobPrameters(i_lclK2).s_AckChannelNo
                s_lcl100PercentInsp = j_lclJobs(i_lclK1).JobPrameters(i_lclK2).s_100PercentInsp

                ' A frequency above 9999 minutes leaves the parameter without any check.
                If j > 9999 Then
                Else
                    ' No start time (0 once its alarm is raised) skips this parameter only.
                    If Not IsDate(SampleStartTime) Then
                        Continue For
                    Else
                        ' The due time is the start time plus the frequency in minutes: a start of
                        ' 10:00 AM with a frequency of 30 gives 10:30 AM.
                        SampleStartDate = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, j, SampleStartTime)
                        SampleDate = CStr(Microsoft.VisualBasic.Compatibility.VB6.Format(SampleStartDate, "dd/MM/yyyy"))
                        ' When the long time text exceeds 11 characters, the due value is replaced
                        ' by the trimmed text of its default string form from the 11th character
                        ' on.
                        If Len(Microsoft.VisualBasic.Compatibility.VB6.Format(SampleStartDate, "HH:MM:SS AM/PM")) > 11 Then
                            SampleStartDate = Trim(Mid(SampleStartDate, 11, Len(SampleStartDate)))
                        End If
                        ' Temp1 stays False unless one of the cases below finds the due time
                        ' reached.
                        Temp1 = False
                        ' Hour and minute are cut from fixed positions of the "hh:mm AM/PM" text:
                        ' characters 1-2 give the hour (01 to 12), 4-5 the minute, and 7 onward
                        ' the AM or PM marker.
                        NowHr = CShort(Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(TimeOfDay, "hh:mm AM/PM"), 1, 2))
                        NowMin = CShort(Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(TimeOfDay, "hh:mm AM/PM"), 4, 2))
                        SampleHr = CShort(Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(SampleStartDate, "hh:mm AM/PM"), 1, 2))
                        SampleMin = CShort(Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(SampleStartDate, "hh:mm AM/PM"), 4, 2))
                        ' Only a due time on today's date can raise the alarm; a due time on any
                        ' other day leaves Temp1 False.
                        If DateDiff(DateInterval.Day, CDate(SampleStartDate).Date, Now.Date) = 0 Then
                            ' Within one half of the day, hour 12 is the first hour, so a clock at
                            ' 12 is earlier than any due hour from 1 to 11, and a due hour of 12
                            ' is earlier than any clock hour from 1 to 11. Example: due 12:40 AM,
                            ' now 01:05 AM gives SampleHr 12 and NowHr 1, so the alarm fires. With
                            ' due 10:30 and now 10:45 it fires on the minute test.
                            If Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(TimeOfDay, "hh:mm AM/PM"), 7, 8) = "AM" And Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(SampleStartDate, "hh:mm AM/PM"), 7, 8) = "AM" Then
                                If NowHr = 12 And SampleHr < 12 Then
                                    Temp1 = False
                                ElseIf SampleHr = 12 And (NowHr >= 1 And NowHr < 12) Then
                                    Temp1 = True
                                ElseIf NowHr = 12 And SampleHr = 12 And NowMin >= SampleMin Then
                                    Temp1 = True
                                ElseIf NowHr > SampleHr Then
                                    Temp1 = True
                                ElseIf NowHr = SampleHr And NowMin >= SampleMin Then
                                    Temp1 = True
                                End If
                            ElseIf Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(TimeOfDay, "hh:mm AM/PM"), 7, 8) = "PM" And Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(SampleStartDate, "hh:mm AM/PM"), 7, 8) = "PM" Then
                                ' Same rules as the AM branch, applied when both times fall in the
                                ' afternoon half.
                                If NowHr = 12 And SampleHr < 12 Then
                                    Temp1 = False
                                ElseIf SampleHr = 12 And (NowHr >= 1 And NowHr < 12) Then
                                    Temp1 = True
                                ElseIf NowHr = 12 And SampleHr = 12 And NowMin >= SampleMin Then
                                    Temp1 = True
                                ElseIf NowHr > SampleHr Then
                                    Temp1 = True
                                ElseIf NowHr = SampleHr And NowMin >= SampleMin Then
                                    Temp1 = True
                                End If
                            ElseIf Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(TimeOfDay, "hh:mm AM/PM"), 7, 8) = "PM" And Mid(Microsoft.VisualBasic.Compatibility.VB6.Format(SampleStartDate, "hh:mm AM/PM"), 7, 8) = "AM" Then
                                ' A clock in the PM half with a due time in the AM half means the
                                ' due time has passed. The reverse (clock AM, due PM) matches no
                                ' branch and stays not due.
                                Temp1 = True
                            End If
                        End If
                        If Temp1 = True Then
                            ' The alarm text names the parameter, part, machine and order label
                            ' with its number.
                            s_lclTrendAlarmMessage = s_lclParaCode & " of part: " & s_lclPartCode & " on machine: " & s_lclMachineNo & " for " & INITIAL_CATALOG & " : " & s_lclWorkOrderNo
                            i_lclIndx = j_lclJobs(i_lclK1).JobPrameters(i_lclK2).i_GridRow
                            ' The stored grid row is reduced by one to index cTrendAnalysis, so
                            ' row 1 maps to element 0.
                            i_lclIndx = i_lclIndx - 1
                            ' The manned flag is passed as the text "True" or "False".
                            cTrendAnalysis(i_lclIndx).SetManned() = CStr(b_lclMannedStation)
                            ' The on-screen message appears only when a sample is expected and the
                            ' station is not automatic.
                            If b_lclTimeToTake = True AndAlso b_lclAutomatic = False Then cTrendAnalysis(i_lclIndx).CustomisedMessage(VK_ESCAPE, " " & s_lclTrendAlarmMessage)
                            ' A manned station records every due parameter; without one, only
                            ' parameters with serial number "" or "1" are recorded.
                            If b_lclMannedStation Then
                                SampleTime = Microsoft.VisualBasic.Compatibility.VB6.Format(Now, "hh:mm:ss AM/PM")
                                ' Replacing periods keeps the stored time colon-separated even
                                ' where the culture's time separator is a period.
                                SampleTime = Replace(SampleTime, ".", ":")
                                ' The start time is cleared before the database check, so an error
                                ' in the check or insert still keeps this parameter from firing
                                ' again on the next call.
                                j_lclJobs(i_lclK1).JobPrameters(i_lclK2).v_lclStartTime = 0
                                Temp4 = False
                                ' The row is written only when CheckSampleNoExist reports no
                                ' existing record for this job serial, parameter, sample number
                                ' and trend code, and a sample is expected. This keeps a repeated
                                ' alarm from adding a duplicate row.
                                Temp4 = CheckSampleNoExist(j_lclJobs(i_lclK1).l_JobSerialNumber, s_lclParaCode, j_lclJobs(i_lclK1).JobPrameters(i_lclK2).l_SampleNumber, VK_ESCAPE)
                                If Temp4 = False And b_lclTimeToTake = True Then
                                    sMySql = ""

                                    ' Text values are trimmed and have single quotes doubled for
                                    ' the SQL literal. The serial number, trend code and sample
                                    ' number go in unquoted, dates pass through ChangeDateFormat,
                                    ' and Levels is always '2'.
                                    sMySql = "Insert into CorrectiveAction(" & _
                                   "WorkOrderNo," & "JobStartDate," & "StationNo," & "WorkOrderDate," & _
                                   "PartNo," & "ProcessCode," & "JobSerialno," & "BatchNo," & _
                                   "MachineNo," & "PartParaCode," & "JobStartTime," & "Levels," & _
                                   "Trend," & "SampleNo," & "Sampledate," & _
                                   "sampletime," & "Manned) values " & _
                                   "('" & Replace(Trim(s_lclWorkOrderNo), "'", "''") & "'," & ModCommon.ChangeDateFormat(j_lclJobs(i_lclK1).s_JobStartDate) & _
                                   ",'" & Replace(ModCommon.gblLocalHostName, "'", "''") & "'," & ModCommon.ChangeDateFormat(j_lclJobs(i_lclK1).s_WorkOrderDate) & ",'" & Replace(Trim(s_lclPartCode), "'", "''") & "','" & _
                                   Replace(Trim(j_lclJobs(i_lclK1).s_ProcessCode), "'", "''") & "'," & Trim(CStr(j_lclJobs(i_lclK1).l_JobSerialNumber)) & ",'" & _
                                   Replace(Trim(j_lclJobs(i_lclK1).s_Batchno), "'", "''") & "','" & Replace(Trim(s_lclMachineNo), "'", "''") & "','" & Replace(Trim(s_lclParaCode), "'", "''") & "','" & _
                                   Replace(Trim(j_lclJobs(i_lclK1).s_JobStartTime), "'", "''") & "','" & CStr(2) & "'," & CStr(VK_ESCAPE) & "," & _
                                   CStr(j_lclJobs(i_lclK1).JobPrameters(i_lclK2).l_SampleNumber) & ","
                                    ' With g_SellanexCommonFile set, the CSV reading date and time
                                    ' are used when non-empty, otherwise the current date and
                                    ' SampleTime. IIf evaluates every argument, so
                                    ' ChangeDateFormat runs on the CSV date even when it is empty
                                    ' or unused.
                                    sMySql = sMySql & IIf(ModCommon.g_SellanexCommonFile, _
                                    IIf(s_lclCSVFileReadingDate = "", ModCommon.ChangeDateFormat(Now.Date), ModCommon.ChangeDateFormat(s_lclCSVFileReadingDate)), ModCommon.ChangeDateFormat(Now.Date)) & ",'" & _
                                    Replace(CStr(IIf(ModCommon.g_SellanexCommonFile, IIf(s_lclCSVFileReadingTime = "", SampleTime, s_lclCSVFileReadingTime), SampleTime)), "'", "''") & "'," & _
                                   "'Y'" & ")"

                                    ModCommon.ExecuteNonQueryForDML(sMySql)
                                End If
                            Else
                                ' Parameters with any other serial number still get their trend
                                ' control updated, but they keep their start time, so they are
                                ' evaluated again on later calls.
                                If j_lclJobs(i_lclK1).JobPrameters(i_lclK2).s_SerialNo = "" Or j_lclJobs(i_lclK1).JobPrameters(i_lclK2).s_SerialNo = "1" Then
                                    ' The alarm text is handed to InsertSampleFrequencyMessage
                                    ' before the sample record is considered.
                                    InsertSampleFrequencyMessage(s_lclTrendAlarmMessage)
                                    SampleTime = Microsoft.VisualBasic.Compatibility.VB6.Format(Now, "hh:mm:ss AM/PM")
                                    SampleTime = Replace(SampleTime, ".", ":")
                                    j_lclJobs(i_lclK1).JobPrameters(i_lclK2).v_lclStartTime = 0
                                    Temp4 = False
                                    Temp4 = CheckSampleNoExist(j_lclJobs(i_lclK1).l_JobSerialNumber, s_lclParaCode, j_lclJobs(i_lclK1).JobPrameters(i_lclK2).l_SampleNumber, VK_ESCAPE)
                                    If Temp4 = False And b_lclTimeToTake = True Then
                                        sMySql = ""
                                        ' This is the same statement as the manned branch except
                                        ' that Manned is 'N'.
                                        sMySql = "Insert into CorrectiveAction(" & _
                                     "WorkOrderNo," & "JobStartDate," & "StationNo," & "WorkOrderDate," & _
                                     "PartNo," & "ProcessCode," & "JobSerialno," & "BatchNo," & _
                                     "MachineNo," & "PartParaCode," & "JobStartTime," & "Levels," & _
                                     "Trend," & "SampleNo," & "Sampledate," & _
                                     "sampletime," & "Manned) values " & _
                                     "('" & Replace(Trim(s_lclWorkOrderNo), "'", "''") & "'," & ModCommon.ChangeDateFormat(j_lclJobs(i_lclK1).s_JobStartDate) & _
                                     ",'" & Replace(ModCommon.gblLocalHostName, "'", "''") & "'," & ModCommon.ChangeDateFormat(j_lclJobs(i_lclK1).s_WorkOrderDate) & ",'" & Replace(Trim(s_lclPartCode), "'", "''") & "','" & _
                                     Replace(Trim(j_lclJobs(i_lclK1).s_ProcessCode), "'", "''") & "'," & Trim(CStr(j_lclJobs(i_lclK1).l_JobSerialNumber)) & ",'" & _
                                     Replace(Trim(j_lclJobs(i_lclK1).s_Batchno), "'", "''") & "','" & Replace(Trim(s_lclMachineNo), "'", "''") & "','" & Replace(Trim(s_lclParaCode), "'", "''") & "','" & _
                                     Replace(Trim(j_lclJobs(i_lclK1).s_JobStartTime), "'", "''") & "','" & CStr(2) & "'," & CStr(VK_ESCAPE) & "," & _
                                     CStr(j_lclJobs(i_lclK1).JobPrameters(i_lclK2).l_SampleNumber) & ","

                                        ' The sample date and time follow the same CSV-or-clock
                                        ' choice as the manned insert.
                                        sMySql = sMySql & IIf(ModCommon.g_SellanexCommonFile, _
                                            IIf(s_lclCSVFileReadingDate = "", ModCommon.ChangeDateFormat(Now.Date), ModCommon.ChangeDateFormat(s_lclCSVFileReadingDate)), _
                                            ModCommon.ChangeDateFormat(Now.Date)) & ",'" & Replace(CStr(IIf(ModCommon.g_SellanexCommonFile, IIf(s_lclCSVFileReadingTime = "", _
                                            SampleTime, s_lclCSVFileReadingTime), SampleTime)), "'", "''") & "'," & "'N'" & ")"

                                        ModCommon.ExecuteNonQueryForDML(sMySql)
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            Next i_lclK2
        Next i_lclK1

        ' Leaving here keeps the normal path from running into the error handler.
        Exit Sub
Error_renamed:
        ' Only the error number and description are passed; the other two arguments are empty.
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
End Class
