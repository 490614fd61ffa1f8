' Restores the trend-rule run counters when a control-chart form opens. It first reads the saved
' run counts for the current job from TrendForXBar and loads them into the counters of the rules
' enabled in DsXBarSetting. It then loads the job's sample rows and passes each non-zero counter
' through its ReverseRaising function. After each pair of counters it calls the routine that
' evaluates that pair. Counters of enabled rules are zeroed when no saved row exists, and all
' eight are zeroed when a form named by s_lclActiveForm is open.
Option Strict Off
Option Explicit On
Imports ADODB

Partial Friend Class ClsTrendAnalysis
	
    ''' <summary>
    ''' Nothing is assigned to the return value; callers use only the side effects on the class's
    ''' counters, DsSamplesFormLoad and b_lclFormIsLoad.
    ''' </summary>
    Function TrendSettingsAtFormLoad() As Object
        On Error GoTo ErrHandler
        Dim lngCounter As Integer
		Dim s_lclSQLString As String
        lngCounter = 0
        ' The restore runs only when s_lclActiveForm is empty, and the loop below zeroes only when
        ' it is not empty, so one call does one or the other but never both.
        If s_lclActiveForm = "" Then
            ' The key matches on every job identifier plus this station's host name. Text values
            ' have single quotes doubled, so O'Neil becomes O''Neil. Dates go through
            ' ChangeDateFormat unquoted, and the job serial number is inserted as a bare number.
            s_lclUpMeanRuns = "Select UpMeanRuns,DownMeanRuns,UpRangeRuns,DownRangeRuns,GreaterThanMeanRuns,LessThanMeansRuns,GreaterThanRangeRuns, LessThanRangeRuns  " & _
                                         "from TrendForXBar where " & _
                                         " WorkOrderNo = '" & Replace(s_lclWorkorderNo, "'", "''") & "' and " & _
                                         "  JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & _
                                         " and StationNo = '" & Replace(gblLocalHostName, "'", "''") & "'" & _
                                         " and  WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & _
                                         " and PartNo = '" & Replace(s_lclPartNo, "'", "''") & "'" & _
                                         " and ProcessCode = '" & Replace(s_lclProcessCode, "'", "''") & "'" & _
                                         " and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & _
                                         " and  BatchNo = '" & Replace(s_lclBatchNo, "'", "''") & "'" & _
                                         " and MachineNo = '" & Replace(s_lclMachineNo, "'", "''") & "'" & _
                                         " and PartParaCode = '" & Replace(s_lclPartParaCode, "'", "''") & "'" & _
                                         " and  JobStartTime = '" & Replace(s_lclJobStartTime, "'", "''") & "'"
            DsUpMeanRuns = DataSetReturn(s_lclUpMeanRuns)

            ' Only the first saved row is used. DsXBarSetting must already hold a row, or the
            ' first Rows(0) access sends control to ErrHandler.
            If DsUpMeanRuns.Tables(0).Rows.Count > 0 Then
                ' A rule counts as enabled if either its level 1 or its level 2 flag is "Y". For
                ' example, TrendsUpMean "N" with TrendsUpMeanLevel2 "Y" still loads UpMeanRuns.
                ' Counters of disabled rules keep whatever value they held before this call.
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMeanLevel2") = "Y" Then

                    i_lclTrendsRuns = DsUpMeanRuns.Tables(0).Rows(0).Item("UpMeanRuns")
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMeanLevel2") = "Y" Then
                    i_lclTrendsRunsDown = DsUpMeanRuns.Tables(0).Rows(0).Item("DownMeanRuns")
                End If
                ' This test reads the up-range level 1 flag from the class field
                ' s_lclTrendsUpRange rather than from DsXBarSetting, so that field must be set
                ' before this call.
                If s_lclTrendsUpRange = "Y" Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRangeLevel2") = "Y" Then
                    i_lclTrendsRunsRange = DsUpMeanRuns.Tables(0).Rows(0).Item("UpRangeRuns")
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRange") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRangeLevel2") = "Y" Then
                    i_lclTrendsDownRange = DsUpMeanRuns.Tables(0).Rows(0).Item("DownRangeRuns")
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanLevel2") = "Y" Then

                    i_lclGreaterThanMean = DsUpMeanRuns.Tables(0).Rows(0).Item("GreaterThanMeanRuns")
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("LessThanMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanLevel2") = "Y" Then

                    i_lclLessThanMean = DsUpMeanRuns.Tables(0).Rows(0).Item("LessThanMeansRuns")
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRange") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRangeLevel2") = "Y" Then

                    i_lclGreaterThanRange = DsUpMeanRuns.Tables(0).Rows(0).Item("GreaterThanRangeRuns")
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRange") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRangeLevel2") = "Y" Then

                    i_lclLessThanRange = DsUpMeanRuns.Tables(0).Rows(0).Item("LessThanRangeRuns")
                End If


                s_lclSQLString = ""
                ' Homogenized samples are left out, and ordering by sample number keeps the rows
                ' in the sequence they were taken.
                s_lclSQLString = " Select xbar,SampleRange From JobSample" & _
                                " WHERE jobserialno=" & Trim(CStr(l_lclJobSrNo)) & _
                                " and MachineNo = '" & Replace(s_lclMachineNo, "'", "''") & "'" & _
                                " and partparacode='" & Replace(s_lclPartParaCode, "'", "''") & _
                                "' and HomogenizationInd = 'N' order by sampleno"
                ' DsSamplesFormLoad is filled here before the ReverseRaising and pair-evaluation
                ' calls and is cleared after the last of them. It holds this job's samples only
                ' during that span.
                DsSamplesFormLoad = DataSetReturn(s_lclSQLString)

                ' A zero count skips the call, so the counter stays at zero. For example, a saved
                ' UpMeanRuns of 3 is passed with l_lclSampleNo to ReverseRaisingOfTrendsUpMean,
                ' and the function's result replaces the 3.
                If i_lclTrendsRuns > 0 Then
                    i_lclTrendsRuns = ReverseRaisingOfTrendsUpMean(l_lclSampleNo, i_lclTrendsRuns)
                End If
                If i_lclTrendsRunsDown > 0 Then
                    i_lclTrendsRunsDown = ReverseRaisingOfTrendsDownMean(l_lclSampleNo, i_lclTrendsRunsDown)
                End If
                ' Both mean-trend counters are adjusted before this pair routine runs. Range,
                ' greater/less-than-mean and greater/less-than-range then follow the same
                ' adjust-then-evaluate order.
                TrendUpDownMeanRuns()

                If i_lclTrendsRunsRange > 0 Then
                    i_lclTrendsRunsRange = ReverseRaisingOfTrendsUpRange(l_lclSampleNo, i_lclTrendsRunsRange)
                End If
                If i_lclTrendsDownRange > 0 Then
                    i_lclTrendsDownRange = ReverseRaisingOfTrendsDownRange(l_lclSampleNo, i_lclTrendsDownRange)
                End If
                TrendUpDownRangeRuns()

                If i_lclGreaterThanMean > 0 Then
                    i_lclGreaterThanMean = ReverseRaisingOfGreaterThMean(l_lclSampleNo, i_lclGreaterThanMean)
                End If
                If i_lclLessThanMean > 0 Then
                    i_lclLessThanMean = ReverseRaisingOfLessThMean(l_lclSampleNo, i_lclLessThanMean)
                End If

                GreaterLessthanMean()

                If i_lclGreaterThanRange > 0 Then
                    i_lclGreaterThanRange = ReverseRaisingOfGreaterThRange(l_lclSampleNo, i_lclGreaterThanRange)
                End If
                If i_lclLessThanRange > 0 Then
                    i_lclLessThanRange = ReverseRaisingOfLessThRange(l_lclSampleNo, i_lclLessThanRange)
                End If

                GreaterLessthanRange()


                DsSamplesFormLoad.Clear()
            Else
                ' With no saved row for this job, each enabled rule starts from zero instead of a
                ' restored count.
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMeanLevel2") = "Y" Then
                    i_lclTrendsRuns = 0
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMeanLevel2") = "Y" Then
                    i_lclTrendsRunsDown = 0
                End If
                If s_lclTrendsUpRange = "Y" Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRangeLevel2") = "Y" Then
                    i_lclTrendsRunsRange = 0
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRange") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRangeLevel2") = "Y" Then
                    i_lclTrendsDownRange = 0
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanLevel2") = "Y" Then

                    i_lclGreaterThanMean = 0
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("LessThanMean") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanLevel2") = "Y" Then

                    i_lclLessThanMean = 0
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRange") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRangeLevel2") = "Y" Then

                    i_lclGreaterThanRange = 0
                End If
                If DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRange") = "Y" _
                    Or DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRangeLevel2") = "Y" Then

                    i_lclLessThanRange = 0
                End If
            End If
        End If
        ' This scan runs after both branches above, and its test requires s_lclActiveForm to be
        ' non-empty. Each open form is compared by Name, so a match zeroes all eight counters
        ' whether or not their rules are enabled.
        For lngCounter = 0 To My.Application.OpenForms.Count - 1
            If My.Application.OpenForms.Item(lngCounter).Name = s_lclActiveForm And Not s_lclActiveForm = "" Then
                i_lclTrendsRuns = 0
                i_lclTrendsRunsDown = 0
                i_lclTrendsRunsRange = 0
                i_lclTrendsDownRange = 0
                i_lclGreaterThanMean = 0
                i_lclLessThanMean = 0
                i_lclGreaterThanRange = 0
                i_lclLessThanRange = 0

            End If
        Next
        ' The flag is cleared only on the normal path. On an error, Exit Function is skipped, the
        ' flag keeps its prior value, and control passes to ErrHandler.
        b_lclFormIsLoad = False
        Exit Function
ErrHandler:
        ' The error number and description are passed on together with this function's name and
        ' the class name, and the function then ends without a retry.
        Call DisplayError(Err.Number, Err.Description, "TrendSettingsAtFormLoad: ", "ClsTrendAnalysis")
    End Function
End Class
