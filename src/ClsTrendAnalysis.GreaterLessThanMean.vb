' Counts consecutive samples whose current and previous means both lie above, or both lie below,
' the center mean, using two configurable threshold levels. A run is counted against the level-1
' threshold and switches to the level-2 threshold once its count reaches the current threshold.
' When a count meets its threshold, the code records trend 8 (above) or 9 (below) through
' InsertIntoCorrectiveAction and appends the level and trend id to i_lclarrTrendsIdAndLevels. All
' state lives in class fields that persist between calls, so each call advances the running counts
' by one sample.
Option Strict Off
Option Explicit On
Partial Friend Class ClsTrendAnalysis
	
	
    Private Sub RaisingOfTrendsGreaterLessThanMean()
        ' Clears any earlier error so the handler only reports failures raised inside this
        ' routine.
        Err.Clear()
        On Error GoTo RaisingOfTrendsGreaterLessThanMean_Error

        ' With no limit recalculation, zero counts are raised to 1 before counting; the block
        ' after the trend checks turns any count still at 1 back into 0.
        If i_lclReCalcLimitAfterSamples = 0 Then
            If i_lclGreaterThanMean = 0 Then
                i_lclGreaterThanMean = 1
            End If
            If i_lclLessThanMean = 0 Then
                i_lclLessThanMean = 1
            End If
        Else
            If i_lclGreaterThanMean = 0 Then
                i_lclGreaterThanMean = 0
            End If
            If i_lclLessThanMean = 0 Then
                i_lclLessThanMean = 0
            End If
        End If


        'taking the user selected value for catching the trend(in first setting)
        If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" Then
            i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel1
            i_lclLevels = 1

            ' With an active form, one of two markers is set: level 1 becomes 1/0 and level 2
            ' becomes 0/2. The raise branches test the level-2 marker (value 2) to decide whether
            ' a count restarts after it is raised.
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgGLMeanLevel1 = 1
                i_lclCurrentRdChgGLMeanLevel2 = 0
            End If

        
            'take the user selected value for catching the trend(in second setting)
        Else
            If s_lclTrendsGreaterThanMeanLevel2 = "Y" Or s_lclTrendsLessThanMeanLevel2 = "Y" Then
                i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel2
                i_lclLevels = 2

                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgGLMeanLevel1 = 0
                    i_lclCurrentRdChgGLMeanLevel2 = 2
                End If
            
            End If
        End If

        If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" Or s_lclTrendsGreaterThanMeanLevel2 = "Y" Or s_lclTrendsLessThanMeanLevel2 = "Y" Then

            '************       First Setting      ************
            If i_lclGreaterLessTrendsMean <= i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Or i_lclGreaterLessTrendsMean <= i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then
                i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel2
                i_lclLevels = 2

                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgGLMeanLevel1 = 0
                    i_lclCurrentRdChgGLMeanLevel2 = 2
                End If

            Else
                ' When no escalation applies, the threshold falls back to level 1, provided a
                ' level-1 flag is on.
                If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" Then
                    i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel1
                    i_lclLevels = 1

                    If s_lclActiveForm <> "" Then
                        i_lclCurrentRdChgGLMeanLevel1 = 1
                        i_lclCurrentRdChgGLMeanLevel2 = 0
                    End If
                End If
            End If

            ' A sample continues an above-center run only when both the current and the previous
            ' mean exceed the center.
            If d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "Y" Or d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Then
                ' When both levels watch the above direction, the count grows without a cap and
                ' any below-center run is cleared.
                If d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "Y" And d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Then
                    i_lclGreaterThanMean = i_lclGreaterThanMean + 1
                    i_lclLessThanMean = 0
                    
                Else
                    ' When only level 1 watches the above direction, the count stops growing once
                    ' it equals the threshold. This holds it at the trigger value rather than
                    ' letting it pass it.
                    If d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "Y" And s_lclTrendsGreaterThanMeanLevel2 = "N" And i_lclGreaterLessTrendsMean <> i_lclGreaterThanMean Then
                        i_lclGreaterThanMean = i_lclGreaterThanMean + 1
                        i_lclLessThanMean = 0

                    Else
                        ' Flags are compared with "Y" and "N" literally, so a value other than
                        ' these matches none of the three increment branches.
                        If d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" And s_lclTrendsGreaterThanMean = "N" Then
                            i_lclGreaterThanMean = i_lclGreaterThanMean + 1
                            i_lclLessThanMean = 0
                        End If
                    End If
                End If

            Else
                ' The below-center counting mirrors the above-center branches, with the greater
                ' count reset in place of the less count.
                If d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "Y" Or d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then
                    If d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "Y" And d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then
                        i_lclLessThanMean = i_lclLessThanMean + 1
                        i_lclGreaterThanMean = 0

                        
                    Else

                        If d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "Y" And s_lclTrendsLessThanMeanLevel2 = "N" And i_lclGreaterLessTrendsMean <> i_lclLessThanMean Then
                            i_lclLessThanMean = i_lclLessThanMean + 1
                            i_lclGreaterThanMean = 0
                        
                        Else
                            If d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "Y" And s_lclTrendsLessThanMean = "N" Then
                                i_lclLessThanMean = i_lclLessThanMean + 1
                                i_lclGreaterThanMean = 0
                        
                            End If
                        End If
                    
                    End If
                                                    
                    
                Else
                    ' Because And binds tighter than Or, the greater count is reset whenever the
                    ' current mean is below the center. It is also reset when the previous mean is
                    ' below the center and a below-direction flag is "N".
                    If d_lclCenterMean > d_lclXMean Or d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "N" Or d_lclCenterMean > d_lclXMean Or d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "N" Then
                        i_lclGreaterThanMean = 0

                    End If
                End If

            End If

            ' This reset of the less count is the same precedence-driven test in the opposite
            ' direction.
            If d_lclXMean > d_lclCenterMean Or d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "N" Or d_lclXMean > d_lclCenterMean Or d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "N" Then
                i_lclLessThanMean = 0

            End If
            ' Comparison operators evaluate left to right, so this reads as "threshold <= count".
            ' Once reached, the count is replaced by the value MeanGreaterLessXBar returns for
            ' this sample number and threshold.
            If i_lclGreaterLessTrendsMean > i_lclGreaterThanMean = False Then
                i_lclGreaterThanMean = MeanGreaterLessXBar(l_lclSampleNo, i_lclGreaterLessTrendsMean, "G")

            End If
            If i_lclGreaterLessTrendsMean > i_lclLessThanMean = False Then
                i_lclLessThanMean = MeanGreaterLessXBar(l_lclSampleNo, i_lclGreaterLessTrendsMean, "L")
            End If
			
            ' The above-center trend is raised only on an exact match between the count and the
            ' threshold, not on every sample past it.
            If i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMean = "Y" Or i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Then
                If i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMean = "Y" And i_lclGreaterLessTrendsMean <= i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Then
                    ' When the level-2 marker is active, the count restarts at zero after raising.
                    ' With level 1 active the count is kept, which lets the escalation step move
                    ' it to level 2.
                    If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                        i_lclGreaterThanMean = 0
                    
                    End If
                    ' Trend id 8 marks a run above the center mean.
                    i_lclTrend = 8
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    ' Row 0 of the column at i_lclInd holds the level and row 1 holds the trend
                    ' id. Advancing the index keeps later raises from overwriting this entry.
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
			        
                Else
                    If i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMean = "Y" And s_lclTrendsGreaterThanMeanLevel2 = "N" Then
                        If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                            i_lclGreaterThanMean = 0
                        End If
                        i_lclTrend = 8
                        Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                                
                    Else
                        ' The level-2-only raise also requires i_lclLevels to be 2, so it fires
                        ' only after the threshold has been set from the level-2 setting.
                        If i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" And s_lclTrendsGreaterThanMean = "N" And i_lclLevels = 2 Then
                            If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                                i_lclGreaterThanMean = 0
                            End If
                            i_lclTrend = 8
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
				        
			            
                        End If
                    End If
                End If
		        
            Else
                ' Because the above-center test is the If of this chain, the below-center trend is
                ' checked only when no above-center match occurred on this sample.
                If i_lclGreaterLessTrendsMean <= i_lclLessThanMean And s_lclTrendsLessThanMean = "Y" Or i_lclGreaterLessTrendsMean <= i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then
                    If i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMean = "Y" And i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then
                        If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                            i_lclLessThanMean = 0
			            
                        End If
                        ' Trend id 9 marks a run below the center mean.
                        i_lclTrend = 9
                        Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
			        
                    Else
                        If i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMean = "Y" And s_lclTrendsLessThanMeanLevel2 = "N" Then
				        
                            If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                                i_lclLessThanMean = 0
                            End If
                            i_lclTrend = 9
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
				        
                        Else
                            ' As on the above side, this level-2-only raise needs i_lclLevels = 2.
                            If i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y" And s_lclTrendsLessThanMean = "N" And i_lclLevels = 2 Then
							
                                If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                                    i_lclLessThanMean = 0
                                End If
                                i_lclTrend = 9
                                Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                                i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                                i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                                i_lclInd = i_lclInd + 1
			           
                            End If
                   
                        End If
					
                    End If
			        
                End If
		    
            End If
        End If

        ' This undoes the seeding at the start: a count left at 1 becomes 0, so a count that was
        ' only seeded is not carried into the next call.
        If i_lclReCalcLimitAfterSamples = 0 Then
            If i_lclGreaterThanMean = 1 Then
                i_lclGreaterThanMean = 0
            End If
            If i_lclLessThanMean = 1 Then
                i_lclLessThanMean = 0
            End If
        End If
		
		
        ' Whenever any enabled direction's count is still below the current threshold,
        ' GreaterLessthanMean is called.
        If i_lclGreaterThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsGreaterThanMean = "Y" Or i_lclLessThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsLessThanMean = "Y" Or i_lclGreaterThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Or i_lclLessThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then
            Call GreaterLessthanMean()
        End If

        Exit Sub

RaisingOfTrendsGreaterLessThanMean_Error:
        ' The handler captures the error number and description before calling DisplayError.
        Dim lclErrorNo As Integer, lclErrorDesc As String
        With Err
            lclErrorNo = .Number
            lclErrorDesc = .Description
        End With
        DisplayError(lclErrorNo, lclErrorDesc, "", "")
        
        ' Writing the captured values back leaves Err holding this error's number and description
        ' after DisplayError has run.
        With Err
            .Description = lclErrorDesc
            .Number = lclErrorNo
        End With
    End Sub

End Class
