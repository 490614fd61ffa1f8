' Runs a sequence of statistical trend checks on a job's sample data and returns a 3-row integer
' array sized by i_lclNoOfTrends, which holds trend ids and levels. TrendAnalysis is the single
' entry point: it prepares the array and then calls the check routines in a fixed order. Those
' routines share the class fields: limits, counters, datasets and "Y"/"N" option flags. Some steps
' can end the call early: the PpK-only path, a setting that is not done, and a job with no
' samples. The later checks on mean, range, middle third and zones are held back until the sample
' number reaches the recalculation threshold.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class ClsTrendAnalysis

    ''' <summary>
    ''' Set False when b_lclSettingNotDone stops the analysis and True once that check passes; the
    ''' PpK-only path leaves it unchanged.
    ''' </summary>
    Private b_lclTrendAnalysisSuccess As Boolean
	Private b_lclSettingNotDone As Boolean
    ''' <summary>
    ''' Read right after PointsOutsideLimitForMean; when False, the range outside-limit check also
    ''' runs.
    ''' </summary>
    Private b_lclPointsOutsideMeanRaise As Boolean
	''' <summary>
	''' When True, TrendSettingsAtFormLoad runs at the start of every TrendAnalysis call, because
	''' nothing in TrendAnalysis clears it.
	''' </summary>
	Private b_lclFormIsLoad As Boolean
	
	Private d_lclJobStartDate As Date
	
	Private d_lclWorkOrderDate As Date
	
    Private s_lclPartParaCode As String
	Private s_lclMachineNo As String
    Private s_lclUpMeanRuns As String
	Private s_lclWorkorderNo As String
    Private s_lclPartNo As String
    Private s_lclProcessCode As String
    Private s_lclBatchNo As String
	Private s_lclJobStartTime As String
	Private s_lclLevelOneMandatory As String
    Private s_lclLevelTwoMandatory As String
	Private s_lclManned As String
    Private s_lclSettingStationNo As String
    Private s_lclTrendsPointsOutsideLimitMean As String
    Private s_lclTrendsPointsOutsideLimitRange As String
    Private s_lclTrendsUpMean As String
    Private s_lclTrendsDownRange As String
    Private s_lclTrendsDownMean As String
    Private s_lclTrendsGreaterThanMean As String
    Private s_lclTrendsUpRange As String
    Private s_lclTrendsLessThanMean As String
    Private s_lclTrendsGreaterThanMeanRange As String
    Private s_lclLessThanMeanRange As String
    Private s_lclTrendsMiddleThirdMean As String
    Private s_lclTrendsMiddleThirdRange As String
    Private s_lclTrendsZoneAMean As String
    Private s_lclTrendsZoneBMean As String
    Private s_lclTrendsZoneCMean As String
    Private s_lclTrendsZoneARange As String
    Private s_lclTrendsZoneBRange As String
    Private s_lclTrendsZoneCRange As String
    Private s_lclTrendsUpMeanLevel2 As String
    Private s_lclTrendsDownRangeLevel2 As String
    Private s_lclTrendsUpRangeLevel2 As String
    Private s_lclTrendsGreaterThanMeanLevel2 As String
    Private s_lclTrendsLessThanMeanRangeLevel2 As String
    Private s_lclTrendsDownMeanLevel2 As String
    Private s_lclTrendsLessThanMeanLevel2 As String
    Private s_lclTrendsGreaterThanMeanRangeLevel2 As String
    Private s_lclStationNo As String
    Private s_lclTrendMessage As String
    Private s_lclRaisePpkTrend As String
    Private s_lclRaiseCpkTrend As String
    ''' <summary>
    ''' Used only together with s_lclRaisePpkTrend = "Y". "Y" runs PpKTrend alone, "N" runs CpkTrend
    ''' after all other checks, and any other value runs neither.
    ''' </summary>
    Private s_lclsample100Perc As String
    Private s_lclActiveForm As String
    Private s_lclLocalHostName As String
    Private s_lclCurrentChart As String
    Private s_lclSampleDate As String
    Private s_lclSampleTime As String


    Private DsXBarSetting As New DataSet
    Private DsJobSample As New DataSet
	Private DsUpMeanRuns As New DataSet
	Private DsSamplesFormLoad As New DataSet
    Private DsUpRangeRuns As New DataSet
    Private DsGreaterLessThan As New DataSet
    Private DsGreaterLessThanRange As New DataSet
    Private DsZoneForMean As New DataSet
    Private DsZoneForRange As New DataSet
    Private DsMiddleThird As New DataSet

    ''' <summary>
    ''' A value of 0 ends TrendAnalysis right after PreviousMeanRange, so no run, middle-third, zone
    ''' or Cpk checks happen.
    ''' </summary>
    Private i_JobSampleCnt As Short
    Private i_lclInd As Short
    Private i_lclTrend As Short
    Private i_lclLevels As Short
    ''' <summary>
    ''' Upper bound of the result array's second dimension. VB bounds include both ends, so a value
    ''' of 10 gives 11 columns, 0 to 10.
    ''' </summary>
    Private i_lclNoOfTrends As Short
    Private i_lclPrecision As Short
    Private i_lclTrendsRuns As Short
    Private i_lclTrendsRunsDown As Short
    Private i_lclTrendsRunsRange As Short
    Private i_lclTrendsDownRange As Short
    Private i_lclGreaterThanMean As Short
    Private i_lclLessThanMean As Short
    Private i_lclGreaterThanRange As Short
    Private i_lclLessThanRange As Short
    Private i_lclUpDownRunsTrendsMean As Short
    Private i_lclUpDownRunsTrendsRange As Short
    Private i_lclGreaterLessTrendsMean As Short
    Private i_lclGreaterLessTrendsRange As Short
    Private i_lclZoneCPlus As Short
    Private i_lclZoneCMinus As Short
    Private i_lclZoneBPlus As Short
    Private i_lclZoneBMinus As Short
    Private i_lclZoneAPlus As Short
    Private i_lclZoneAMinus As Short
    Private i_lclZoneRangeCPlus As Short
    Private i_lclZoneRangeCMinus As Short
    Private i_lclZoneRangeBPlus As Short
    Private i_lclZoneRangeBMinus As Short
    Private i_lclZoneRangeAPlus As Short
    Private i_lclZoneRangeAMinus As Short
    Private i_lclCurrentTrend As Short
    Private i_lclCurrentLevel As Short
    Private i_lclTrendSettingRunsLevel1 As Short
    Private i_lclTrendSettingRunsLevel2 As Short
    Private i_lclTrendSettingGreaterLessRunsLevel1 As Short
    Private i_lclTrendSettingGreaterLessRunsLevel2 As Short
    ''' <summary>
    ''' A value of 0 lets the gated checks run on every call. Otherwise they run only when
    ''' l_lclSampleNo is at least this value; for example, with 5, samples 1 to 4 skip them.
    ''' </summary>
    Private i_lclReCalcLimitAfterSamples As Short
	''' <summary>
	''' Result array, reallocated at each TrendAnalysis call as (0 to 2, 0 to i_lclNoOfTrends).
	''' </summary>
	Private i_lclarrTrendsIdAndLevels(,) As Integer
    Private i_lclCurrentRdChgLevel1 As Short
    Private i_lclCurrentRdChgLevel2 As Short
    Private i_lclCurrentRdChgRangeLevel1 As Short
    Private i_lclCurrentRdChgRangeLevel2 As Short
    Private i_lclCurrentRdChgGLMeanLevel1 As Short
    Private i_lclCurrentRdChgGLMeanLevel2 As Short
    Private i_lclCurrentRdChgGLRangeLevel1 As Short
    Private i_lclCurrentRdChgGLRangeLevel2 As Short

    Private l_lclJobSrNo As Integer
	Private l_lclSampleNo As Integer
	Private l_lclSampleCount As Integer
	Private l_lclTotalSampleCount As Integer

    Private d_lclPrevMean As Double
    Private d_lclPrevRange As Double
    Private d_lclXMean As Double
    Private d_lclRange As Double
    Private d_lclXDoubleBar As Double
    Private d_lclRangeBar As Double
    Private d_lclPpk As Double
    Private d_lclCpk As Double

    Private d_lclUClx As Double
    Private d_lclLCLx As Double
    Private d_lclCenterMean As Double
    Private d_lclCenterRange As Double
    Private d_lclUCLr As Double
    Private d_lclLSL As Double
    Private d_lclUSL As Double
    Private d_lclLCLr As Double
    Private d_lclPpkValue As Double
    Private d_lclCpkValue As Double

	Private b_ReadingTaken As Boolean
	
	
	
    ''' <summary>
    ''' Returns the trend array as an Object. The early-exit paths return a VB6.CopyArray copy,
    ''' while the normal end returns the field's own array. The next call's ReDim allocates a new
    ''' array, so that reference is not resized by it.
    ''' </summary>
    Public Function TrendAnalysis() As Object
		Err.Clear()
' Any runtime error jumps to ErrHandler. Since no return value is assigned before the exits, the
' function then returns Nothing.
On Error GoTo ErrHandler
		
        ' Resets the shared index counter before any check routine runs.
        i_lclInd = 0

        If b_lclFormIsLoad Then
            TrendSettingsAtFormLoad()
        End If

        ' Reallocation must come before SettingOfTrendsIdAndLevelsToZero so that the zeroing acts
        ' on the array for this call.
        ReDim i_lclarrTrendsIdAndLevels(2, i_lclNoOfTrends)

        SettingOfTrendsIdAndLevelsToZero()

        ' The PpK-only path skips the limit checks and the setting check, so
        ' b_lclTrendAnalysisSuccess keeps its value from the previous call.
        If s_lclRaisePpkTrend = "Y" And s_lclsample100Perc = "Y" Then
            PpKTrend()
            TrendAnalysis = VB6.CopyArray(i_lclarrTrendsIdAndLevels)
            Exit Function
        End If

        ' The mean limit check always runs on the normal path, even when the setting later turns
        ' out not to be done.
        PointsOutsideLimitForMean()

        If b_lclPointsOutsideMeanRaise = False Then
            PointsOutsideLimitForRange()
        End If

        ' Tested after the limit checks, so those checks have already run when the call returns
        ' here with success set to False.
        If b_lclSettingNotDone = True Then
            b_lclTrendAnalysisSuccess = False
            TrendAnalysis = VB6.CopyArray(i_lclarrTrendsIdAndLevels)
            Exit Function
        End If

        b_lclTrendAnalysisSuccess = True

        ' PreviousMeanRange runs before the sample-count test, so it runs even for a job with no
        ' samples.
        PreviousMeanRange()

        If i_JobSampleCnt = 0 Then
            TrendAnalysis = VB6.CopyArray(i_lclarrTrendsIdAndLevels)
            Exit Function
        End If

        ' The up/down run check for mean runs if any one of its four level 1 or level 2 flags is
        ' "Y".
        If s_lclTrendsUpMean = "Y" Or s_lclTrendsDownMean = "Y" Or s_lclTrendsUpMeanLevel2 = "Y" Or s_lclTrendsDownMeanLevel2 = "Y" Then
            RaisingOfTrendsUpDownRunsMean()
        End If

        If s_lclTrendsUpRange = "Y" Or s_lclTrendsDownRange = "Y" Or s_lclTrendsUpRangeLevel2 = "Y" Or s_lclTrendsDownRangeLevel2 = "Y" Then
            RaisingOfTrendsUpDownRunsRange()
        End If

        ' This block and the next three share the same pattern: with no threshold they run
        ' whenever their flags are set, and with a threshold they also need l_lclSampleNo >=
        ' i_lclReCalcLimitAfterSamples.
        If i_lclReCalcLimitAfterSamples = 0 Then
            If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" Or s_lclTrendsGreaterThanMeanLevel2 = "Y" Or s_lclTrendsLessThanMeanLevel2 = "Y" Then
                RaisingOfTrendsGreaterLessThanMean()
            End If
        Else
            If l_lclSampleNo >= i_lclReCalcLimitAfterSamples Then
                If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" Or s_lclTrendsGreaterThanMeanLevel2 = "Y" Or s_lclTrendsLessThanMeanLevel2 = "Y" Then
                    RaisingOfTrendsGreaterLessThanMean()
                End If
            End If
        End If


        If i_lclReCalcLimitAfterSamples = 0 Then
            ' The level 1 "less than" range flag here is s_lclLessThanMeanRange, which has no
            ' "Trends" prefix.
            If s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Or s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
                RaisingOfTrendsGreaterLessThanRange()
            End If
        Else
            If l_lclSampleNo >= i_lclReCalcLimitAfterSamples Then
                If s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Or s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
                    RaisingOfTrendsGreaterLessThanRange()
                End If
            End If
        End If

        If i_lclReCalcLimitAfterSamples = 0 Then
            ' And binds tighter than Or, so the condition is true exactly when either middle-third
            ' flag is "Y".
            If s_lclTrendsMiddleThirdMean = "Y" Or s_lclTrendsMiddleThirdRange = "Y" Or s_lclTrendsMiddleThirdMean = "Y" And s_lclTrendsMiddleThirdRange = "Y" Then
                RaisingOfTrendsMiddleThirdMeanRange()
            End If
        Else
            If l_lclSampleNo >= i_lclReCalcLimitAfterSamples Then
                If s_lclTrendsMiddleThirdMean = "Y" Or s_lclTrendsMiddleThirdRange = "Y" Or s_lclTrendsMiddleThirdMean = "Y" And s_lclTrendsMiddleThirdRange = "Y" Then
                    RaisingOfTrendsMiddleThirdMeanRange()
                End If
            End If
        End If

        If i_lclReCalcLimitAfterSamples = 0 Then
            ' And binds tighter than Or, so this is true whenever any one of the three zone flags
            ' for mean is "Y"; the And group never changes the result.
            If s_lclTrendsZoneAMean = "Y" Or s_lclTrendsZoneBMean = "Y" Or s_lclTrendsZoneCMean = "Y" Or s_lclTrendsZoneAMean = "Y" And s_lclTrendsZoneBMean = "Y" And s_lclTrendsZoneCMean = "Y" Then
                ZoneAnalysisForMean()
            End If
        Else
            If l_lclSampleNo >= i_lclReCalcLimitAfterSamples Then
                If s_lclTrendsZoneAMean = "Y" Or s_lclTrendsZoneBMean = "Y" Or s_lclTrendsZoneCMean = "Y" Or s_lclTrendsZoneAMean = "Y" And s_lclTrendsZoneBMean = "Y" And s_lclTrendsZoneCMean = "Y" Then
                    ZoneAnalysisForMean()
                End If
            End If
        End If

        If i_lclReCalcLimitAfterSamples = 0 Then
            ' Same reading as the mean zones: any one zone flag for range set to "Y" runs
            ' ZoneAnalysisForRange.
            If s_lclTrendsZoneARange = "Y" Or s_lclTrendsZoneBRange = "Y" Or s_lclTrendsZoneCRange = "Y" Or s_lclTrendsZoneARange = "Y" And s_lclTrendsZoneBRange = "Y" And s_lclTrendsZoneCRange = "Y" Then
                ZoneAnalysisForRange()
            End If
        Else
            If l_lclSampleNo >= i_lclReCalcLimitAfterSamples Then
                If s_lclTrendsZoneARange = "Y" Or s_lclTrendsZoneBRange = "Y" Or s_lclTrendsZoneCRange = "Y" Or s_lclTrendsZoneARange = "Y" And s_lclTrendsZoneBRange = "Y" And s_lclTrendsZoneCRange = "Y" Then
                    ZoneAnalysisForRange()
                End If
            End If
        End If

        ' CpkTrend runs last, after all run and zone checks, and only when sampling is not 100
        ' percent.
        If s_lclRaisePpkTrend = "Y" And s_lclsample100Perc = "N" Then
            CpkTrend()
        End If

        ' Plain assignment, not CopyArray, unlike the early exits above.
        TrendAnalysis = i_lclarrTrendsIdAndLevels

Exit Function
ErrHandler: 
' Reports the error number and description. Execution then leaves the function without setting a
' return value.
DisplayError(Err.Number, Err.Description, "", "")
    End Function
End Class
