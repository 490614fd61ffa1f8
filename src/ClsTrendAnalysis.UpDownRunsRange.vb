' Counts consecutive rises and falls of d_lclRange against d_lclPrevRange across repeated calls,
' keeping the run lengths in class-level counters that persist between calls. When a run reaches
' the configured length for level 1 or level 2, it raises trend 6 (upside range) or 7 (downside
' range). Each raised trend is passed to InsertIntoCorrectiveAction and its level and trend id are
' appended to i_lclarrTrendsIdAndLevels at i_lclInd. Each call ends by calling
' TrendUpDownRangeRuns while any enabled run is still short of its length.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class ClsTrendAnalysis




    'To raise the Trends in upside and downside with run of 'x' points 
    'or even if both of the Runs are 'Y' raise the correct one, with min runs.
    Private Sub RaisingOfTrendsUpDownRunsRange()
        ' Any runtime error from here on, for example i_lclInd going past the array bound, jumps
        ' to ErrHandl.
        Err.Clear()
        On Error GoTo ErrHandl

        If i_lclTrendsRunsRange = 0 Then
            i_lclTrendsRunsRange = 1
        End If

        If i_lclTrendsDownRange = 0 Then
            i_lclTrendsDownRange = 1
        End If

        'To set the time of raising trends of set of Runs.
        If (s_lclTrendsUpRange = "Y" Or s_lclTrendsDownRange = "Y") Then
            ' Level 1 takes priority when both levels have a direction enabled.
            i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel1
            i_lclLevels = 1       'to check which level 
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgLevel1 = 1
                i_lclCurrentRdChgLevel2 = 0
            End If
        ElseIf (s_lclTrendsUpRangeLevel2 = "Y" Or s_lclTrendsDownRangeLevel2 = "Y") Then
            i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel2
            i_lclLevels = 2       'to check which level 
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgRangeLevel1 = 0
                i_lclCurrentRdChgRangeLevel2 = 2
            End If
        End If

        If (s_lclTrendsUpRange = "Y" Or s_lclTrendsDownRange = "Y" Or _
            s_lclTrendsUpRangeLevel2 = "Y" Or s_lclTrendsDownRangeLevel2 = "Y") Then
            ' In VB, And binds tighter than Or. This escalates to level 2 when a run has already
            ' reached the current threshold and that direction is enabled at level 2. Example:
            ' level 1 is 3, level 2 is 5, up count is 3, so the threshold becomes 5.
            If i_lclUpDownRunsTrendsRange <= i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y" Or _
                i_lclUpDownRunsTrendsRange <= i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y" Then
                i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel2
                i_lclLevels = 2       'to check which level 
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgRangeLevel1 = 0
                    i_lclCurrentRdChgRangeLevel2 = 2
                End If
            ElseIf s_lclTrendsUpRange = "Y" Or s_lclTrendsDownRange = "Y" Then
                i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel1
                i_lclLevels = 1       'to check which level 
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgRangeLevel1 = 1
                    i_lclCurrentRdChgRangeLevel2 = 0
                End If
            End If
            ' A rise extends the up run and clears the down run. The one-level branches need the
            ' other level's flag to be exactly "N".
            If (d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "Y") Or (d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "Y") Then
                If d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "Y" And d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "Y" Then
                    i_lclTrendsRunsRange = i_lclTrendsRunsRange + 1
                    i_lclTrendsDownRange = 0
                ElseIf d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "Y" And s_lclTrendsUpRangeLevel2 = "N" Then
                    If Not i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange Then
                        i_lclTrendsRunsRange = i_lclTrendsRunsRange + 1
                        i_lclTrendsDownRange = 0
                    End If
                ElseIf d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "Y" And s_lclTrendsUpRange = "N" Then
                    i_lclTrendsRunsRange = i_lclTrendsRunsRange + 1
                    i_lclTrendsDownRange = 0
                End If
            ElseIf (d_lclRange < d_lclPrevRange And s_lclTrendsDownRange = "Y") Or (d_lclRange < d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "Y") Then
                If d_lclRange < d_lclPrevRange And s_lclTrendsDownRange = "Y" And d_lclRange < d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "Y" Then
                    i_lclTrendsDownRange = i_lclTrendsDownRange + 1
                    i_lclTrendsRunsRange = 0
                ElseIf d_lclRange < d_lclPrevRange And s_lclTrendsDownRange = "Y" And s_lclTrendsDownRangeLevel2 = "N" Then
                    If Not i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange Then
                        i_lclTrendsDownRange = i_lclTrendsDownRange + 1
                        i_lclTrendsRunsRange = 0
                    End If
                ElseIf d_lclRange < d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "Y" And s_lclTrendsDownRange = "N" Then
                    i_lclTrendsDownRange = i_lclTrendsDownRange + 1
                    i_lclTrendsRunsRange = 0
                End If
            ElseIf (d_lclRange <= d_lclPrevRange And s_lclTrendsDownRange = "N") Or (d_lclRange <= d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "N") Then
                i_lclTrendsRunsRange = 0
            End If
            ' A rise with an up flag of "N" ends the down run, even though it was not counted
            ' above.
            If (d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "N") Or (d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "N") Then
                i_lclTrendsDownRange = 0
            End If
            'To raise trends once the run reaches the set count
            If (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRange = "Y") Or (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y") Then
                If i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRange = "Y" And i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y" Then
                    ' The count restarts only when the level-2 range branch was chosen with an
                    ' active form. Otherwise it stays at the threshold.
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then i_lclTrendsRunsRange = 0
                    i_lclTrend = 6 '"Trend in Upside range"
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    ' Row 0 holds the level and row 1 the trend id. Each raised trend takes the
                    ' next column.
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1

                ElseIf i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRange = "Y" And s_lclTrendsUpRangeLevel2 = "N" Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then i_lclTrendsRunsRange = 0
                    i_lclTrend = 6 '"Trend in Upside range"
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1

                ElseIf i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y" And s_lclTrendsUpRange = "N" Then
                    ' A level-2-only up run raises the trend only while level 2 is selected. The
                    ' empty Then branch raises nothing.
                    If Not i_lclLevels = 2 Then
                    Else
                        If i_lclCurrentRdChgRangeLevel2 = 2 Then i_lclTrendsRunsRange = 0
                        i_lclTrend = 6 '"Trend in Upside range"
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                    End If
                End If

            ElseIf (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRange = "Y") Or (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y") Then
                If i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRange = "Y" And i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y" Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then i_lclTrendsDownRange = 0
                    i_lclTrend = 7 '"Trend in Downside range"
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1

                ElseIf i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRange = "Y" And s_lclTrendsDownRangeLevel2 = "N" Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then i_lclTrendsDownRange = 0
                    i_lclTrend = 7 '"Trend in Downside range"
                    InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1

                ElseIf i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y" And s_lclTrendsDownRange = "N" Then
                    If Not i_lclLevels = 2 Then
                    Else
                        If i_lclCurrentRdChgRangeLevel2 = 2 Then i_lclTrendsDownRange = 0
                        i_lclTrend = 7 '"Trend in Downside range"
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                    End If
                End If
            End If
        End If
        If i_lclTrendsRunsRange = 1 Then i_lclTrendsRunsRange = 0
        If i_lclTrendsDownRange = 1 Then i_lclTrendsDownRange = 0
        ' Runs while any enabled direction, at either level, is still below the threshold.
        If (i_lclTrendsRunsRange < i_lclUpDownRunsTrendsRange And s_lclTrendsUpRange = "Y") Or (i_lclTrendsDownRange < i_lclUpDownRunsTrendsRange And s_lclTrendsDownRange = "Y") Or (i_lclTrendsRunsRange < i_lclUpDownRunsTrendsRange And s_lclTrendsUpRangeLevel2 = "Y") Or (i_lclTrendsDownRange < i_lclUpDownRunsTrendsRange And s_lclTrendsDownRangeLevel2 = "Y") Then
            TrendUpDownRangeRuns()
        End If
        ' Exit here so the handler does not run on success.
        Exit Sub
ErrHandl:
        ' The error number and description are shown, and the routine ends without raising a
        ' trend.
        DisplayError(VB.Err.Number, VB.Err.Description, "", "")
    End Sub
End Class
