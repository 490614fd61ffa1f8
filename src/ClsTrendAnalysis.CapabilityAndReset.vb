' Provides the supporting routines of the trend analysis: capability checks that raise Ppk and Cpk
' trends, lookups of the trend count, the company station setting and trend messages, a reset of
' run counters, number formatting, and counters of consecutive samples above or below a centre
' line or rising or falling. The capability checks call InsertIntoCorrectiveAction and append
' level and trend pairs to i_lclarrTrendsIdAndLevels at the shared cursor i_lclInd.
' InitializationOfVariables sets that cursor back to zero along with the other counters, limits
' and flag strings. The run counters read rows fetched from JobSample for the current job, machine
' and parameter, or the class-level DsSamplesFormLoad table, and compare them against
' d_lclCenterMean or d_lclCenterRange as set elsewhere in the class. Every routine sends errors to
' DisplayError and returns, so a function that fails before setting its result returns its type's
' default.
Partial Friend Class ClsTrendAnalysis

    ''' <summary>
    ''' Reads the number of rows in Trends into i_lclNoOfTrends. The COUNT query yields one row, and
    ''' the lookup of Trendid matches the TrendId alias because ADO field names are not
    ''' case-sensitive. If the recordset reports no rows, i_lclNoOfTrends keeps its earlier value.
    ''' </summary>
    Private Sub NoOfTrends()
        Dim r_lclTrend As New ADODB.Recordset
        On Error GoTo err_Renamed
        Dim s_lcltmp As String = ""

        s_lcltmp = " Select count(Trend)as TrendId from Trends "

        ' Closing first keeps Open from failing if the recordset object is already open.
        If r_lclTrend.State = ObjectStateEnum.adStateOpen Then r_lclTrend.Close()
        r_lclTrend.Open(s_lcltmp, db, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If r_lclTrend.RecordCount > 0 Then
            i_lclNoOfTrends = r_lclTrend.Fields("Trendid").Value
        End If

        r_lclTrend.Close()
        r_lclTrend = Nothing
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
    ''' <summary>
    ''' Raises the level 1 trend with id 26 when d_lclPpk is strictly below the threshold
    ''' d_lclPpkValue: Ppk 1.1 against 1.33 raises it, while equal values do not. The corrective
    ''' action row is written first. Then the pair is stored in column i_lclInd (row 0 level, row 1
    ''' trend id), and the cursor advances so the next raised trend lands in the following column.
    ''' </summary>
    Private Sub PpKTrend()
        On Error GoTo err_Renamed
        Dim s_lclOutput As String = ""

        If d_lclPpk < d_lclPpkValue Then
            i_lclLevels = 1
            i_lclTrend = 26
            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
            i_lclInd = i_lclInd + 1
        End If
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Same pattern as PpKTrend, comparing d_lclCpk with d_lclCpkValue and raising level 1 trend 28
    ''' into the next free column of i_lclarrTrendsIdAndLevels.
    ''' </summary>
    Private Sub CpkTrend()
        On Error GoTo err_Renamed
        Dim s_lclOutput As String = ""
        If d_lclCpk < d_lclCpkValue Then
            i_lclLevels = 1    'Level 1 Trend
            i_lclTrend = 28
            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
            i_lclInd = i_lclInd + 1
        End If
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Chooses the station whose trend settings apply: when the first company row has
    ''' GlobalTrendSetting equal to Y the server name is used, otherwise this machine's host name. A
    ''' null setting converts to an empty string and so picks the host name. With no company rows,
    ''' s_lclSettingStationNo is left as it was.
    ''' </summary>
    Private Sub CheckingCompanySetting()
        On Error GoTo err_Renamed
        Dim DsCompany As DataSet
        DsCompany = DataSetReturn("Select * from company")
        If DsCompany.Tables(0).Rows.Count > 0 Then
            If DsCompany.Tables(0).Rows(0)("GlobalTrendSetting").ToString = "Y" Then
                s_lclSettingStationNo = gblServerName
            Else
                s_lclSettingStationNo = gblLocalHostName
            End If
        End If

        DsCompany.Dispose()
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Clears both counters of one run family and reruns that family's detection routine; either id
    ''' of a pair resets both of the pair's counters. Ids outside 4 to 11 match no case and change
    ''' nothing.
    ''' </summary>
    Public Sub ResettingOfTrends(ByRef Trendid As Short)
        On Error GoTo err_Renamed
        Select Case Trendid
            'TrendId : 4 and 5 Runs UP and Down
            Case 4, 5
                i_lclTrendsRuns = 0
                i_lclTrendsRunsDown = 0
                Call TrendUpDownMeanRuns()
                'TrendId : 6 and 7 Runs Range UP and Down
            Case 6, 7

                i_lclTrendsRunsRange = 0
                i_lclTrendsDownRange = 0
                Call TrendUpDownRangeRuns()
                'TrendId : 8 and 9 Greater Less than Mean  
            Case 8, 9

                i_lclGreaterThanMean = 0
                i_lclLessThanMean = 0
                Call GreaterLessthanMean()
                'TrendId : 10 and 11 Greater Less than Range 
            Case 10, 11


                i_lclGreaterThanRange = 0
                i_lclLessThanRange = 0
                Call GreaterLessthanRange()
        End Select
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    Private Sub SettingValuesToDecision()
        On Error GoTo err_Renamed
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    Private Sub ProcessSeqNo()
        Dim r_lclProcessSeqNo As New ADODB.Recordset
        On Error GoTo err_Renamed
        Dim s_lcltmp As String = ""
        ' Identifies the job by its full key plus this station. Single quotes in text values are
        ' doubled so they stay inside the SQL literals, while the serial number is inlined as a
        ' number and the dates as the text ChangeDateFormat returns.
        s_lcltmp = " Select QapProcessSeqNo from job Where " & _
                " partno =  '" & Replace(s_lclPartNo, "'", "''") & "' and " & _
                "ProcessCode =  '" & Replace(s_lclProcessCode, "'", "''") & "' and " & _
                "machineno =  '" & Replace(s_lclMachineNo, "'", "''") & "' and " & _
                "batchno =  '" & Replace(s_lclBatchNo, "'", "''") & "' and " & _
                "jobserialno =" & l_lclJobSrNo & " and " & _
                "JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & " and " & _
                "JobStartTime = '" & Replace(s_lclJobStartTime, "'", "''") & "' and " & _
                "WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & " and " & _
                "WorkOrderNo =  '" & Replace(s_lclWorkorderNo, "'", "''") & "' and " & _
                "StationNo ='" & Replace(gblLocalHostName, "'", "''") & "' order by jobserialno desc"

        If r_lclProcessSeqNo.State = ObjectStateEnum.adStateOpen Then r_lclProcessSeqNo.Close()
        r_lclProcessSeqNo.Open(s_lcltmp, db, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If r_lclProcessSeqNo.RecordCount > 0 Then


        End If
        r_lclProcessSeqNo = Nothing
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
    ''' <summary>
    ''' Formats Decval with Precision decimals by counting the digits after the point in its CStr
    ''' text. For example, 2.5 with precision 3 has one digit, so two zeros are appended to give
    ''' 2.500, and 3 with precision 2 has no point, giving 3.00.
    ''' </summary>
    Private Function DecToString(ByRef Decval As Double, ByRef Precision As Short) As String
        On Error GoTo err_Renamed
        Dim len1 As Short = 0
        Dim precval As String = ""
        Dim str1 As String = ""
        str1 = CStr(Decval)
        len1 = InStr(1, str1, ".")
        ' InStr gives the point's position or 0; a nonzero position is turned into the number of
        ' digits after it, which for 2.5 is 3 - 2 = 1.
        If len1 Then len1 = Len(str1) - len1
        ' Extra digits are removed by Math.Round, which rounds halves to even by default. The
        ' rounded text is not padded again, so 1.2049 with precision 2 gives 1.2.
        If len1 > Precision Then
            DecToString = CStr(Math.Round(CDbl(str1), Precision))
        ElseIf len1 = 0 Then
            DecToString = str1 & "." & New String("0", Precision)
        Else
            precval = New String("0", Precision - len1)
            DecToString = str1 & precval
        End If

        Exit Function
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Resets the shared analysis state before a new run: flags to False, trend strings to empty,
    ''' and counters, limits and statistics to zero. Setting i_lclInd to 0 makes later raised trends
    ''' overwrite i_lclarrTrendsIdAndLevels from its first column; the array itself is not cleared.
    ''' </summary>
    Private Sub InitializationOfVariables()
        On Error GoTo err_Renamed
        b_lclTrendAnalysisSuccess = False
        b_lclPointsOutsideMeanRaise = False
        s_lclUpMeanRuns = ""
        s_lclLevelOneMandatory = ""
        s_lclLevelTwoMandatory = ""
        s_lclManned = ""
        s_lclSettingStationNo = ""
        s_lclTrendsPointsOutsideLimitMean = ""
        s_lclTrendsPointsOutsideLimitRange = ""
        s_lclTrendsUpMean = ""
        s_lclTrendsDownRange = ""
        s_lclTrendsDownMean = ""
        s_lclTrendsGreaterThanMean = ""
        s_lclTrendsUpRange = ""
        s_lclTrendsLessThanMean = ""
        s_lclTrendsGreaterThanMeanRange = ""
        s_lclLessThanMeanRange = ""
        s_lclTrendsMiddleThirdMean = ""
        s_lclTrendsMiddleThirdRange = ""
        s_lclTrendsZoneAMean = ""
        s_lclTrendsZoneBMean = ""
        s_lclTrendsZoneCMean = ""
        s_lclTrendsZoneARange = ""
        s_lclTrendsZoneBRange = ""
        s_lclTrendsZoneCRange = ""
        s_lclTrendsUpMeanLevel2 = ""
        s_lclTrendsDownRangeLevel2 = ""
        s_lclTrendsUpRangeLevel2 = ""
        s_lclTrendsGreaterThanMeanLevel2 = ""
        s_lclTrendsLessThanMeanRangeLevel2 = ""
        s_lclTrendsDownMeanLevel2 = ""
        s_lclTrendsLessThanMeanLevel2 = ""
        s_lclTrendsGreaterThanMeanRangeLevel2 = ""

        s_lclRaisePpkTrend = ""
        s_lclRaiseCpkTrend = ""

        i_lclInd = 0
        i_lclTrend = 0
        i_lclLevels = 0
        i_lclNoOfTrends = 0
        i_lclPrecision = 0
        l_lclSampleNo = 0
        l_lclSampleCount = 0

        i_lclTrendsRuns = 0
        i_lclTrendsRunsDown = 0
        i_lclTrendsRunsRange = 0
        i_lclTrendsDownRange = 0
        i_lclGreaterThanMean = 0
        i_lclLessThanMean = 0
        i_lclGreaterThanRange = 0
        i_lclLessThanRange = 0
        i_lclUpDownRunsTrendsMean = 0
        i_lclUpDownRunsTrendsRange = 0
        i_lclGreaterLessTrendsMean = 0
        i_lclGreaterLessTrendsRange = 0
        i_lclZoneCPlus = 0
        i_lclZoneCMinus = 0
        i_lclZoneBPlus = 0
        i_lclZoneBMinus = 0
        i_lclZoneAPlus = 0
        i_lclZoneAMinus = 0
        i_lclZoneRangeCPlus = 0
        i_lclZoneRangeCMinus = 0
        i_lclZoneRangeBPlus = 0
        i_lclZoneRangeBMinus = 0
        i_lclZoneRangeAPlus = 0
        i_lclZoneRangeAMinus = 0
        i_lclCurrentTrend = 0
        i_lclCurrentLevel = 0

        i_lclTrendSettingRunsLevel1 = 0
        i_lclTrendSettingRunsLevel2 = 0
        i_lclTrendSettingGreaterLessRunsLevel1 = 0
        i_lclTrendSettingGreaterLessRunsLevel2 = 0

        d_lclPrevMean = 0
        d_lclPrevRange = 0
        d_lclXMean = 0
        d_lclRange = 0
        d_lclXDoubleBar = 0
        d_lclRangeBar = 0
        d_lclPpk = 0
        d_lclUClx = 0
        d_lclLCLx = 0
        d_lclUCLr = 0
        d_lclLSL = 0
        d_lclUSL = 0
        d_lclLCLr = 0
        ' With d_lclPpk and d_lclPpkValue both zero, PpKTrend raises nothing until real values are
        ' loaded, since 0 is not below 0.
        d_lclPpkValue = 0

        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Loads the configured message for a trend into s_lclTrendMessage, which is cleared first so
    ''' an unknown trend id leaves it empty. Only trend 27 on a manned station (s_lclManned Y) shows
    ''' the message in a box, with s_message appended.
    ''' </summary>
    Public Sub CustomisedMessage(ByRef i_Trendid As Short, Optional ByRef s_message As String = "")
        On Error GoTo err_Renamed
        Dim DsCustomisedMessage As DataSet
        Dim s_lcltmp As String = ""
        s_lclTrendMessage = ""
        s_lcltmp = " Select CustomisedMessage from Trends  Where Trend = " & i_Trendid

        DsCustomisedMessage = DataSetReturn(s_lcltmp)

        If DsCustomisedMessage.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(DsCustomisedMessage.Tables(0).Rows(0)("CustomisedMessage").ToString) Then
                s_lclTrendMessage = DsCustomisedMessage.Tables(0).Rows(0)("CustomisedMessage").ToString
                If i_Trendid = 27 And s_lclManned = "Y" Then
                    MsgBox(s_lclTrendMessage & s_message)
                End If
            End If
        End If

        DsCustomisedMessage.Dispose()
        Exit Sub
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Counts how many of the latest samples in a row have a SampleRange above (s_string G) or
    ''' below (L) the centre line d_lclCenterRange. It reads the last Nos samples of this job,
    ''' machine and parameter whose HomogenizationInd is N. The count stops at the first sample that
    ''' fails, and a value equal to the centre fails both tests. Any other s_string, or no rows
    ''' found, returns 0.
    ''' </summary>
    Public Function RangeGreaterLessRBar(ByRef LastSampleNos As Integer, ByRef Nos As Short, ByRef s_string As String) As Short
        Dim DsConstantSetting As New DataSet
        On Error GoTo err_Renamed
        Dim i_lclloopcounter As Short = 0
        Dim i_lclConstantSetting As Short = 0
        Dim i_lclcnt As Integer = 0
        Dim s_lcltmp As String = ""
        Dim x As Integer
        Dim ys As String
        ys = ""

        ' Builds the IN list of sample numbers from LastSampleNos - Nos + 1 up to LastSampleNos.
        ' With LastSampleNos 20 and Nos 5 the list is 16,17,18,19,20 and x is 17. With Nos 1 the
        ' loop does not run and the list holds only 20.
        ys = CStr(LastSampleNos - Nos + 1)
        x = LastSampleNos - Nos + 2
        For i_lclloopcounter = x To LastSampleNos
            ys = ys & "," & CStr(i_lclloopcounter)
        Next i_lclloopcounter
        s_lcltmp = " Select xbar,SampleRange From JobSample WHERE jobserialno=" & Trim(CStr(l_lclJobSrNo)) & _
                   " and MachineNo = '" & Replace(s_lclMachineNo, "'", "''") & "' and partparacode='" & Replace(s_lclPartParaCode, "'", "''") & "' and HomogenizationInd = 'N' and (sampleno) in (" & ys & ")"


        DsConstantSetting = DataSetReturn(s_lcltmp)
        If DsConstantSetting.Tables(0).Rows.Count > 0 Then

            If s_string = "G" Then

                i_lclcnt = DsConstantSetting.Tables(0).Rows.Count - 1
                ' Walks the returned rows from the last one back, at most Nos times, and stops
                ' early when rows run out. Ranges 3, 5, 6, 7 against a centre of 4 give 3, since
                ' 7, 6 and 5 exceed it and 3 ends the run.
                For i_lclloopcounter = LastSampleNos To x - 1 Step -1
                    If DsConstantSetting.Tables(0).Rows(i_lclcnt)("SampleRange") > d_lclCenterRange Then
                        i_lclConstantSetting = i_lclConstantSetting + 1
                        i_lclcnt = i_lclcnt - 1
                        If i_lclcnt < 0 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next i_lclloopcounter
                RangeGreaterLessRBar = i_lclConstantSetting
            End If

            If s_string = "L" Then
                i_lclConstantSetting = 0
                i_lclcnt = DsConstantSetting.Tables(0).Rows.Count - 1
                For i_lclloopcounter = LastSampleNos To x - 1 Step -1
                    If d_lclCenterRange > DsConstantSetting.Tables(0).Rows(i_lclcnt)("SampleRange") Then
                        i_lclConstantSetting = i_lclConstantSetting + 1
                        i_lclcnt = i_lclcnt - 1
                        If i_lclcnt < 0 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next i_lclloopcounter
                RangeGreaterLessRBar = i_lclConstantSetting
            End If
        End If

        DsConstantSetting.Clear()
        Exit Function
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Works like RangeGreaterLessRBar but compares each sample's XBar with d_lclCenterMean, so G
    ''' counts consecutive latest means above the centre and L those below it.
    ''' </summary>
    Public Function MeanGreaterLessXBar(ByRef LastSampleNos As Integer, ByRef Nos As Short, ByRef s_string As String) As Short
        Dim DsConstantSetting As New DataSet
        On Error GoTo err_Renamed
        Dim i_lclloopcounter As Short = 0
        Dim i_lclConstantSetting As Short = 0
        Dim i_lclcnt As Integer = 0
        Dim s_lcltmp As String = ""
        Dim x As Integer
        Dim ys As String

        ys = ""

        ys = CStr(LastSampleNos - Nos + 1)
        x = LastSampleNos - Nos + 2
        For i_lclloopcounter = x To LastSampleNos
            ys = ys & "," & CStr(i_lclloopcounter)
        Next i_lclloopcounter

        s_lcltmp = " Select xbar,SampleRange From JobSample WHERE jobserialno=" & Trim(CStr(l_lclJobSrNo)) & _
            " and MachineNo = '" & Replace(s_lclMachineNo, "'", "''") & "' and partparacode='" & Replace(s_lclPartParaCode, "'", "''") & "' and HomogenizationInd = 'N' and (sampleno) in (" & ys & ")"

        DsConstantSetting = DataSetReturn(s_lcltmp)
        If DsConstantSetting.Tables(0).Rows.Count > 0 Then

            If s_string = "G" Then

                i_lclcnt = DsConstantSetting.Tables(0).Rows.Count - 1
                ' XBar values 9, 12, 11 against a centre of 10 give 2 for G. For L, the newest
                ' value 11 is not below 10, so the count stays 0.
                For i_lclloopcounter = LastSampleNos To x - 1 Step -1
                    If DsConstantSetting.Tables(0).Rows(i_lclcnt)("XBar") > d_lclCenterMean Then
                        i_lclConstantSetting = i_lclConstantSetting + 1
                        i_lclcnt = i_lclcnt - 1
                        If i_lclcnt < 0 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next i_lclloopcounter
                MeanGreaterLessXBar = i_lclConstantSetting
            End If

            If s_string = "L" Then
                i_lclConstantSetting = 0
                i_lclcnt = DsConstantSetting.Tables(0).Rows.Count - 1
                For i_lclloopcounter = LastSampleNos To x - 1 Step -1
                    If d_lclCenterMean > DsConstantSetting.Tables(0).Rows(i_lclcnt)("XBar") Then
                        i_lclConstantSetting = i_lclConstantSetting + 1
                        i_lclcnt = i_lclcnt - 1
                        If i_lclcnt < 0 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next i_lclloopcounter
                MeanGreaterLessXBar = i_lclConstantSetting
            End If
        End If

        DsConstantSetting.Clear()
        Exit Function
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Counts the rising run that ends at the newest row of DsSamplesFormLoad by comparing each
    ''' XBar with the one before it, going back at most Nos steps. The run length includes the
    ''' newest sample, so it reaches Nos + 1 when every step rises. A newest value not above its
    ''' predecessor gives 0 instead of 1, and fewer than two rows also give 0.
    ''' </summary>
    Public Function ReverseRaisingOfTrendsUpMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Dim i_lclConsecutiveNosIncreasing As Short
        Dim i_lclJobIncreasingValues As Double
        Dim i_lclJobPreviousIncreasingValues As Double
        Dim i As Short = 0
        Dim i_lclcnt As Integer = 0

        On Error GoTo err_Renamed
        On Error GoTo err_Renamed
        i_lclConsecutiveNosIncreasing = 1
        i = 0
        i_lclcnt = 0
        i_lclJobIncreasingValues = 0
        i_lclJobPreviousIncreasingValues = 0
        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then


            i_lclcnt = DsSamplesFormLoad.Tables(0).Rows.Count - 1
            i_lclJobIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("XBar")
            ' XBar 10, 12, 11, 13, 15 from oldest to newest with Nos 5: 15 > 13 gives 2, 13 > 11
            ' gives 3, then 11 is not above 12, so 3 is returned. If rows run out first, the count
            ' reached so far is returned.
            For i = Nos To 1 Step -1
                i_lclcnt = i_lclcnt - 1
                If i_lclcnt < 0 Then Exit For
                i_lclJobPreviousIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("XBar")
                If i_lclJobIncreasingValues > i_lclJobPreviousIncreasingValues Then
                    i_lclConsecutiveNosIncreasing = i_lclConsecutiveNosIncreasing + 1
                    i_lclJobIncreasingValues = i_lclJobPreviousIncreasingValues
                Else
                    ' Only a break at the very first comparison resets the count to 0; a run of 2
                    ' or more keeps its length.
                    If i_lclConsecutiveNosIncreasing = 1 Then i_lclConsecutiveNosIncreasing = 0
                    Exit For
                End If
            Next i
            ReverseRaisingOfTrendsUpMean = i_lclConsecutiveNosIncreasing
        Else
            i_lclConsecutiveNosIncreasing = 0
            ReverseRaisingOfTrendsUpMean = i_lclConsecutiveNosIncreasing
        End If
        Exit Function
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Mirror of ReverseRaisingOfTrendsUpMean that counts a falling run of XBar, so 15, 13, 11 from
    ''' oldest to newest gives 3.
    ''' </summary>
    Public Function ReverseRaisingOfTrendsDownMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Dim i_lclConsecutiveNosdecreasing As Short
        Dim i_lclJobIncreasingValues As Double
        Dim i_lclJobPreviousIncreasingValues As Double
        Dim i As Short = 0
        Dim i_lclcnt As Integer = 0
        On Error GoTo err_Renamed
        On Error GoTo err_Renamed
        i_lclConsecutiveNosdecreasing = 1
        i = 0
        i_lclcnt = 0
        i_lclJobIncreasingValues = 0
        i_lclJobPreviousIncreasingValues = 0
        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then


            i_lclcnt = DsSamplesFormLoad.Tables(0).Rows.Count - 1
            i_lclJobIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("XBar")
            For i = Nos To 1 Step -1
                i_lclcnt = i_lclcnt - 1
                If i_lclcnt < 0 Then Exit For
                i_lclJobPreviousIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("XBar")
                ' Despite the variable names, this test needs the newer value to be strictly below
                ' the older one; an equal pair ends the run.
                If i_lclJobIncreasingValues < i_lclJobPreviousIncreasingValues Then
                    i_lclConsecutiveNosdecreasing = i_lclConsecutiveNosdecreasing + 1
                    i_lclJobIncreasingValues = i_lclJobPreviousIncreasingValues
                Else
                    If i_lclConsecutiveNosdecreasing = 1 Then i_lclConsecutiveNosdecreasing = 0
                    Exit For
                End If
            Next i
            ReverseRaisingOfTrendsDownMean = i_lclConsecutiveNosdecreasing
        Else
            i_lclConsecutiveNosdecreasing = 0
            ReverseRaisingOfTrendsDownMean = i_lclConsecutiveNosdecreasing
        End If
        Exit Function
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Same rising-run count as ReverseRaisingOfTrendsUpMean, applied to SampleRange instead of
    ''' XBar.
    ''' </summary>
    Public Function ReverseRaisingOfTrendsUpRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Dim i_lclConsecutiveNosIncreasing As Short
        Dim i_lclJobIncreasingValues As Double
        Dim i_lclJobPreviousIncreasingValues As Double
        Dim i As Short = 0
        Dim i_lclcnt As Integer = 0
        On Error GoTo err_Renamed
        On Error GoTo err_Renamed
        i_lclConsecutiveNosIncreasing = 1
        i = 0
        i_lclcnt = 0
        i_lclJobIncreasingValues = 0
        i_lclJobPreviousIncreasingValues = 0
        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then


            i_lclcnt = DsSamplesFormLoad.Tables(0).Rows.Count - 1
            i_lclJobIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("SampleRange")
            For i = Nos To 1 Step -1
                i_lclcnt = i_lclcnt - 1
                If i_lclcnt < 0 Then Exit For
                i_lclJobPreviousIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("SampleRange")
                If i_lclJobIncreasingValues > i_lclJobPreviousIncreasingValues Then
                    i_lclConsecutiveNosIncreasing = i_lclConsecutiveNosIncreasing + 1
                    i_lclJobIncreasingValues = i_lclJobPreviousIncreasingValues
                Else
                    If i_lclConsecutiveNosIncreasing = 1 Then i_lclConsecutiveNosIncreasing = 0
                    Exit For
                End If
            Next i
            ReverseRaisingOfTrendsUpRange = i_lclConsecutiveNosIncreasing
        Else
            i_lclConsecutiveNosIncreasing = 0
            ReverseRaisingOfTrendsUpRange = i_lclConsecutiveNosIncreasing
        End If
        Exit Function
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
    ''' <summary>
    ''' Falling-run count on SampleRange, as ReverseRaisingOfTrendsDownMean does for XBar; a flat or
    ''' rising first step returns 0.
    ''' </summary>
    Public Function ReverseRaisingOfTrendsDownRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Dim i_lclConsecutiveNosdecreasing As Short
        Dim i_lclJobIncreasingValues As Double
        Dim i_lclJobPreviousIncreasingValues As Double
        Dim i As Short = 0
        Dim i_lclcnt As Integer = 0
        On Error GoTo err_Renamed
        On Error GoTo err_Renamed
        i_lclConsecutiveNosdecreasing = 1
        i = 0
        i_lclcnt = 0
        i_lclJobIncreasingValues = 0
        i_lclJobPreviousIncreasingValues = 0
        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then


            i_lclcnt = DsSamplesFormLoad.Tables(0).Rows.Count - 1
            i_lclJobIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("SampleRange")
            For i = Nos To 1 Step -1
                i_lclcnt = i_lclcnt - 1
                If i_lclcnt < 0 Then Exit For
                i_lclJobPreviousIncreasingValues = DsSamplesFormLoad.Tables(0).Rows(i_lclcnt)("SampleRange")
                If i_lclJobIncreasingValues < i_lclJobPreviousIncreasingValues Then
                    i_lclConsecutiveNosdecreasing = i_lclConsecutiveNosdecreasing + 1
                    i_lclJobIncreasingValues = i_lclJobPreviousIncreasingValues
                Else
                    If i_lclConsecutiveNosdecreasing = 1 Then i_lclConsecutiveNosdecreasing = 0
                    Exit For
                End If
            Next i
            ReverseRaisingOfTrendsDownRange = i_lclConsecutiveNosdecreasing
        Else
            i_lclConsecutiveNosdecreasing = 0
            ReverseRaisingOfTrendsDownRange = i_lclConsecutiveNosdecreasing
        End If
        Exit Function
err_Renamed:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function
End Class
