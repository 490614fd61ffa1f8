Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Friend Class ClsTrendAnalysis

    Public Function RaisingOfTrendsUpDownRunsMean() As Object

        ' Clearing first means the handler reports only an error raised in this call.
        Err.Clear()
        On Error GoTo RaisingOfTrendsUpDownRunsMean_Error

        'Initializing the trend runs variables.
        If i_lclTrendsRuns = 0 Then i_lclTrendsRuns = 1
        If i_lclTrendsRunsDown = 0 Then i_lclTrendsRunsDown = 1

        ' Level 1 wins when flags for both levels are set. Level 2 is chosen here only when no
        ' level-1 flag is on.
        If s_lclTrendsUpMean = "Y" Or s_lclTrendsDownMean = "Y" Then
            i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel1
            i_lclLevels = 1
            ' With no active form, the current-level markers keep their values from the previous
            ' call.
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgLevel1 = 1
                i_lclCurrentRdChgLevel2 = 0
            End If
        Else
            If s_lclTrendsUpMeanLevel2 = "Y" Or s_lclTrendsDownMeanLevel2 = "Y" Then
                i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel2
                i_lclLevels = 2
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgLevel2 = 2
                    i_lclCurrentRdChgLevel1 = 0
                End If
            End If
        End If

        If s_lclTrendsUpMean = "Y" Or s_lclTrendsDownMean = "Y" Or s_lclTrendsUpMeanLevel2 = "Y" Or s_lclTrendsDownMeanLevel2 = "Y" Then

            ' VB And binds tighter than Or, so this reads (threshold <= up run And up level 2 on)
            ' Or (threshold <= down run And down level 2 on). Once a run has already reached the
            ' level-1 length, the level-2 length takes over. Neither operator short-circuits.
            If i_lclUpDownRunsTrendsMean <= i_lclTrendsRuns And s_lclTrendsUpMeanLevel2 = "Y" Or i_lclUpDownRunsTrendsMean <= i_lclTrendsRunsDown And s_lclTrendsDownMeanLevel2 = "Y" Then
                i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel2
                i_lclLevels = 2
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgLevel2 = 2
                    i_lclCurrentRdChgLevel1 = 0
                End If
            Else
                If s_lclTrendsUpMean = "Y" Or s_lclTrendsDownMean = "Y" Then
                    'Resetting the Trendruns settings.
                    i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel1
                    i_lclLevels = 1
                    If s_lclActiveForm <> "" Then
                        i_lclCurrentRdChgLevel1 = 1
                        i_lclCurrentRdChgLevel2 = 0
                    End If
                End If
            End If

            If d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "Y" Or d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "Y" Then
                'Checking for uptrend mean runs
                If d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "Y" And d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "Y" Then
                    i_lclTrendsRuns = i_lclTrendsRuns + 1
                    i_lclTrendsRunsDown = 0
                ElseIf d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "Y" And s_lclTrendsUpMeanLevel2 = "N" And Not i_lclUpDownRunsTrendsMean = i_lclTrendsRuns Then
                    i_lclTrendsRuns = i_lclTrendsRuns + 1
                    i_lclTrendsRunsDown = 0
                ElseIf d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "Y" And s_lclTrendsUpMean = "N" Then
                    i_lclTrendsRuns = i_lclTrendsRuns + 1
                    i_lclTrendsRunsDown = 0
                End If
            Else 'Checking for downtrend mean runs
                If d_lclXMean < d_lclPrevMean And s_lclTrendsDownMean = "Y" Or d_lclXMean < d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "Y" Then
                    If d_lclXMean < d_lclPrevMean And s_lclTrendsDownMean = "Y" And d_lclXMean < d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "Y" Then
                        'Incrementing the trendsdownmean runs and making trendsRuns to "0"
                        i_lclTrendsRunsDown = i_lclTrendsRunsDown + 1
                        i_lclTrendsRuns = 0
                    ElseIf d_lclXMean < d_lclPrevMean And s_lclTrendsDownMean = "Y" And s_lclTrendsDownMeanLevel2 = "N" And Not i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown Then
                        i_lclTrendsRunsDown = i_lclTrendsRunsDown + 1
                        i_lclTrendsRuns = 0
                    ElseIf d_lclXMean < d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "Y" And s_lclTrendsDownMean = "N" Then
                        'Incrementing the trendsdownmean runs and making trendsRuns to "0"
                        i_lclTrendsRunsDown = i_lclTrendsRunsDown + 1
                        i_lclTrendsRuns = 0
                    End If
                Else
                    ' A flat or falling reading breaks the up run when down tracking is off for
                    ' that level.
                    If d_lclXMean <= d_lclPrevMean And s_lclTrendsDownMean = "N" Or d_lclXMean <= d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "N" Then
                        i_lclTrendsRuns = 0
                    End If
                End If
            End If
            ' A rising reading clears the down run when up tracking is off for that level.
            If d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "N" Or d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "N" Then
                i_lclTrendsRunsDown = 0
            End If
            ' The run length counts the first point. With a threshold of 3, the counter goes 1, 2
            ' on the first rise and 3 on the second, so an action is recorded after two rises.
            If (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMean = "Y") Or (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMeanLevel2 = "Y") Then
                'Checking the condition if up trends mean runs equal the uptrendsmeanrun settings and if Trendmean of levelone is true and of Level2 is also true then taking corrective action.
                If (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMean = "Y" And i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMeanLevel2 = "Y") Then
                    If (i_lclCurrentRdChgLevel2 = 2) Then
                        i_lclTrendsRuns = 0
                    End If
                    ' Rising runs are recorded as trend 4 and falling runs as trend 5, together
                    ' with the current level.
                    i_lclTrend = 4
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    ' Each action adds a (level, trend) pair at column i_lclInd, so the array must
                    ' already be sized past that index. An index out of range is reported through
                    ' the error handler.
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                    'Checking the condition if up trends mean runs equal the uptrendsmeanrun settings and if Trendmean of levelone is true and of Level2 is false then taking corrective action.
                ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMean = "Y" And s_lclTrendsUpMeanLevel2 = "N") Then
                    If (i_lclCurrentRdChgLevel2 = 2) Then
                        i_lclTrendsRuns = 0
                    End If
                    i_lclTrend = 4
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                    'Checking the condition if up trends mean runs equal the uptrendsmeanrun settings and if Trendmean of levelone is false and of Level2 is true then taking corrective action.
                ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMeanLevel2 = "Y" And s_lclTrendsUpMean = "N" And i_lclLevels = 2) Then
                    If (i_lclCurrentRdChgLevel2 = 2) Then
                        i_lclTrendsRuns = 0
                    End If
                    i_lclTrend = 4
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                End If
            Else
                ' Down runs are checked only when no up action fired, so at most one action is
                ' recorded per call.
                If (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMean = "Y") Or (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMeanLevel2 = "Y") Then
                    'Checking the condition if down trends mean runs equal the downtrendsmeanrun settings and if Trendmean of levelone is true and of Level2 is also true then taking corrective action.
                    If (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMean = "Y" And i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMeanLevel2 = "Y") Then
                        ' As with rising runs, the down counter is cleared only at level 2.
                        If (i_lclCurrentRdChgLevel2 = 2) Then
                            i_lclTrendsRunsDown = 0
                        End If
                        i_lclTrend = 5
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        'Checking the condition if down trends mean runs equal the downtrendsmeanrun settings and if Trendmean of levelone is true and of Level2 is false then taking corrective action.
                    ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMean = "Y" And s_lclTrendsDownMeanLevel2 = "N") Then
                        If (i_lclCurrentRdChgLevel2 = 2) Then
                            i_lclTrendsRunsDown = 0
                        End If
                        i_lclTrend = 5
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        'Checking the condition if down trends mean runs equal the downtrendsmeanrun settings and if Trendmean of levelone is false and of Level2 is true then taking corrective action.
                    ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMeanLevel2 = "Y" And s_lclTrendsDownMean = "N" And i_lclLevels = 2) Then
                        If (i_lclCurrentRdChgLevel2 = 2) Then
                            i_lclTrendsRunsDown = 0
                        End If
                        i_lclTrend = 5
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                    End If
                End If
            End If
        End If
        'Code check for Runs setting 1
        If i_lclTrendsRuns = 1 Then i_lclTrendsRuns = 0
        ' A counter still at 1 means no rise or fall followed its start. Resetting it to 0 makes
        ' the next call start it again at 1.
        If i_lclTrendsRunsDown = 1 Then i_lclTrendsRunsDown = 0
        ' TrendUpDownMeanRuns is called while any enabled run is still short of the current
        ' threshold.
        If (i_lclTrendsRuns < i_lclUpDownRunsTrendsMean And s_lclTrendsUpMean = "Y") Or (i_lclTrendsRunsDown < i_lclUpDownRunsTrendsMean And s_lclTrendsDownMean = "Y") Or (i_lclTrendsRuns < i_lclUpDownRunsTrendsMean And s_lclTrendsUpMeanLevel2 = "Y") Or (i_lclTrendsRunsDown < i_lclUpDownRunsTrendsMean And s_lclTrendsDownMeanLevel2 = "Y") Then
            TrendUpDownMeanRuns()
        End If

        Exit Function
RaisingOfTrendsUpDownRunsMean_Error:
        DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function

End Class
