' Loads trend-detection settings for one station from the XBarSettings table into class fields,
' reads the previous sample's mean and range from JobSample, and takes its inputs through
' write-only properties. The machine, job serial, part parameter and sample number set through
' those properties are concatenated into PreviousMeanRange's query, so they must be set before it
' runs. RaisingTrendSetting chooses the station key from the local host name when the form named
' in s_lclActiveForm is open, otherwise from s_lclSettingStationNo. Every member traps its own
' errors with On Error and reports them through DisplayError instead of raising them to the
' caller.
Partial Friend Class ClsTrendAnalysis

    ''' <summary>
    ''' Returns True when the station has no settings row, or when its row has all 24 trend switches
    ''' at "N" and PpkLimit null; returns False once a row has been loaded into the fields. An error
    ''' before any return value is assigned also yields False, so False alone does not prove the
    ''' fields were loaded.
    ''' </summary>
    Public Function RaisingTrendSetting() As Boolean
        Err.Clear()
        On Error GoTo ERR_RaisingTrendSetting

        Dim s_lclSql As String = ""
        Dim b_lclAccess As Boolean
        Dim i_lclCntr As Integer

        i_lclCntr = 0
        Call CheckingCompanySetting()
        ' The flag is a class field that keeps its value between calls, so it is reset here before
        ' either branch decides it again.
        b_lclSettingNotDone = False
        ' b_lclAccess starts False and becomes True if any open form's Name equals
        ' s_lclActiveForm; the loop does not stop at the first match, but the result is the same.
        If s_lclActiveForm <> "" Then
            For i_lclCntr = 0 To My.Application.OpenForms.Count - 1
                If My.Application.OpenForms.Item(i_lclCntr).Name = s_lclActiveForm Then
                    b_lclAccess = True
                End If
            Next
        End If

        ' Single quotes are doubled before the value is placed inside the SQL literal, so a
        ' station key of A'B is sent as 'A''B'.
        If b_lclAccess = True Then
            s_lclSql = " Select * from XBarSettings where StationNo='" & Replace(s_lclLocalHostName, "'", "''") & "'"
        Else
            s_lclSql = " Select * from XBarSettings where stationno= '" & Replace(s_lclSettingStationNo, "'", "''") & "'"
        End If

        DsXBarSetting = DataSetReturn(s_lclSql)

        ' With no row the fields are reinitialized and the trend count is floored at 2.
        ' s_lclActiveForm is cleared here as well because Exit Function skips the clearing further
        ' down.
        If DsXBarSetting.Tables.Item(0).Rows.Count = 0 Then

            b_lclSettingNotDone = True
            Call InitializationOfVariables()
            i_lclNoOfTrends = 2       'Set 2 as Minimum No of Trends

            RaisingTrendSetting = b_lclSettingNotDone
            s_lclActiveForm = ""
            Exit Function
        End If

        ' VB's And does not short-circuit, so all 25 columns are read even after one fails. Only
        ' the trend switches and PpkLimit decide this case: a row whose switches are all "N" and
        ' whose PpkLimit is null counts as not configured even if CpkLimit or the run counts are
        ' filled.
        If DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpRange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownRange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanRange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanRange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("MiddleThirdMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("MiddleThirdRange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneAMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneBMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneCMean") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneARange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneBRange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneCRange") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpMeanLevel2") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownMeanLevel2") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpRangeLevel2") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownRangeLevel2") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanLevel2") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanLevel2") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanRangeLevel2") = "N" And DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanRangeLevel2") = "N" And IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("PpkLimit")) Then

            ' This assignment is replaced further down by b_lclSettingNotDone, which is True on
            ' this path, so the caller receives True. InitializationOfVariables is not called on
            ' this path, so the fields keep whatever they held before.
            RaisingTrendSetting = False
            b_lclSettingNotDone = True
        Else
            b_lclSettingNotDone = False
            ' The fields are reinitialized first, then NoOfTrends runs, and only afterwards are
            ' the row's values copied in. The NoOfTrends call therefore comes before any field is
            ' filled from the row.
            Call InitializationOfVariables()
            Call NoOfTrends()
            b_lclFormIsLoad = True

            ' Each nullable column is copied only when not DBNull. A null column leaves its field
            ' as InitializationOfVariables left it, rather than failing the assignment.
            If Not IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LevelOneMandatory")) Then
                s_lclLevelOneMandatory = DsXBarSetting.Tables(0).Rows(0).Item("LevelOneMandatory")
            End If

            If Not IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LevelTwoMandatory")) Then
                s_lclLevelTwoMandatory = DsXBarSetting.Tables(0).Rows(0).Item("LevelTwoMandatory")
            End If

            If Not IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("PpkLimit")) Then
                d_lclPpkValue = DsXBarSetting.Tables(0).Rows(0).Item("PpkLimit")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("CpkLimit")) Then
                d_lclCpkValue = DsXBarSetting.Tables.Item(0).Rows(0).Item("CpkLimit")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("PointsOutsideLimitMean")) Then
                s_lclTrendsPointsOutsideLimitMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("PointsOutsideLimitMean")
            End If
            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("PointsOutsideLimitRange")) Then
                s_lclTrendsPointsOutsideLimitRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("PointsOutsideLimitRange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpMean")) Then
                s_lclTrendsUpMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownMean")) Then
                s_lclTrendsDownMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpMeanLevel2")) Then
                s_lclTrendsUpMeanLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpMeanLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownMeanLevel2")) Then
                s_lclTrendsDownMeanLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownMeanLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpRange")) Then
                s_lclTrendsUpRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpRange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownRange")) Then
                s_lclTrendsDownRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownRange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpRangeLevel2")) Then
                s_lclTrendsUpRangeLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsUpRangeLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownRangeLevel2")) Then
                s_lclTrendsDownRangeLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsDownRangeLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMean")) Then
                s_lclTrendsGreaterThanMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMean")) Then
                s_lclTrendsLessThanMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanLevel2")) Then
                s_lclTrendsGreaterThanMeanLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanLevel2")) Then
                s_lclTrendsLessThanMeanLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanRange")) Then
                s_lclTrendsGreaterThanMeanRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanRange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanRange")) Then
                ' This column is stored in s_lclLessThanMeanRange, which lacks the Trends prefix
                ' used by the neighboring fields. Use that exact name when tracing where the value
                ' is read.
                s_lclLessThanMeanRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanRange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanRangeLevel2")) Then
                s_lclTrendsGreaterThanMeanRangeLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("GreaterThanMeanRangeLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanRangeLevel2")) Then
                s_lclTrendsLessThanMeanRangeLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("LessThanMeanRangeLevel2")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("MiddleThirdMean")) Then
                s_lclTrendsMiddleThirdMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("MiddleThirdMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("MiddleThirdRange")) Then
                s_lclTrendsMiddleThirdRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("MiddleThirdRange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneAMean")) Then
                s_lclTrendsZoneAMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneAMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneBMean")) Then
                s_lclTrendsZoneBMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneBMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneCMean")) Then
                s_lclTrendsZoneCMean = DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneCMean")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneARange")) Then
                s_lclTrendsZoneARange = DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneARange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneBRange")) Then
                s_lclTrendsZoneBRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneBRange")
            End If

            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneCRange")) Then
                s_lclTrendsZoneCRange = DsXBarSetting.Tables.Item(0).Rows(0).Item("ZoneCRange")
            End If

            ' The four run counts are tested against 0 rather than DBNull. A value of 0 keeps the
            ' field from InitializationOfVariables, while for example TrendsRuns 7 sets the
            ' level-one run count to 7.
            If DsXBarSetting.Tables.Item(0).Rows(0).Item("TrendsRuns") <> 0 Then
                i_lclTrendSettingRunsLevel1 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsRuns")
            End If

            If DsXBarSetting.Tables(0).Rows(0).Item("TrendsRunsLevel2") <> 0 Then
                i_lclTrendSettingRunsLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsRunsLevel2")
            End If

            If DsXBarSetting.Tables(0).Rows(0).Item("Runs") <> 0 Then
                i_lclTrendSettingGreaterLessRunsLevel1 = DsXBarSetting.Tables(0).Rows(0).Item("Runs")
            End If

            If DsXBarSetting.Tables.Item(0).Rows(0).Item("RunsLevel2") <> 0 Then
                i_lclTrendSettingGreaterLessRunsLevel2 = DsXBarSetting.Tables.Item(0).Rows(0).Item("RunsLevel2")
            End If

            ' RaisePpkTrend is copied last. Like the other nullable columns, a null here keeps the
            ' initialized value.
            If Not IsDBNull(DsXBarSetting.Tables.Item(0).Rows(0).Item("RaisePpkTrend")) Then
                s_lclRaisePpkTrend = DsXBarSetting.Tables(0).Rows(0).Item("RaisePpkTrend")
            End If
        End If

        ' Here the flag is False unless the all-"N" branch set it to True, and that value becomes
        ' the function's result.
        RaisingTrendSetting = b_lclSettingNotDone

        ' Clearing the form name means the next call looks up s_lclSettingStationNo unless a
        ' caller sets s_lclActiveForm again first.
        s_lclActiveForm = ""
        Exit Function
' On this path neither the return value nor s_lclActiveForm is changed, so a stale form name can
' steer the next call toward the local host name.
ERR_RaisingTrendSetting:
        Call DisplayError(Err.Number, Err.Description, "", "")
        Exit Function
    End Function

    ''' <summary>
    ''' Fetches XBar and SampleRange of the sample just before l_lclSampleNo for the current job,
    ''' machine and part parameter, ignoring rows whose HomogenizationInd is not 'N'. Results go
    ''' into d_lclPrevMean, d_lclPrevRange and i_JobSampleCnt.
    ''' </summary>
    Public Sub PreviousMeanRange()
        Err.Clear()
        On Error GoTo ERR_PreviousMeanRange

        Dim s_lclSql As String
        s_lclSql = ""
        ' Subtraction binds tighter than &, so for sample number 5 the text ends in "sampleno= 4".
        ' Sample 1 queries sampleno 0. The job serial number goes in unquoted, as a number.
        s_lclSql = "Select xbar,SampleRange From JobSample WHERE jobserialno=" & Trim(l_lclJobSrNo) & " and MachineNo = '" & Replace(s_lclMachineNo, "'", "''") & "' and partparacode='" & Replace(s_lclPartParaCode, "'", "''") & "' and HomogenizationInd = 'N' and sampleno= " & l_lclSampleNo - 1
        DsJobSample = DataSetReturn(s_lclSql)
        ' Only the first matching row is used. When nothing matches, d_lclPrevMean and
        ' d_lclPrevRange keep the values from the previous call.
        If DsJobSample.Tables(0).Rows.Count > 0 Then
            d_lclPrevMean = DsJobSample.Tables.Item(0).Rows(0).Item("XBar")
            d_lclPrevRange = DsJobSample.Tables.Item(0).Rows(0).Item("SampleRange")
        End If
        ' i_JobSampleCnt is 0 when no previous sample exists, so callers should check it before
        ' trusting the previous mean and range. If an error is raised earlier, the error handler
        ' sets the count to 0 instead.
        i_JobSampleCnt = DsJobSample.Tables.Item(0).Rows.Count
        Exit Sub
ERR_PreviousMeanRange:
        Call DisplayError(Err.Number, Err.Description, "", "")
        ' Zeroing the count on error lets callers handle a failed query the same way as a missing
        ' previous sample.
        i_JobSampleCnt = 0
        Exit Sub

    End Sub

    ''' <summary>
    ''' Stores the value in s_lclStationNo. That field is distinct from s_lclLocalHostName and
    ''' s_lclSettingStationNo, the two fields RaisingTrendSetting uses to build its station filter.
    ''' </summary>
    Public WriteOnly Property SetStationNo() As String
        Set(ByVal Value As String)

            Err.Clear()
            On Error GoTo ERR_SetStationNo

            s_lclStationNo = Value

            Exit Property
ERR_SetStationNo:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the part parameter code, which PreviousMeanRange quote-escapes and matches against
    ''' partparacode.
    ''' </summary>
    Public WriteOnly Property SetPartParameterCode() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error GoTo ERR_SetPartParameterCode

            s_lclPartParaCode = Value

            Exit Property
ERR_SetPartParameterCode:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the job serial number that PreviousMeanRange places unquoted in its jobserialno
    ''' filter.
    ''' </summary>
    Public WriteOnly Property SetJobSrNo() As Integer
        Set(ByVal Value As Integer)
            Err.Clear()
            On Error GoTo ERR_SetJobSrNo

            l_lclJobSrNo = Value

            Exit Property
ERR_SetJobSrNo:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the value in l_lclSampleCount. Nothing in this part of the class reads it, so its
    ''' effect lies with whatever other members use that field.
    ''' </summary>
    Public WriteOnly Property SetSampleCount() As Integer
        Set(ByVal Value As Integer)
            Err.Clear()
            On Error GoTo ERR_SetSampleCount

            l_lclSampleCount = Value

            Exit Property
ERR_SetSampleCount:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the machine number that PreviousMeanRange quote-escapes into its MachineNo filter.
    ''' </summary>
    Public WriteOnly Property SetMachineNo() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error GoTo ERR_SetMachineNo

            s_lclMachineNo = Value

            Exit Property
ERR_SetMachineNo:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the current sample number. PreviousMeanRange subtracts one from it to find the
    ''' previous sample.
    ''' </summary>
    Public WriteOnly Property SetSampleNo() As Integer
        Set(ByVal Value As Integer)
            Err.Clear()
            On Error GoTo ERR_SetSampleNo

            l_lclSampleNo = Value

            Exit Property
ERR_SetSampleNo:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the work order number in s_lclWorkorderNo. None of the queries in this part of the
    ''' class filter on it.
    ''' </summary>
    Public WriteOnly Property SetWorkOrderNo() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error GoTo ERR_SetWorkOrderNo

            s_lclWorkorderNo = Value

            Exit Property
ERR_SetWorkOrderNo:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the current sample mean in d_lclXMean, separate from d_lclPrevMean, which
    ''' PreviousMeanRange fills from the database.
    ''' </summary>
    Public WriteOnly Property SetMean() As Double
        Set(ByVal Value As Double)
            Err.Clear()
            On Error GoTo ERR_SetMean

            d_lclXMean = Value

            Exit Property
ERR_SetMean:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the current sample range in d_lclRange, separate from d_lclPrevRange, which is loaded
    ''' from the previous JobSample row.
    ''' </summary>
    Public WriteOnly Property SetRange() As Double
        Set(ByVal Value As Double)
            Err.Clear()
            On Error GoTo ERR_SetRange

            d_lclRange = Value

            Exit Property
ERR_SetRange:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Stores the value in d_lclXDoubleBar. Nothing in this part of the class reads that field.
    ''' </summary>
    Public WriteOnly Property SetXDoubleBar() As Double
        Set(ByVal Value As Double)
            Err.Clear()
            On Error GoTo ERR_SetXDoubleBar

            d_lclXDoubleBar = Value

            Exit Property
ERR_SetXDoubleBar:
            Call DisplayError(Err.Number, Err.Description, "", "")
            Exit Property
        End Set
    End Property


End Class
