' Scans a job's stored samples for zone-rule runs on an X-bar/R chart and frees the class's
' datasets. Both analysis methods reset the shared run counters through InitializeZone. Each then
' reads the job's non-homogenized samples in sample order and derives zone boundaries by splitting
' the span between the control limits into sixths. It walks the rows keeping a run counter per
' rule, and when a run reaches its rule's length it raises a level-1 trend through
' InsertIntoCorrectiveAction. It also appends the level and trend id to i_lclarrTrendsIdAndLevels
' at the shared index i_lclInd, which neither method resets. Dispose releases the datasets these
' and other analyses fill.
Imports VB = Microsoft.VisualBasic
Imports System.io
Partial Friend Class ClsTrendAnalysis
    ''' <summary>
    ''' Zeroes the twelve run counters, six for the mean zones and six for the range zones; both
    ''' analysis methods call it first so runs never carry over from an earlier pass.
    ''' </summary>
    Private Sub InitializeZone()
        On Error GoTo L0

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
        Exit Sub
L0:

        DisplayError(Err.Number, Err.Description, "ClsTrendAnalysis", "InitializeZone")
    End Sub
    ''' <summary>
    ''' Checks the SampleRange column against the range chart limits d_lclUCLr and d_lclLCLr for
    ''' each rule whose Range flag is "Y". Upper C runs alarm at 7 and lower C at 10, upper B at 3
    ''' and lower B at 6, upper A at 2 and lower A at 4, raising trend ids 20 to 25 in that order.
    ''' </summary>
    Private Sub ZoneAnalysisForRange()
        '********************************************************************************************
        'Name of Module : TrendAnalysis
        'Purpose        :Zone Analysis For Range part if the chart is X-Mean R chart 
        '*********************************************************************************************
        Dim s_lclSQLStr As String
        Dim count As Short
        Dim i_lclRow As Short

        On Error GoTo L0
        ' Window values: each is compared with count, and a check runs only while its value does
        ' not exceed count. All start at zero, so when no window branch below applies, every gate
        ' stays open.
        Dim i_lclZoneCPlusCount, i_lclZoneCMinusCount As Short
        Dim i_lclZoneBPlusCount, i_lclZoneBMinusCount As Short
        Dim i_lclZoneAPlusCount, i_lclZoneAMinusCount As Short
        s_lclSQLStr = ""
        i_lclZoneAMinusCount = 0
        i_lclZoneAPlusCount = 0
        i_lclZoneBMinusCount = 0
        i_lclZoneBPlusCount = 0
        i_lclZoneCMinusCount = 0
        i_lclZoneCPlusCount = 0

        ' Reset happens before the settings test, so an early exit still leaves the counters at
        ' zero.
        InitializeZone()

        If (b_lclSettingNotDone) Then Exit Sub
        ' Rows come in sample order, which the run counting depends on, and homogenized samples
        ' are left out. Single quotes in the part parameter code are doubled for the SQL literal,
        ' and the job serial number is inserted as text.
        s_lclSQLStr = "Select jobsample.xbar,jobsample.SampleRange" & _
                        " from jobsample" & _
                        " where  jobsample.partparacode = '" & Replace(s_lclPartParaCode, "'", "''") & _
                        "' and  jobsample.jobserialno = " & Trim(CStr(l_lclJobSrNo)) & " and jobsample.HomogenizationInd = 'N' order by sampleno "
        DsZoneForRange = DataSetReturn(s_lclSQLStr)

        'CALCULATION OF ZONE FOR C
        If (DsZoneForRange.Tables(0).Rows.Count >=10 Or DsZoneForRange.Tables(0).Rows.Count >=7) And s_lclTrendsZoneCRange = "Y" Then
            ' Example with 12 rows: count is 3 and the lower-C value is 3, so that check is on.
            ' Upper C is 5, lower B 6, upper B 9, lower A 8 and upper A 10, all above count, so
            ' those checks stay off for the pass.
            If ((DsZoneForRange.Tables(0).Rows.Count >= 10)) Then
                i_lclZoneCMinusCount = DsZoneForRange.Tables(0).Rows.Count - 10
                i_lclZoneCMinusCount = i_lclZoneCMinusCount + 1
                count = i_lclZoneCMinusCount

                i_lclZoneCPlusCount = DsZoneForRange.Tables(0).Rows.Count - 7
                i_lclZoneBMinusCount = DsZoneForRange.Tables(0).Rows.Count - 6
                i_lclZoneBPlusCount = DsZoneForRange.Tables(0).Rows.Count - 3
                i_lclZoneAMinusCount = DsZoneForRange.Tables(0).Rows.Count - 4
                i_lclZoneAPlusCount = DsZoneForRange.Tables(0).Rows.Count - 2
            Else
                ' With 7 to 9 rows, count and the upper-C value are both rows minus 6 and lower C
                ' stays 0, so both C checks run. With 7 rows count is 1 and the lower-B value is
                ' 1, so lower B is on, while upper B and both A checks are off.
                i_lclZoneCPlusCount = DsZoneForRange.Tables(0).Rows.Count - 7
                i_lclZoneCPlusCount = i_lclZoneCPlusCount + 1
                count = i_lclZoneCPlusCount
                i_lclZoneBMinusCount = DsZoneForRange.Tables(0).Rows.Count - 6
                i_lclZoneBPlusCount = DsZoneForRange.Tables(0).Rows.Count - 3
                i_lclZoneAMinusCount = DsZoneForRange.Tables(0).Rows.Count - 4
                i_lclZoneAPlusCount = DsZoneForRange.Tables(0).Rows.Count - 2
            End If
            
            
        Else
            ' Reached when the C flag is off or there are fewer than seven rows. The C values stay
            ' 0, which leaves the C gates open, and count is rows minus 5. With 6 rows count is 1,
            ' so lower B (1) is on while upper B (3), lower A (2) and upper A (4) are off.
            If (DsZoneForRange.Tables(0).Rows.Count >= 6 And s_lclTrendsZoneBRange = "Y") Then

                i_lclZoneBMinusCount = DsZoneForRange.Tables(0).Rows.Count - 6
                i_lclZoneBMinusCount = i_lclZoneBMinusCount + 1
                count = i_lclZoneBMinusCount

                i_lclZoneBPlusCount = DsZoneForRange.Tables(0).Rows.Count - 3
                i_lclZoneAMinusCount = DsZoneForRange.Tables(0).Rows.Count - 4
                i_lclZoneAPlusCount = DsZoneForRange.Tables(0).Rows.Count - 2
            Else
                ' With only the A rule reachable, count is rows minus 3 and the lower-A value
                ' equals it, so lower A runs and upper A (rows minus 2) does not.
                If (DsZoneForRange.Tables(0).Rows.Count >= 4 And s_lclTrendsZoneARange = "Y") Then
                    
                    i_lclZoneAMinusCount = DsZoneForRange.Tables(0).Rows.Count - 4
                    i_lclZoneAMinusCount = i_lclZoneAMinusCount + 1
                    count = i_lclZoneAMinusCount

                    i_lclZoneAPlusCount = DsZoneForRange.Tables(0).Rows.Count - 2
                End If
            End If

        End If
        ' The gates compare fixed numbers and no row index, so each check is either on or off for
        ' the whole pass rather than for a tail of rows.
        For i_lclRow = 0 To DsZoneForRange.Tables(0).Rows.Count - 1
            If (s_lclTrendsZoneCRange = "Y") Then

                ' The boundary is UCLr minus three sixths of the span, which is the centre line;
                ' with UCLr 12 and LCLr 0 it is 6. It goes through DecToString at i_lclPrecision
                ' and back to Double before comparing. A value equal to the centre joins the upper
                ' run when that check is on.
                If ((DsZoneForRange.Tables(0).Rows(i_lclRow).Item("SampleRange") >= CDbl(DecToString(d_lclUCLr - (((d_lclUCLr - d_lclLCLr) * 3) / 6), i_lclPrecision))) And (i_lclZoneCPlusCount <= count)) Then
                    i_lclZoneRangeCPlus = i_lclZoneRangeCPlus + 1
                    i_lclZoneRangeCMinus = 0
                ElseIf ((DsZoneForRange.Tables(0).Rows(i_lclRow).Item("SampleRange") <= CDbl(DecToString(d_lclUCLr - (((d_lclUCLr - d_lclLCLr) * 3) / 6), i_lclPrecision))) And (i_lclZoneCMinusCount <= count)) Then
                    i_lclZoneRangeCMinus = i_lclZoneRangeCMinus + 1
                    i_lclZoneRangeCPlus = 0
                ElseIf (DsZoneForRange.Tables(0).Rows(i_lclRow).Item("SampleRange") > CDbl(DecToString(d_lclUCLr - (((d_lclUCLr - d_lclLCLr) * 3) / 6), i_lclPrecision))) Then
                    ' A range above the centre line while the upper run is not checked still ends
                    ' the lower run.
                    i_lclZoneRangeCMinus = 0
                End If
                'Check for Points greater/lesser than or equal to Zone C 
                If (i_lclZoneRangeCPlus = 7) Then 'Seven consecutive Samples in the zone c
                    ' Seven in a row at or above centre raise trend 20 at level 1. The level goes
                    ' to row 0 and the trend id to row 1 of the next column of
                    ' i_lclarrTrendsIdAndLevels. The run then restarts, so the next alarm needs
                    ' seven fresh samples.
                    i_lclLevels = 1
                    i_lclTrend = 20
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                    i_lclZoneRangeCPlus = 0
                End If
                ' Ten in a row at or below centre raise trend 21 the same way and restart the
                ' lower run.
                If (i_lclZoneRangeCMinus = 10) Then 'ten consecutive Samples in the zone c
                    i_lclLevels = 1
                    i_lclTrend = 21
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                    i_lclZoneRangeCMinus = 0
                End If
            End If
            If (s_lclTrendsZoneBRange = "Y") Then
                'Check for Points greater/lesser than or equal to Zone B 
                If ((DsZoneForRange.Tables(0).Rows(i_lclRow).Item("SampleRange") >= CDbl(DecToString(d_lclUCLr - (((d_lclUCLr - d_lclLCLr) * 2) / 6), i_lclPrecision))) And (i_lclZoneBPlusCount <= count)) Then
                    i_lclZoneRangeBPlus = i_lclZoneRangeBPlus + 1
                    If (i_lclZoneRangeBPlus = 3) Then
                        i_lclLevels = 1
                        i_lclTrend = 22
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneRangeBPlus = 0
                    End If
                Else
                    i_lclZoneRangeBPlus = 0
                End If
                ' The lower B boundary is four sixths below UCLr, 4 in the example; six
                ' consecutive samples at or below it raise trend 23.
                If ((DsZoneForRange.Tables(0).Rows(i_lclRow).Item("SampleRange") <= CDbl(DecToString(d_lclUCLr - (((d_lclUCLr - d_lclLCLr) * 4) / 6), i_lclPrecision))) And (i_lclZoneBMinusCount <= count)) Then
                    i_lclZoneRangeBMinus = i_lclZoneRangeBMinus + 1
                    If (i_lclZoneRangeBMinus = 6) Then
                        i_lclLevels = 1
                        i_lclTrend = 23
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneRangeBMinus = 0
                    End If
                Else
                    i_lclZoneRangeBMinus = 0
                End If
            End If
            If (s_lclTrendsZoneARange = "Y") Then
                'Check for Points greater/lesser than or equal to Zone A 
                If ((DsZoneForRange.Tables(0).Rows(i_lclRow).Item("SampleRange") >= CDbl(DecToString(d_lclUCLr - (((d_lclUCLr - d_lclLCLr) * 1) / 6), i_lclPrecision))) And (i_lclZoneAPlusCount <= count)) Then
                    i_lclZoneRangeAPlus = i_lclZoneRangeAPlus + 1
                    If (i_lclZoneRangeAPlus = 2) Then
                        i_lclLevels = 1
                        i_lclTrend = 24
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneRangeAPlus = 0
                    End If
                Else
                    i_lclZoneRangeAPlus = 0
                End If
                ' The lower A boundary is five sixths below UCLr, 2 in the example, and uses a
                ' strict comparison, so a sample exactly on it does not count. Four consecutive
                ' samples below it raise trend 25.
                If ((DsZoneForRange.Tables(0).Rows(i_lclRow).Item("SampleRange") < CDbl(DecToString(d_lclUCLr - (((d_lclUCLr - d_lclLCLr) * 5) / 6), i_lclPrecision))) And (i_lclZoneAMinusCount <= count)) Then
                    i_lclZoneRangeAMinus = i_lclZoneRangeAMinus + 1
                    If (i_lclZoneRangeAMinus = 4) Then
                        i_lclLevels = 1
                        i_lclTrend = 25
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneRangeAMinus = 0
                    End If
                Else
                    i_lclZoneRangeAMinus = 0
                End If
            End If
        Next i_lclRow
        
        ' Skips the handler on normal completion.
        Exit Sub
L0:
        
        ' Any runtime error, such as a missing SampleRange column, ends the pass here; alarms
        ' already raised stay recorded.
        DisplayError(Err.Number, Err.Description, "ClsTrendAnalysis", "ZoneAnalysisForRange")

    End Sub
    ''' <summary>
    ''' Applies the same zone scheme to the XBar column against d_lclUClx and d_lclLCLx when the
    ''' matching Mean flags are "Y". Both C runs alarm at 8 (trends 14 and 15), the B counts at 4
    ''' (trends 16 and 17) and the A counts at 2 (trends 18 and 19).
    ''' </summary>
    Private Sub ZoneAnalysisForMean()
        '********************************************************************************************
        'Name of Module : TrendAnalysis
        'Purpose        :Zone Analysis For Mean part if the chart is X-Mean R chart 
        '*********************************************************************************************
        Dim s_lclSQLStr As String
        Dim i_lclRow As Integer

        On Error GoTo L0

        ' Window values here are compared with i_lclInitialInd instead of a shared count, and each
        ' rule's single value gates both its upper and lower checks.
        Dim i_lclZoneCPlusCount, i_lclZoneCMinusCount As Short
        Dim i_lclZoneBPlusCount, i_lclZoneBMinusCount As Short
        Dim i_lclZoneAPlusCount, i_lclZoneAMinusCount As Short
        Dim i_lclInitialInd As Integer
        s_lclSQLStr = ""
        i_lclZoneAMinusCount = 0
        i_lclZoneAPlusCount = 0
        i_lclZoneBMinusCount = 0
        i_lclZoneBPlusCount = 0
        i_lclZoneCMinusCount = 0
        i_lclZoneCPlusCount = 0
        i_lclInitialInd = 0

        ' The reset comes before the settings test, so an early exit leaves the mean counters at
        ' zero.
        InitializeZone()

        If (b_lclSettingNotDone) Then Exit Sub
        ' This is the same query as the range pass, so both analyses read identical rows in sample
        ' order.
        s_lclSQLStr = "Select jobsample.xbar,jobsample.SampleRange" & _
                        " from jobsample" & _
                        " where  jobsample.partparacode = '" & Replace(s_lclPartParaCode, "'", "''") & _
                        "' and  jobsample.jobserialno = " & Trim(CStr(l_lclJobSrNo)) & " and jobsample.HomogenizationInd = 'N' order by sampleno"
        DsZoneForMean = DataSetReturn(s_lclSQLStr)

        'CALCULATION OF ZONE FOR C
        If (DsZoneForMean.Tables(0).Rows.Count >= 8 And s_lclTrendsZoneCMean = "Y") Then

            i_lclZoneCMinusCount = DsZoneForMean.Tables(0).Rows.Count - 8
            i_lclInitialInd = i_lclZoneCMinusCount + 1

            i_lclZoneBPlusCount = DsZoneForMean.Tables(0).Rows.Count - 4
            i_lclZoneAPlusCount = DsZoneForMean.Tables(0).Rows.Count - 2
        Else
            ' Reached with the C rule off or fewer than 8 rows. Both i_lclInitialInd and the
            ' upper-B value become rows minus 4, so B is on and A (rows minus 2) is off. The
            ' lower-C value stays 0, which leaves C on as well if its flag is set.
            If (DsZoneForMean.Tables(0).Rows.Count >= 5 And s_lclTrendsZoneBMean = "Y") Then

                i_lclZoneBPlusCount = DsZoneForMean.Tables(0).Rows.Count - 5
                i_lclInitialInd = i_lclZoneBPlusCount + 1

                i_lclZoneBPlusCount = i_lclInitialInd
                i_lclZoneAPlusCount = DsZoneForMean.Tables(0).Rows.Count - 2
            Else
                ' With only A reachable, both values become rows minus 2, so A is on. If no branch
                ' matches, every value is 0 and all flagged checks run.
                If (DsZoneForMean.Tables(0).Rows.Count >= 3 And s_lclTrendsZoneAMean = "Y") Then

                    i_lclZoneAPlusCount = DsZoneForMean.Tables(0).Rows.Count - 3
                    i_lclInitialInd = i_lclZoneAPlusCount + 1

                    i_lclZoneAPlusCount = i_lclInitialInd
                End If
            End If

        End If
        ' The gates use no row index, so each rule is on or off for the whole pass.
        For i_lclRow = 0 To DsZoneForMean.Tables(0).Rows.Count - 1
            If (s_lclTrendsZoneCMean = "Y" And i_lclZoneCMinusCount <= i_lclInitialInd) Then

                ' This is the centre line of the X-bar chart, UClx minus half the span; with UClx
                ' 20 and LCLx 8 it is 14.
                If ((DsZoneForMean.Tables(0).Rows(i_lclRow).Item("XBar") >= CDbl(DecToString(d_lclUClx - (((d_lclUClx - d_lclLCLx) * 3) / 6), i_lclPrecision)))) Then
                    i_lclZoneCPlus = i_lclZoneCPlus + 1
                    i_lclZoneCMinus = 0
                End If

                ' These two tests are separate. A sample exactly on the centre first joins the
                ' upper run and then resets it, ending with the lower run counted and the upper
                ' run at 0.
                If ((DsZoneForMean.Tables(0).Rows(i_lclRow).Item("XBar") <= CDbl(DecToString(d_lclUClx - (((d_lclUClx - d_lclLCLx) * 3) / 6), i_lclPrecision)))) Then
                    i_lclZoneCMinus = i_lclZoneCMinus + 1
                    i_lclZoneCPlus = 0
                End If
                'Check for Points greater/lesser than or equal to Zone C 
                If (i_lclZoneCPlus = 8) Then 'eight consecutive Samples in the zone c
                    ' Eight in a row at or above centre raise trend 14, recorded in the array like
                    ' the range alarms, and the upper run restarts.
                    i_lclLevels = 1
                    i_lclTrend = 14
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                    i_lclZoneCPlus = 0
                End If
                If (i_lclZoneCMinus = 8) Then 'eight consecutive Samples in the zone c
                    ' Eight in a row at or below centre raise trend 15 and restart the lower run.
                    i_lclLevels = 1
                    i_lclTrend = 15
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                    i_lclZoneCMinus = 0
                End If
            End If
            If (s_lclTrendsZoneBMean = "Y" And i_lclZoneBPlusCount <= i_lclInitialInd) Then

                'Check for Points greater/lesser than or equal to Zone B 
                If ((DsZoneForMean.Tables(0).Rows(i_lclRow).Item("XBar") >= CDbl(DecToString(d_lclUClx - (((d_lclUClx - d_lclLCLx) * 2) / 6), i_lclPrecision)))) Then
                    i_lclZoneBPlus = i_lclZoneBPlus + 1
                    ' The count rises by one per sample and is cleared at 4, so trend 16 is raised
                    ' each time four samples reach the boundary.
                    If (i_lclZoneBPlus = 5) Then
                        i_lclLevels = 1
                        i_lclTrend = 16
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneBPlus = 0
                    End If
                    If (i_lclZoneBPlus = 4) Then
                        i_lclLevels = 1
                        i_lclTrend = 16
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneBPlus = 0
                    End If
                Else
                    ' A sample below the boundary does not clear the count, so the four samples
                    ' need not be consecutive within the pass.
                    If (i_lclZoneBPlus = 4) Then
                        i_lclLevels = 1
                        i_lclTrend = 16
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneBPlus = 0
                    End If
                End If
                ' The lower B boundary is four sixths below UClx, 12 in the example. This mirrors
                ' the upper B handling with trend 17, and samples above the boundary likewise
                ' leave its count as it is.
                If ((DsZoneForMean.Tables(0).Rows(i_lclRow).Item("XBar") <= CDbl(DecToString(d_lclUClx - (((d_lclUClx - d_lclLCLx) * 4) / 6), i_lclPrecision)))) Then

                    i_lclZoneBMinus = i_lclZoneBMinus + 1
                    If (i_lclZoneBMinus = 5) Then
                        i_lclLevels = 1
                        i_lclTrend = 17
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneBMinus = 0
                    End If
                    If (i_lclZoneBMinus = 4) Then
                        i_lclLevels = 1
                        i_lclTrend = 17
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneBMinus = 0
                    End If
                Else
                    If (i_lclZoneBMinus = 4) Then
                        i_lclLevels = 1
                        i_lclTrend = 17
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneBMinus = 0
                    End If
                End If
            End If

            If (s_lclTrendsZoneAMean = "Y" And i_lclZoneAPlusCount <= i_lclInitialInd) Then

                'Check for Points greater/lesser than or equal to Zone A 
                If ((DsZoneForMean.Tables(0).Rows(i_lclRow).Item("XBar") >= CDbl(DecToString(d_lclUClx - (((d_lclUClx - d_lclLCLx) * 1) / 6), i_lclPrecision)))) Then
                    i_lclZoneAPlus = i_lclZoneAPlus + 1
                    If (i_lclZoneAPlus = 3) Then
                        i_lclLevels = 1
                        i_lclTrend = 18
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneAPlus = 0
                    End If
                    If (i_lclZoneAPlus = 2) Then
                        i_lclLevels = 1
                        i_lclTrend = 18
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneAPlus = 0
                    End If
                Else
                    If (i_lclZoneAPlus = 2) Then
                        i_lclLevels = 1
                        i_lclTrend = 18
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneAPlus = 0
                    End If
                End If
                ' The lower A boundary is five sixths below UClx, 10 in the example, and is
                ' compared inclusively, unlike the range pass. The count clears at 2 and raises
                ' trend 19.
                If ((DsZoneForMean.Tables(0).Rows(i_lclRow).Item("XBar") <= CDbl(DecToString(d_lclUClx - (((d_lclUClx - d_lclLCLx) * 5) / 6), i_lclPrecision)))) Then
                    i_lclZoneAMinus = i_lclZoneAMinus + 1
                    If (i_lclZoneAMinus = 3) Then
                        i_lclLevels = 1
                        i_lclTrend = 19
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneAMinus = 0
                    End If

                    If (i_lclZoneAMinus = 2) Then
                        i_lclLevels = 1
                        i_lclTrend = 19
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneAMinus = 0
                    End If
                Else
                    If (i_lclZoneAMinus = 2) Then
                        i_lclLevels = 1
                        i_lclTrend = 19
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneAMinus = 0
                    End If
                End If
            End If
        Next i_lclRow
        
        Exit Sub
L0:
        ' Errors end the pass; alarms raised before the error stay in the array and i_lclInd keeps
        ' its advanced value.
        DisplayError(Err.Number, Err.Description, "ClsTrendAnalysis", "ZoneAnalysisForMean")

    End Sub

    ''' <summary>
    ''' Frees the ten datasets held by the class. On Error Resume Next lets each call run even when
    ''' an earlier one fails, for example on a dataset that was never filled and is still Nothing.
    ''' </summary>
    Public Sub Dispose()
        On Error Resume Next
        DsXBarSetting.Dispose()
        DsJobSample.Dispose()
        DsUpMeanRuns.Dispose()
        DsSamplesFormLoad.Dispose()
        DsUpRangeRuns.Dispose()
        DsGreaterLessThan.Dispose()
        DsGreaterLessThanRange.Dispose()
        DsZoneForMean.Dispose()
        DsZoneForRange.Dispose()
        DsMiddleThird.Dispose()
    End Sub
End Class
