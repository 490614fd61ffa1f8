Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class ClsTrendAnalysis


    ''' <summary>
    ''' Writes one CorrectiveAction row for a raised trend, keyed by the current job fields held on
    ''' this class. Nothing is written for a PCT chart. When b_ReadingTaken is set, only trends 2
    ''' and 3 are written. Otherwise every trend is written, and the run trends 4 to 11 also carry
    ''' the list of sample numbers that formed the run. Level and Trend are taken ByRef but are only
    ''' read.
    ''' </summary>
    Public Sub InsertIntoCorrectiveAction(ByRef Level As Short, ByRef Trend As Short)
        ' Any failure while building or running the insert goes to DisplayError, so the caller
        ' carries on without an error being raised.
        On Error GoTo ErrHandler
        'Adds the corrective action to the CorrectiveAction table.
        Dim Sql As String
        Sql = ""
        Dim lclTime As String
        Dim lclCorrectiveInstruction As String
        Dim lclTrend As Short
        lclTrend = 0
        lclTrend = Trend
        ' The current time is the fallback sample time used below when s_lclSampleTime is empty.
        lclTime = CStr(VB6.Format(TimeOfDay, "HH:MM:SS AM/PM"))
        ' Any dots in the formatted time become colons, so the stored time always uses colon
        ' separators.
        lclTime = CStr(Replace(lclTime, ".", ":"))
        ' All three are Short. lclSampleNo1 below is the same variable as lclSampleno1, since
        ' Visual Basic names are not case-sensitive.
        Dim lclSampleno1, LcllclSampleNo, lclSampleNo2 As Short
        lclSampleNo1 = 0
        LcllclSampleNo = 0
        lclSampleNo2 = 0
        ' For the run trends, lclSampleNo1 is the first sample of the run, found by stepping back
        ' run length minus one from the current sample. Example: l_lclSampleNo=20 with a run of 5
        ' gives 20-5+1=16. Each up/down pair of ids shares one run counter.
        Select Case lclTrend
            Case 4, 5
                lclSampleNo1 = l_lclSampleNo - i_lclUpDownRunsTrendsMean
                lclSampleNo1 = lclSampleNo1 + 1
            Case 6, 7
                lclSampleNo1 = l_lclSampleNo - i_lclUpDownRunsTrendsRange
                lclSampleNo1 = lclSampleNo1 + 1
            Case 8, 9
                lclSampleNo1 = l_lclSampleNo - i_lclGreaterLessTrendsMean
                lclSampleNo1 = lclSampleNo1 + 1
            Case 10, 11
                lclSampleNo1 = l_lclSampleNo - i_lclGreaterLessTrendsRange
                lclSampleNo1 = lclSampleNo1 + 1
        End Select
        ' This turns the run into a comma list that ends with a comma. Continuing the example, 16
        ' is followed by 17 to 20, which gives "16,17,18,19,20,".
        Select Case lclTrend
            Case 4, 5, 6, 7, 8, 9, 10, 11
                ' Option Strict Off lets the Short become its string form here.
                lclCorrectiveInstruction = lclSampleNo1
                lclSampleNo2 = lclSampleNo1
                ' The loop runs l_lclSampleNo - lclSampleNo1 times, once for each sample after the
                ' first, up to and including the current one.
                For LcllclSampleNo = lclSampleNo1 To l_lclSampleNo - 1
                    lclSampleNo2 = lclSampleNo2 + 1
                    lclCorrectiveInstruction = lclCorrectiveInstruction & "," & lclSampleNo2
                Next LcllclSampleNo
                lclCorrectiveInstruction = lclCorrectiveInstruction & ","

        End Select

        ' Trends on a PCT chart are never written.
        If s_lclCurrentChart <> "PCT" Then
            ' With a reading taken, only trends 2 and 3 are inserted, and each branch runs its own
            ' statement. Every other id writes nothing, and no sample list is stored.
            If b_ReadingTaken Then
                If lclTrend >= 2 And lclTrend <= 3 Then
                    ' StationNo is gblLocalHostName when s_lclLocalHostName is empty and
                    ' s_lclLocalHostName otherwise. Apart from that, the two branches build the
                    ' same statement.
                    If s_lclLocalHostName = "" Then
                        Sql = "Insert into CorrectiveAction(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,"
                        Sql = Sql & "ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,"
                        ' Text keys go through SqlQuote and Trim, dates go through
                        ' ChangeDateFormat, and JobSerialno goes in unquoted as a number.
                        Sql = Sql & "sampletime,Manned) values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ","
                        Sql = Sql & "'" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "',"
                        Sql = Sql & "'" & SqlQuote(Trim(s_lclProcessCode)) & "'," & Trim(CType(l_lclJobSrNo, String)) & ",'" & SqlQuote(Trim(s_lclBatchNo)) & "',"
                        Sql = Sql & "'" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "','" & SqlQuote(Trim(s_lclJobStartTime)) & "',"
                        ' Levels is written as a quoted string, while Trend and SampleNo are
                        ' written as bare numbers.
                        Sql = Sql & "'" & CStr(Level) & "'," & CStr(Trend) & "," & l_lclSampleNo & "," & ""
                        ' Under g_SellanexCommonFile without g_HeatTreatment, an empty sample date
                        ' falls back to the current date and time. In every other case
                        ' s_lclSampleDate is used as it is. IIf evaluates both of its branches, so
                        ' both conversions run whichever value is chosen.
                        Sql = Sql & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleDate = "", "" & ChangeDateFormat(DateTime.Now), ChangeDateFormat(s_lclSampleDate)), ChangeDateFormat(s_lclSampleDate)) & ","

                        ' The sample time follows the same rule as the date, falling back to
                        ' lclTime.
                        Sql = Sql & "'" & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleTime = "", lclTime, "" & s_lclSampleTime), s_lclSampleTime) & "',"

                        Sql = Sql & "'" & s_lclManned & "')"
                        Call ExecuteNonQueryForDML(Sql)
                    ElseIf s_lclLocalHostName <> "" Then
                        Sql = "Insert into CorrectiveAction (WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,"
                        Sql = Sql & "BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned)"
                        Sql = Sql & " values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ","
                        Sql = Sql & "'" & s_lclLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "',"
                        Sql = Sql & "'" & SqlQuote(Trim(s_lclProcessCode)) & "'," & Trim(CType(l_lclJobSrNo, String)) & ",'" & SqlQuote(Trim(s_lclBatchNo)) & "',"
                        Sql = Sql & "'" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "','" & SqlQuote(Trim(s_lclJobStartTime)) & "',"
                        Sql = Sql & "'" & CStr(Level) & "'," & CStr(Trend) & "," & l_lclSampleNo & "" & ","
                        Sql = Sql & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleDate = "", "" & ChangeDateFormat(DateTime.Now), ChangeDateFormat(s_lclSampleDate)), ChangeDateFormat(s_lclSampleDate)) & ","
                        Sql = Sql & "'" & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleTime = "", lclTime, "" & s_lclSampleTime), s_lclSampleTime) & "',"

                        Sql = Sql & "'" & s_lclManned & "')"
                        Call ExecuteNonQueryForDML(Sql)
                    End If
                End If
            Else
                ' Without a reading taken, every trend id gets a row. Ids 1 to 3, 12 to 26 and 28
                ' leave out TrendSampleNos, and every other id, including the run trends 4 to 11,
                ' fills it from lclCorrectiveInstruction.
                Select Case lclTrend
                    Case 1 To 3, 12 To 26, 28
                        If s_lclLocalHostName = "" Then
                            Sql = "Insert into CorrectiveAction (WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,"
                            Sql = Sql & "BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned) "
                            Sql = Sql & " values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ","
                            Sql = Sql & "'" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclProcessCode)) & "'," & Trim(CType(l_lclJobSrNo, String)) & ",'" & SqlQuote(Trim(s_lclBatchNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "','" & SqlQuote(Trim(s_lclJobStartTime)) & "','" & CStr(Level) & "'," & CStr(Trend) & "," & l_lclSampleNo & "" & ","
                            Sql = Sql & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleDate = "", "" & ChangeDateFormat(DateTime.Now), ChangeDateFormat(s_lclSampleDate)), ChangeDateFormat(s_lclSampleDate)) & ","
                            Sql = Sql & "'" & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleTime = "", lclTime, "" & s_lclSampleTime), s_lclSampleTime) & "',"
                            Sql = Sql & "'" & s_lclManned & "')"
                        ElseIf s_lclLocalHostName <> "" Then
                            Sql = "Insert into CorrectiveAction (WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,"
                            Sql = Sql & "BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned)"
                            Sql = Sql & " values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ","
                            Sql = Sql & "'" & s_lclLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclProcessCode)) & "'," & Trim(CType(l_lclJobSrNo, String)) & ",'" & SqlQuote(Trim(s_lclBatchNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "','" & SqlQuote(Trim(s_lclJobStartTime)) & "','" & CStr(Level) & "'," & CStr(Trend) & "," & l_lclSampleNo & "" & ","
                            Sql = Sql & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleDate = "", "" & ChangeDateFormat(DateTime.Now), ChangeDateFormat(s_lclSampleDate)), ChangeDateFormat(s_lclSampleDate)) & ","
                            Sql = Sql & "'" & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleTime = "", lclTime, "" & s_lclSampleTime), s_lclSampleTime) & "',"

                            Sql = Sql & "'" & s_lclManned & "')"
                        End If

                    ' For ids outside 4 to 11 that reach this branch, such as 27,
                    ' lclCorrectiveInstruction was never set. Concatenating it adds nothing, so
                    ' TrendSampleNos is stored as an empty string.
                    Case Else
                        If s_lclLocalHostName = "" Then
                            Sql = "Insert into CorrectiveAction (WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,"
                            Sql = Sql & "BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned,"
                            Sql = Sql & "TrendSampleNos) values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ","
                            Sql = Sql & "'" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclProcessCode)) & "'," & Trim(CType(l_lclJobSrNo, String)) & ",'" & SqlQuote(Trim(s_lclBatchNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "','" & SqlQuote(Trim(s_lclJobStartTime)) & "',"
                            Sql = Sql & "'" & CStr(Level) & "'," & CStr(Trend) & "," & l_lclSampleNo & ","
                            Sql = Sql & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleDate = "", "" & ChangeDateFormat(DateTime.Now), ChangeDateFormat(s_lclSampleDate)), ChangeDateFormat(s_lclSampleDate)) & ","

                            Sql = Sql & "'" & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleTime = "", lclTime, "" & s_lclSampleTime), s_lclSampleTime) & "',"

                            ' The sample list goes in as one quoted string, with its trailing
                            ' comma kept.
                            Sql = Sql & "'" & s_lclManned & "','" & lclCorrectiveInstruction & "')"
                        ElseIf s_lclLocalHostName <> "" Then
                            Sql = "Insert into CorrectiveAction (WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,"
                            Sql = Sql & "BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned,"
                            Sql = Sql & "TrendSampleNos) values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ","
                            Sql = Sql & "'" & s_lclLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclProcessCode)) & "'," & Trim(CType(l_lclJobSrNo, String)) & ",'" & SqlQuote(Trim(s_lclBatchNo)) & "',"
                            Sql = Sql & "'" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "','" & SqlQuote(Trim(s_lclJobStartTime)) & "',"
                            Sql = Sql & "'" & CStr(Level) & "'," & CStr(Trend) & "," & l_lclSampleNo & "" & ","
                            Sql = Sql & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleDate = "", "" & ChangeDateFormat(DateTime.Now), ChangeDateFormat(s_lclSampleDate)), ChangeDateFormat(s_lclSampleDate)) & ","
                            Sql = Sql & "'" & IIf(g_SellanexCommonFile And Not g_HeatTreatment, IIf(s_lclSampleTime = "", lclTime, "" & s_lclSampleTime), s_lclSampleTime) & "',"

                            Sql = Sql & "'" & s_lclManned & "','" & lclCorrectiveInstruction & "')"
                        End If
                End Select
                ' One execute serves every branch of the Select above. Sql is always built before
                ' it, because the host-name test covers both the empty and the non-empty case.
                Call ExecuteNonQueryForDML(Sql)
            End If
        End If
        Exit Sub
ErrHandler:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub
End Class
