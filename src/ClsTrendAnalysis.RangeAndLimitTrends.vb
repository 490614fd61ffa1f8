' Detects control-chart trends for the current sample's mean and range and raises each one as a
' numbered trend at level 1 or 2 through InsertIntoCorrectiveAction. Each raised pair of level and
' trend id is written into the next column of i_lclarrTrendsIdAndLevels, at index i_lclInd, which
' then advances. The routines share class fields: the sample's mean and range, the control and
' specification limits, "Y"/"N" trend settings, and run counters that carry over from one call to
' the next. Every routine traps runtime errors with On Error and reports them through
' DisplayError.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class ClsTrendAnalysis
	
	
	
	''' <summary>
	''' Keeps two run counters, i_lclGreaterThanRange and i_lclLessThanRange. They count samples
	''' whose current and previous range are both above, or both below, d_lclCenterRange. When an
	''' enabled counter equals the run length for the active level, trend 10 (above) or trend 11
	''' (below) is raised. Because the counters are class fields, each call extends the run left by
	''' the previous sample.
	''' </summary>
	Private Sub RaisingOfTrendsGreaterLessThanRange()
		'--------------------------------------------------------------------------------
		' WARNING! DO NOT MODIFY ANYTHING IN THIS SUB UNLESS YOU REALLY MEAN IT!!!!!
		'--------------------------------------------------------------------------------
		
		'Raising Of Trends-Greater than Mean and Less than mean Range
		'Call the function to adjust the trend when it needed to reachout that in case ther  will not be runs for more than one level.
		
		Err.Clear()
		On Error GoTo ErrHandler
		' When i_lclReCalcLimitAfterSamples is 0, zero counters are seeded to 1 here. Any counter
		' still at 1 is cleared again near the end of the sub, so a seeded value never survives
		' into the next call.
		If i_lclReCalcLimitAfterSamples = 0 Then
			If i_lclGreaterThanRange = 0 Then
				i_lclGreaterThanRange = 1
			End If
			If i_lclLessThanRange = 0 Then
				i_lclLessThanRange = 1
			End If
		Else
			If i_lclGreaterThanRange = 0 Then
				i_lclGreaterThanRange = 0
			End If
			If i_lclLessThanRange = 0 Then
				i_lclLessThanRange = 0
			End If
		End If
		
		' Picks the run length, with the level 1 settings winning when both levels are on. The
		' RdChg markers change only when s_lclActiveForm is non-empty. A value of 2 in the level-2
		' marker later makes a raised run restart from zero.
		If s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Then
			i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel1
			i_lclLevels = 1
			If s_lclActiveForm <> "" Then
				i_lclCurrentRdChgGLRangeLevel1 = 1
				i_lclCurrentRdChgGLRangeLevel2 = 0
			End If
		ElseIf s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then 
			i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel2
			i_lclLevels = 2
			If s_lclActiveForm <> "" Then
				i_lclCurrentRdChgGLRangeLevel1 = 0
				i_lclCurrentRdChgGLRangeLevel2 = 2
			End If
		End If
		
		If s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Or s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
			' And binds tighter than Or, so this reads (length <= above-counter And level-2 above
			' on) Or (length <= below-counter And level-2 below on). Once a run has reached the
			' current length and level 2 is on for that side, the level-2 run length replaces the
			' level-1 one.
			If i_lclGreaterLessTrendsRange <= i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or i_lclGreaterLessTrendsRange <= i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
				i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel2
				i_lclLevels = 2
				If s_lclActiveForm <> "" Then
					i_lclCurrentRdChgGLRangeLevel1 = 0
					i_lclCurrentRdChgGLRangeLevel2 = 2
				End If
			ElseIf s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Then 
				i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel1
				i_lclLevels = 1
				If s_lclActiveForm <> "" Then
					i_lclCurrentRdChgGLRangeLevel1 = 1
					i_lclCurrentRdChgGLRangeLevel2 = 0
				End If
			End If
			
			' The current and previous range must both lie strictly above the centre, and a value
			' equal to the centre counts for neither side. Incrementing one counter zeroes the
			' other, so runs above and below never overlap.
			If d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "Y" Or d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Then
				If d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "Y" And (d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y") Then
					i_lclGreaterThanRange = i_lclGreaterThanRange + 1
					i_lclLessThanRange = 0
				ElseIf d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "Y" And s_lclTrendsGreaterThanMeanRangeLevel2 = "N" And i_lclGreaterLessTrendsRange <> i_lclGreaterThanRange Then 
					i_lclGreaterThanRange = i_lclGreaterThanRange + 1
					i_lclLessThanRange = 0
				ElseIf d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" And s_lclTrendsGreaterThanMeanRange = "N" Then 
					i_lclGreaterThanRange = i_lclGreaterThanRange + 1
					i_lclLessThanRange = 0
				End If
			ElseIf d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "Y" Or d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then 
				If d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "Y" And (d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y") Then
					i_lclLessThanRange = i_lclLessThanRange + 1
					i_lclGreaterThanRange = 0
				ElseIf d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "Y" And s_lclTrendsLessThanMeanRangeLevel2 = "N" And i_lclGreaterLessTrendsRange <> i_lclLessThanRange Then 
					i_lclLessThanRange = i_lclLessThanRange + 1
					i_lclGreaterThanRange = 0
				ElseIf d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" And s_lclLessThanMeanRange = "N" Then 
					i_lclLessThanRange = i_lclLessThanRange + 1
					i_lclGreaterThanRange = 0
				End If
			ElseIf d_lclCenterRange > d_lclRange Or d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "N" Or d_lclCenterRange > d_lclRange Or d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "N" Then 
				i_lclGreaterThanRange = 0
			End If
			
			' Mirrors the check above for the below-counter. It is a separate If, so it runs even
			' after an increment. After a below-centre increment neither range is above the
			' centre, so the counter survives.
			If d_lclRange > d_lclCenterRange Or d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "N" Or d_lclRange > d_lclCenterRange Or d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "N" Then
				i_lclLessThanRange = 0
			End If
			' A counter that has reached or passed the run length is overwritten by
			' RangeGreaterLessRBar for this sample number, with "G" or "L" selecting the side.
			If Not i_lclGreaterLessTrendsRange > i_lclGreaterThanRange Then
				i_lclGreaterThanRange = RangeGreaterLessRBar(l_lclSampleNo, i_lclGreaterLessTrendsRange, "G")
			End If
			If Not i_lclGreaterLessTrendsRange > i_lclLessThanRange Then
				i_lclLessThanRange = RangeGreaterLessRBar(l_lclSampleNo, i_lclGreaterLessTrendsRange, "L")
			End If
			
			' Trend 10 is raised only when the counter exactly equals the run length. The three
			' branches cover both levels on, level 1 only, and level 2 only, and the last also
			' needs i_lclLevels = 2.
			If i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRange = "Y" Or i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Then
				If i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRange = "Y" And (i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y") Then
					' Resetting the counter before recording makes a level-2 run count again from
					' zero on the next sample.
					If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
						i_lclGreaterThanRange = 0
					End If
					i_lclTrend = CShort(10)
					InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				ElseIf i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRange = "Y" And s_lclTrendsGreaterThanMeanRangeLevel2 = "N" Then 
					If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
						i_lclGreaterThanRange = 0
					End If
					i_lclTrend = 10
					InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				ElseIf i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" And s_lclTrendsGreaterThanMeanRange = "N" And i_lclLevels = 2 Then 
					If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
						i_lclGreaterThanRange = 0
					End If
					i_lclTrend = CShort(10)
					InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				End If
			ElseIf i_lclGreaterLessTrendsRange <= i_lclLessThanRange And s_lclLessThanMeanRange = "Y" Or i_lclGreaterLessTrendsRange <= i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then 
				If i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclLessThanMeanRange = "Y" And (i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y") Then
					If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
						i_lclLessThanRange = 0
					End If
					i_lclTrend = CShort(11)
					InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				ElseIf i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclLessThanMeanRange = "Y" And s_lclTrendsLessThanMeanRangeLevel2 = "N" Then 
					If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
						i_lclLessThanRange = 0
					End If
					i_lclTrend = CShort(11)
					InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				ElseIf i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" And s_lclLessThanMeanRange = "N" And i_lclLevels = 2 Then 
					If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
						i_lclLessThanRange = 0
					End If
					i_lclTrend = CShort(11)
					InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				End If
			End If
		End If
		
		' Undoes the seeding from the start of the sub for counters that stayed at 1.
		If i_lclReCalcLimitAfterSamples = 0 Then
			If i_lclGreaterThanRange = 1 Then
				i_lclGreaterThanRange = 0
			End If
			If i_lclLessThanRange = 1 Then
				i_lclLessThanRange = 0
			End If
		End If
		
		' When any enabled side has not yet reached its run length, control passes to
		' GreaterLessthanRange.
		If i_lclGreaterThanRange < i_lclGreaterLessTrendsRange And s_lclTrendsGreaterThanMeanRange = "Y" Or i_lclLessThanRange < i_lclGreaterLessTrendsRange And s_lclLessThanMeanRange = "Y" Or i_lclGreaterThanRange < i_lclGreaterLessTrendsRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or i_lclLessThanRange < i_lclGreaterLessTrendsRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
			GreaterLessthanRange()
		End If
		Exit Sub
' A runtime error anywhere above lands here and is reported with its number and description. The
' counters keep whatever values they held at that moment.
ErrHandler: 
		DisplayError(Err.Number, Err.Description, "", "")
		
	End Sub
	
	''' <summary>
	''' Counts stored samples of the job whose mean, and separately whose range, lies strictly
	''' inside the middle third of its control band. Trend 12 is raised for the mean, or trend 13
	''' for the range, once a count reaches two thirds of the sample count.
	''' </summary>
	Private Sub RaisingOfTrendsMiddleThirdMeanRange()
		'--------------------------------------------------------------------------------
		' WARNING! DO NOT MODIFY ANYTHING IN THIS SUB UNLESS YOU REALLY MEAN IT!!!!!
		'--------------------------------------------------------------------------------
		
		'checking the range of points which are lying in the middle third mean and range
		
		Err.Clear()
		On Error GoTo ErrHandler
		Dim l_lclRowNo As Integer
		Dim i_lclMeanInc, i_lclRangeInc As Short
		Dim s_lclMeanInGoodPerformance As String = ""
		i_lclMeanInc = 0
		i_lclRangeInc = 0
		l_lclRowNo = 0
		' The full count is saved in l_lclTotalSampleCount before l_lclSampleCount is overwritten
		' with two thirds of it, so 9 samples give a target of 6. Because the field itself
		' changes, a second call without restoring it shrinks the target again.
		l_lclTotalSampleCount = l_lclSampleCount
		l_lclSampleCount = l_lclSampleCount * 2 / 3
		
		' Single quotes in the part parameter code are doubled so the value stays inside the SQL
		' string literal. Only rows for this job serial number with HomogenizationInd = 'N' are
		' read.
		s_lclMeanInGoodPerformance = "Select jobsample.xbar,jobsample.SampleRange" & " " & _
			" from jobsample where" & " " & _
			" jobsample.partparacode = " & "'" & Replace(s_lclPartParaCode, "'", "''") & "'" & " and" & " " & _
			" jobsample.jobserialno = " & Trim(CStr(l_lclJobSrNo)) & " and jobsample.HomogenizationInd = 'N'"
		
		DsMiddleThird = DataSetReturn(s_lclMeanInGoodPerformance)
		
		' At least four rows are needed before any check runs.
		If DsMiddleThird.Tables(0).Rows.Count > 3 Then
			For l_lclRowNo = 0 To DsMiddleThird.Tables(0).Rows.Count - 1
				If s_lclTrendsMiddleThirdMean = "Y" Then
					' The middle third runs from UCL minus 4/6 of the band width up to UCL minus
					' 2/6 of it, with both bounds rounded to i_lclPrecision through DecToString.
					' For example, UCLx 12 and LCLx 6 give a width of 6 and bounds of 8 and 10, so
					' only XBar values strictly between 8 and 10 count. The rows need not be
					' consecutive, because the count is cumulative.
					If DsMiddleThird.Tables(0).Rows(l_lclRowNo).Item("XBar") < CDbl(DecToString(d_lclUClx - ((d_lclUClx - d_lclLCLx) * 2 / 6), i_lclPrecision)) And DsMiddleThird.Tables(0).Rows(l_lclRowNo).Item("XBar") > CDbl(DecToString(d_lclUClx - ((d_lclUClx - d_lclLCLx) * 4 / 6), i_lclPrecision)) Then
						
						i_lclMeanInc = i_lclMeanInc + 1
						' Equality rather than >= means the trend is raised at most once per call.
						' Exit For then also ends the range check for the remaining rows.
						If l_lclSampleCount = i_lclMeanInc Then
							i_lclLevels = 1
							i_lclTrend = CShort(12)
							InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
							i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
							i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
							i_lclInd = i_lclInd + 1
							Exit For
						End If
					End If
				End If
				If s_lclTrendsMiddleThirdRange = "Y" Then
					' Applies the same middle-third test to SampleRange against UCLr and LCLr,
					' using its own counter.
					If DsMiddleThird.Tables(0).Rows(l_lclRowNo).Item("SampleRange") < CDbl(DecToString(d_lclUCLr - ((d_lclUCLr - d_lclLCLr) * 2 / 6), i_lclPrecision)) And DsMiddleThird.Tables(0).Rows(l_lclRowNo).Item("SampleRange") > CDbl(DecToString(d_lclUCLr - ((d_lclUCLr - d_lclLCLr) * 4 / 6), i_lclPrecision)) Then
						
						i_lclRangeInc = i_lclRangeInc + 1
						If l_lclSampleCount = i_lclRangeInc Then
							i_lclLevels = 1
							i_lclTrend = CShort(13)
							InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
							i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
							i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
							i_lclInd = i_lclInd + 1
							Exit For
						End If
					End If
				End If
			Next 
		End If
		Exit Sub
ErrHandler: 
		DisplayError(Err.Number, Err.Description, "", "")
		
	End Sub
	
	''' <summary>
	''' When level two is mandatory, disables the passed control through late binding, since Measure
	''' is an Object. It then records the trend and level 2 and hands over to
	''' SettingValuesToDecision. Otherwise it only marks level 2 as current.
	''' </summary>
	Private Sub ActionForTrendsAtLevel2(ByRef Trendid As Short, ByRef Measure As Object)
		'--------------------------------------------------------------------------------
		' WARNING! DO NOT MODIFY ANYTHING IN THIS SUB UNLESS YOU REALLY MEAN IT!!!!!
		'--------------------------------------------------------------------------------
		
		Err.Clear()
		On Error GoTo ErrHandler
		If s_lclLevelTwoMandatory = "Y" Then
			Measure.Enabled = False
			i_lclCurrentTrend = Trendid
			i_lclCurrentLevel = 2
			Call SettingValuesToDecision()
		Else
			i_lclCurrentLevel = 2
		End If
		Exit Sub
ErrHandler: 
		DisplayError(Err.Number, Err.Description, "", "")
		
	End Sub
	
	''' <summary>
	''' Level-one counterpart. When level one is mandatory it records the trend and level 1 and
	''' calls SettingValuesToDecision; otherwise it only sets the current level.
	''' </summary>
	Private Sub ActionForTrendsAtLevel1(ByRef Trendid As Short, ByRef Measure As System.Windows.Forms.Form)
		'--------------------------------------------------------------------------------
		' WARNING! DO NOT MODIFY ANYTHING IN THIS SUB UNLESS YOU REALLY MEAN IT!!!!!
		'--------------------------------------------------------------------------------
		
		Err.Clear()
		On Error GoTo ErrHandler
		If s_lclLevelOneMandatory = "Y" Then
			i_lclCurrentTrend = Trendid
			i_lclCurrentLevel = 1
			Call SettingValuesToDecision()
		Else
			i_lclCurrentLevel = 1
		End If
		Exit Sub
ErrHandler: 
		DisplayError(Err.Number, Err.Description, "", "")
		
	End Sub
	
	''' <summary>
	''' Classifies the sample mean: outside the specification limits gives level 2 trend 1, while
	''' inside them but beyond a control limit gives level 1 trend 2. b_lclPointsOutsideMeanRaise
	''' tells whether either trend was raised.
	''' </summary>
	Public Sub PointsOutsideLimitForMean()
		'--------------------------------------------------------------------------------
		' WARNING! DO NOT MODIFY ANYTHING IN THIS SUB UNLESS YOU REALLY MEAN IT!!!!!
		'--------------------------------------------------------------------------------
		
		Err.Clear()
		On Error GoTo ErrHandler
		b_lclPointsOutsideMeanRaise = False
		' The specification limits are inclusive, so a mean exactly on USL or LSL counts as within
		' specification. The control limits are compared strictly.
		If d_lclXMean <= d_lclUSL And d_lclXMean >= d_lclLSL Then
			If d_lclXMean > d_lclUClx Or d_lclXMean < d_lclLCLx Then
				i_lclLevels = 1
				i_lclTrend = 2
				b_lclPointsOutsideMeanRaise = True
				' The corrective action is inserted in every case, but the entry in
				' i_lclarrTrendsIdAndLevels is added only while b_ReadingTaken is False.
				Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
				If b_ReadingTaken = False Then
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				End If
			End If
		Else
			i_lclLevels = 2
			i_lclTrend = 1
			b_lclPointsOutsideMeanRaise = True
			Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
			If b_ReadingTaken = False Then
				i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
				i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
				i_lclInd = i_lclInd + 1
			End If
		End If
		Exit Sub 
ErrHandler: 
		DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
	''' <summary>
	''' A range strictly above UCLr or strictly below LCLr raises level 1 trend 3, and values equal
	''' to a limit do not. As with the mean, the array entry is added only when b_ReadingTaken is
	''' False.
	''' </summary>
	Public Sub PointsOutsideLimitForRange()
		'--------------------------------------------------------------------------------
		' WARNING! DO NOT MODIFY ANYTHING IN THIS SUB UNLESS YOU REALLY MEAN IT!!!!!
		'--------------------------------------------------------------------------------
		
		Err.Clear()
		On Error GoTo ErrHandler
		
		If d_lclRange > d_lclUCLr Or d_lclRange < d_lclLCLr Then
			i_lclLevels = 1
			i_lclTrend = 3
			Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
			If b_ReadingTaken = False Then
				i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
				i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
				i_lclInd = i_lclInd + 1
			End If
		End If
		Exit Sub 
ErrHandler: 
		DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
	''' <summary>
	''' Zeroes both rows, levels in row 0 and trend ids in row 1, for columns 0 through
	''' i_lclNoOfTrends inclusive. i_lclInd is left unchanged.
	''' </summary>
	Private Sub SettingOfTrendsIdAndLevelsToZero()
		'--------------------------------------------------------------------------------
		' WARNING! DO NOT MODIFY ANYTHING IN THIS SUB UNLESS YOU REALLY MEAN IT!!!!!
		'--------------------------------------------------------------------------------
		
		Err.Clear()
		On Error GoTo ErrHandler
		Dim lcv_IntLoopCounter, lcv_IntLoopCounter1 As Short
		lcv_IntLoopCounter = 0
		lcv_IntLoopCounter1 = 0
		For lcv_IntLoopCounter1 = 0 To 1
			For lcv_IntLoopCounter = 0 To i_lclNoOfTrends
				i_lclarrTrendsIdAndLevels(lcv_IntLoopCounter1, lcv_IntLoopCounter) = 0
				
			Next 
		Next 
		
		Exit Sub 
ErrHandler: 
		DisplayError(Err.Number, Err.Description, "", "")
	End Sub
End Class
