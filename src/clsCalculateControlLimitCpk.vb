' Computes X-bar/R and X-bar/S control limits and the capability indices Cp, Cpk, Pp and Ppk for
' one job part parameter from its JobSample and JobReading rows, and writes them to JobParameter,
' ControlLimitsRevision and MonthlyCpk. Callers set PrecisionInd, SampleSize, OneSideInd,
' CalculationMethod and related properties first, because the calculations read those fields
' instead of taking them as arguments. CalculateLastSampleNo settles a sample range through
' SampleStartEnd or a deletion range, sums the sample statistics, loads constants through
' FetchStatsConstants and the spread of the individual readings, then hands them to the Cpk and
' Ppk routines. Those routines fill either the current-period fields or the Last fields, which the
' properties expose and UpdateCpkPpkValues or InsertMonthlyCpk store. Several ranges and dates
' come from shared globals such as g_FromSample, g_ToSample and g_LastMonthDataFlag.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.Odbc
Imports Microsoft.VisualBasic.Compatibility

Public Class ClsCalculateControlLimitCpk
    Dim cClsCommon As New clsCommon
    Dim cGen As New clsGeneral
    ''' <summary>
    ''' cPQMS is the clsCommon instance whose StandardDeviation turns the collected readings into
    ''' the overall deviation in StdDeviationForLastSampleNo.
    ''' </summary>
    Dim cPQMS As New clsCommon
    Dim b_lclDeleteFlag As Boolean
    ''' <summary>
    ''' Records the b_ForCurrentData mode of the latest CalculateLastSampleNo call.
    ''' </summary>
    Dim b_lclForCurrentData As Boolean
    ''' <summary>
    ''' These four, with s_lclMonth, s_lclYear and s_lclPartParaCode, hold the range, job and
    ''' parameter last handled by CalNUpdateControlLimitForMonths or CalculateLastSampleNo, so later
    ''' calls on the same instance can reuse them.
    ''' </summary>
    Dim l_lclFromSampleNo As Long
    Dim l_lclToSample As Long
    Dim l_lclJobSerialNo As Long
    Dim l_lclSampleCount As Long
    Dim s_lclMonth As String
    Dim s_lclYear As String
    Dim s_lclPartParaCode As String
    Dim s_lcl100PercentInsp As String
    Dim s_lclOneSidedIndicator As String
    Dim s_lclOneSidedInd As String
    ''' <summary>
    ''' Copied from CalculateLastSampleNo's arguments and read by SampleStartEnd, so SampleStartEnd
    ''' relies on a CalculateLastSampleNo call having set them before it builds its month window.
    ''' </summary>
    Dim s_lclStartMonth As String
    Dim s_lclEndMonth As String
    Dim s_CalcMethod As String
    Dim s_lclDataCollectionRadingDate As String
    Dim d_lclCp As Double
    Dim d_lclCpk As Double
    Dim d_lclPp As Double
    Dim d_lclPpk As Double
    ''' <summary>
    ''' The *Value fields hold the current-period results written by CalculateCpkValue and
    ''' CalculatePpkValue and exposed by Cp, Cpk, Pp and Ppk; UpdateCpkPpkValues and
    ''' InsertMonthlyCpk store these four.
    ''' </summary>
    Dim d_lclPpValue As Double
    Dim d_lclStandardDeviation As Double
    Dim d_lclPpkValue As Double
    Dim d_lclCpkValue As Double
    Dim d_lclCpValue As Double
    Dim d_lclPpLower As Double
    Dim d_lclPpUpper As Double
    Dim d_lclCpStandardDeviation As Double
    Dim d_lclCpUpper As Double
    Dim d_lclCpLower As Double
    Dim d_lclRBarSum As Double
    Dim d_lclRBar As Double
    ''' <summary>
    ''' Results of LastSampleNoCpkValue and LastSampleNoPpkValue, the b_ForCurrentData path, read
    ''' through LastCpValue to LastPpkValue; CalculateLastSampleNo also copies the current values
    ''' here when it has no range to work on.
    ''' </summary>
    Dim d_lclLastCpValue As Double
    Dim d_lclLastCpkValue As Double
    Dim d_lclLastPpValue As Double
    Dim d_lclLastPpkValue As Double
    Dim d_lclXDoubleBarSum As Double
    Dim d_lclMean As Double
    ''' <summary>
    ''' Specification limits copied from CalculateLastSampleNo's d_USL and d_LSL; every Cp, Cpk, Pp
    ''' and Ppk formula reads them, so the public Cpk and Ppk routines use whatever the last
    ''' CalculateLastSampleNo call stored.
    ''' </summary>
    Dim d_lclLSL As Double
    Dim d_lclUSL As Double
    Dim d_lclXDoubleBar As Double
    Dim d_lclRangeSum As Double
    Dim d_lclRangeBar As Double
    ''' <summary>
    ''' Control limits written by CalNUpdateControlLimitForMonths (all eight) and by
    ''' CalculateControlLimtis (X-bar and range only), each rounded to the precision before storage
    ''' and read through the matching read-only properties.
    ''' </summary>
    Dim d_lclUCLs As Double
    Dim d_lclUCLxS As Double
    Dim d_lclLCLr As Double
    Dim d_lclUCLr As Double
    Dim d_lclLCL As Double
    Dim d_lclUCL As Double
    Dim d_lclLCLs As Double
    Dim d_lclLCLxS As Double
    'Constant statistical values
    Dim d_lclA2 As Double
    ''' <summary>
    ''' All these are loaded by FetchStatsConstants from the StatsConstants row for a sample size;
    ''' when no row matches they keep their earlier values, and a null or zero entry becomes 0.
    ''' </summary>
    Dim d_lclD3 As Double
    Dim d_lclD4 As Double
    Dim d_lclD2 As Double
    Dim d_lclB3 As Double
    Dim d_lclB4 As Double
    Dim d_lclE2 As Double
    Dim s_lclA3 As Double
    Dim s_lclA2Median As Double
    ''' <summary>
    ''' Set through the write-only SampleSize property and passed to FetchStatsConstants; until it
    ''' is set, the constants lookup asks for sample size 0.
    ''' </summary>
    Dim i_lclSampleSize As Double
    ''' <summary>
    ''' Number of decimal places used by every FormatNumber rounding in the Cpk, Ppk and
    ''' CalculateControlLimtis code, set through PrecisionInd.
    ''' </summary>
    Dim i_lclPrecisionInd As Integer
    Dim i_lclCurrentRow As Integer
    Dim i_lclNoOfRows As Integer
    ''' <summary>
    ''' Highest SampleNo found by the latest SampleStartEnd call, 0 if it found none; exposed
    ''' through GetMaxSampleNo.
    ''' </summary>
    Dim i_lclMaxSampleNo As Integer
    ''' <summary>
    ''' Set through SampleForDeletion and used by SampleStartEnd only when gblActiveForm is
    ''' frmGlobalJobs, to find the revision month of the sample being removed.
    ''' </summary>
    Dim i_lclSampleForDelete As Integer

    'Doubles the quotes of a text value that is placed between quotes in SQL
    Private Function SqlText(ByVal s_Value As String) As String
        ' For example a code A'B becomes A''B, so the quoted SQL literal still ends at the
        ' intended quote; part parameter codes and month text go through here before being quoted.
        Return Replace(s_Value, "'", "''")
    End Function

    ''' <summary>
    ''' Recalculates X-bar, range and sigma control limits from the JobSample rows of one revision
    ''' range, keeps them in the class fields and, when b_Calculate is True, writes the X-bar, range
    ''' and sigma limits to JobParameter. The chart constants come from the arguments, not from
    ''' FetchStatsConstants. Results are read afterwards through UCL, LCL, UCLr, LCLr, UCLs, LCLs,
    ''' UCLxS and LCLxS; errors are shown through DisplayError and the call returns normally.
    ''' </summary>
    Public Sub CalNUpdateControlLimitForMonths(ByVal l_JobSrNo As Integer, ByVal s_PartParaCode As String, ByVal i_SampleSize As Short, ByVal l_CalCtrlSampleNo As Integer, ByVal i_PrecisionInd As Short, ByVal d_A2 As Double, ByVal d_D3 As Double, ByVal d_D4 As Double, ByVal d_B3 As Double, ByVal d_B4 As Double, ByVal d_A3 As Double, ByRef d_UCL As Double, ByRef d_LCL As Double, ByRef d_UCLr As Double, ByRef d_LCLr As Double, ByRef d_UCLxS As Double, ByRef d_LCLxS As Double, ByRef d_lUCLs As Double, ByRef d_LCLs As Double, Optional ByRef b_Calculate As Boolean = True, Optional ByRef l_SampleCount As Integer = 0)

        Dim d_lclSumXBar, d_lclSumRange, d_lclStandardDeviationSum As Double
        Dim s_lclSQLStr As String
        Dim s_lclUpdateSQLstr As String
        Dim reader As OdbcDataReader
        Dim i_lclNoOfSample As Integer
        Dim i_lclCtrlLimitFromSampleNo, i_lclCtrlLimitToSampleNo, i_lclNoOfValidSamples As Integer
        Dim i_lclSampleNoStart, i_lclSampleNoEnd As Integer
        Dim i_lclCountofSamples As Short
        Dim s_lclMonthYearForCntrlLmtCal() As String
        s_lclSQLStr = ""
        s_lclUpdateSQLstr = CStr(0)
        i_lclSampleNoStart = 0
        i_lclSampleNoEnd = 0
        i_lclCtrlLimitFromSampleNo = 0
        i_lclCtrlLimitToSampleNo = 0
        i_lclNoOfValidSamples = 0
        i_lclCountofSamples = 0
        i_lclNoOfSample = 0

        Err.Clear()
        On Error GoTo L0
        'Verify that sample size is < total no of valid samples.
        s_lclSQLStr = ""
        s_lclUpdateSQLstr = ""
        i_lclSampleNoStart = 0
        i_lclSampleNoEnd = 0
        i_lclNoOfValidSamples = 0
        i_lclCountofSamples = 0
        i_lclCtrlLimitFromSampleNo = 0
        i_lclCtrlLimitToSampleNo = 0
        d_lclSumXBar = 0.0#
        d_lclSumRange = 0.0#
        d_lclStandardDeviationSum = 0.0#

        'No of valid samples for part parameter.
        s_lclSQLStr = "Select count(SampleNo) from JobSample" _
                    & " where JobSerialNo=" & l_JobSrNo _
                    & " and PartParaCode='" & SqlText(s_PartParaCode) _
                    & "' And  (HomogenizationInd Is Null Or HomogenizationInd='N')"
        ' Counts every valid sample of the parameter, valid meaning HomogenizationInd is null or
        ' N; this count only feeds the early exit below.
        reader = ExecuteReaderSelect(s_lclSQLStr)
        If reader.HasRows Then
            i_lclNoOfValidSamples = reader.Item(0)
        End If
        reader.Close()
        s_lclSQLStr = ""
        ' A positive l_SampleCount below the valid count ends the call with no limits changed; 0,
        ' the default, skips this test. For example 25 requested against 30 valid exits, while 30
        ' against 30 goes on.
        If (l_SampleCount > 0 AndAlso l_SampleCount < i_lclNoOfValidSamples) Then
            Exit Sub
        End If

        ' With last-month data on and b_Calculate set, the range starts at the first valid sample
        ' of the month before the reading date, found by GetFromSampleNo; otherwise it starts at
        ' g_FromSample.
        If g_LastMonthDataFlag And b_Calculate = True Then
            'Last Month Start & End sample No
            i_lclCtrlLimitFromSampleNo = GetFromSampleNo(l_JobSrNo, s_PartParaCode)
        Else
            'From Month Start & End sample No
            i_lclCtrlLimitFromSampleNo = g_FromSample
        End If
        ' The range stops one short of g_ToSample: with g_FromSample 101 and g_ToSample 151 the
        ' limits come from samples 101 to 150.
        i_lclCtrlLimitToSampleNo = g_ToSample - 1
        ' Splits the month-year text on hyphens; parts 0 and 1 are used below only when the text
        ' is not empty.
        s_lclMonthYearForCntrlLmtCal = Split(g_MonthYearForCntrlLmtCal, "-")

        ' One aggregate row gives the totals of XBar, SampleRange and per-sample standard
        ' deviation, plus the sample count, for valid samples in the range.
        s_lclSQLStr = "Select sum(XBar),sum(SampleRange),sum(JobSample.stddeviation),count(*) from JobSample" _
                    & " where JobSerialNo=" & l_JobSrNo _
                    & " and  PartParaCode='" & SqlText(s_PartParaCode) _
                    & "' and SampleNo >= " & i_lclCtrlLimitFromSampleNo _
                    & " and SampleNo<=" & i_lclCtrlLimitToSampleNo _
                    & " And  (HomogenizationInd Is Null Or HomogenizationInd='N')"

        reader = ExecuteReaderSelect(s_lclSQLStr)

        If reader.HasRows Then
            ' FormatNumber rounds each total to i_PrecisionInd decimals as text, which converts
            ' back to Double on assignment.
            d_lclSumXBar = FormatNumber(reader.Item(0), i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclSumRange = FormatNumber(reader.Item(1), i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclStandardDeviationSum = FormatNumber(reader.Item(2), i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            i_lclCountofSamples = reader.Item(3)

            ' Dividing the totals by the count gives X-double-bar, R-bar and S-bar; e.g. an XBar
            ' total of 40.8 and a range total of 2.0 over 4 samples give 10.2 and 0.5.
            d_lclSumXBar = d_lclSumXBar / i_lclCountofSamples
            d_lclSumRange = d_lclSumRange / i_lclCountofSamples
            d_lclStandardDeviationSum = d_lclStandardDeviationSum / i_lclCountofSamples
            'UCL , LCL , UCLr , LCLr , LCLs , UCLs

            d_lclUCL = d_lclSumXBar + (d_A2 * d_lclSumRange)
            ' Carrying the example on with A2 = 0.6: UCL = 10.2 + 0.6 × 0.5 = 10.5, and the LCL
            ' below is 10.2 − 0.3 = 9.9.
            d_lclUCL = FormatNumber(d_lclUCL, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            d_lclLCL = d_lclSumXBar - (d_A2 * d_lclSumRange)
            d_lclLCL = FormatNumber(d_lclLCL, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            ' Range chart limits scale R-bar: with D4 = 2.0 and D3 = 0, an R-bar of 0.5 gives UCLr
            ' 1.0 and LCLr 0.
            d_lclUCLr = d_D4 * d_lclSumRange
            d_lclUCLr = FormatNumber(d_lclUCLr, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            d_lclLCLr = d_D3 * d_lclSumRange
            d_lclLCLr = FormatNumber(d_lclLCLr, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            'Sigma limits
            d_lclLCLs = (d_B3 * d_lclStandardDeviationSum)
            d_lclUCLs = (d_B4 * d_lclStandardDeviationSum)
            d_lclLCLs = FormatNumber(d_lclLCLs, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclUCLs = FormatNumber(d_lclUCLs, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            'X Barbar limits
            d_lclUCLxS = d_lclSumXBar + (d_A3 * d_lclStandardDeviationSum)
            ' The X-bar limits for the S chart use A3 times S-bar in place of A2 times R-bar,
            ' around the same X-double-bar.
            d_lclLCLxS = d_lclSumXBar - (d_A3 * d_lclStandardDeviationSum)
            d_lclUCLxS = FormatNumber(d_lclUCLxS, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclLCLxS = FormatNumber(d_lclLCLxS, i_PrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            ' Kept for the RangeBar and XDBar properties.
            d_lclRangeBar = d_lclSumRange

            d_lclXDoubleBar = d_lclSumXBar
            ' With b_Calculate False the limits are only computed and kept in fields, and no
            ' JobParameter row changes; the update carries the X-bar, range and sigma limits but
            ' not UCLxS and LCLxS.
            If b_Calculate = True Then
                s_lclUpdateSQLstr = "" _
                                   & " Update JobParameter set LclXBar = " & ReplaceCommaByDecimal(d_lclLCL) _
                                   & ",UclXBar = " & ReplaceCommaByDecimal(d_lclUCL) & "," _
                                   & " Uclr = " & ReplaceCommaByDecimal(d_lclUCLr) & "," _
                                   & "Lclr = " & ReplaceCommaByDecimal(d_lclLCLr) & "," & " lcls = " & ReplaceCommaByDecimal(d_lclLCLs) & "," _
                                   & "ucls = " & ReplaceCommaByDecimal(d_lclUCLs) & " " _
                               & " Where  JobSerialNo = " & l_JobSrNo & " and PartParaCode='" & SqlText(s_PartParaCode) & "'"

                ExecuteNonQueryForDML(s_lclUpdateSQLstr)
                'Upadte Parameter with new control limit
            End If

            ' When a month-year is set, the revision row starting at g_FromSample is closed at the
            ' last sample used, and its month and year are kept in s_lclMonth and s_lclYear.
            If g_MonthYearForCntrlLmtCal <> "" Then
                UpdateToSample(i_lclCtrlLimitToSampleNo, l_JobSrNo, s_PartParaCode, g_FromSample, s_lclMonthYearForCntrlLmtCal(0).ToString, s_lclMonthYearForCntrlLmtCal(1).ToString)

                s_lclMonth = Trim(s_lclMonthYearForCntrlLmtCal(0).ToString)
                s_lclYear = Trim(s_lclMonthYearForCntrlLmtCal(1).ToString)

            End If
            ' These fields let later calls on the same instance, such as UpdateCpkPpkValues, reuse
            ' the range and identifiers.
            l_lclFromSampleNo = g_FromSample
            l_lclToSample = i_lclCtrlLimitToSampleNo
            l_lclJobSerialNo = l_JobSrNo
            s_lclPartParaCode = s_PartParaCode
        End If

        reader.Close()

        Exit Sub
' The handler closes a reader that is still open and then reports the error; the limit fields keep
' whatever was assigned before the failure.
L0:
        If Not reader Is Nothing AndAlso Not reader.IsClosed Then reader.Close()
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Sets ToSample on the ControlLimitsRevision row of this job and parameter whose FromSample
    ''' equals the global g_FromSample; the row is matched on that global, and s_Month, s_Year and
    ''' l_SampleNo do not enter the statement.
    ''' </summary>
    Public Sub UpdateToSample(ByVal l_LastSampleNo As Long, ByVal l_JobSrNo As Long, ByVal s_PartParaCode As String, ByVal l_SampleNo As Long, Optional ByVal s_Month As String = "", Optional ByVal s_Year As String = "")
        Dim s_lclUpdateSQLstr As String
        s_lclUpdateSQLstr = ""
        Err.Clear()

        On Error GoTo L0

        s_lclUpdateSQLstr = "Update ControlLimitsRevision set ToSample = " & l_LastSampleNo & ""
        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " Where FromSample = " & g_FromSample & ""
        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And JobSerialNo = " & l_JobSrNo & ""
        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And PartParaCode = '" & SqlText(s_PartParaCode) & "'"

        ExecuteNonQueryForDML(s_lclUpdateSQLstr)

        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Returns the lowest valid SampleNo in the month before the data-collection reading date, or
    ''' in the month before that when the first has none; 0 when neither has samples or an error
    ''' occurs. CalNUpdateControlLimitForMonths calls it only when g_LastMonthDataFlag is set.
    ''' </summary>
    Private Function GetFromSampleNo(ByVal l_JobSrNo As Long, ByVal s_PartParaCode As String) As Integer

        Dim s_lclSQLstr As String
        Dim ds_lclRetValue As DataSet
        Dim s_lclDateSelect As String
        Dim i_lclCount As Integer
        Dim l_lclFromSampleNo As Long

        s_lclSQLstr = ""
        s_lclDateSelect = ""

        i_lclCount = 0
        l_lclFromSampleNo = 0

        Err.Clear()

        On Error GoTo L0

        '1st time => s_lclDateSelect = Max Sample Date
        '2nd time => s_lclDateSelect = Max Sample Date -1

        If g_LastMonthDataFlag Then
            ' Without a reading date set through DataCollectionReadingDate, today's date is the
            ' base; the base then moves back one month.
            If (IsDBNull(s_lclDataCollectionRadingDate)) Or s_lclDataCollectionRadingDate = "" Then
                s_lclDateSelect = CStr(Date.Now)
            Else
                s_lclDateSelect = s_lclDataCollectionRadingDate
            End If
            s_lclDateSelect = DateAdd(Microsoft.VisualBasic.DateInterval.Month, -1, Date.Parse(s_lclDateSelect))
        End If

        'i_lclCount = 1 For the 1st time, and i_lclCount = 2 2nd time
        'For 1st time, take the Max SampleNo from the last Month, if Sample Nos exist.
        'If the Sample Nos for the Last month do not exist, then take the Max SampleNo from the Last of Last Months
        i_lclCount = 0
        ' At most two passes: the first queries the month of s_lclDateSelect; if it has no valid
        ' samples the date steps back one month and the second pass tries that month. So for a
        ' reading in month M the search covers M−1, then M−2.
        Do
            s_lclSQLstr = "" _
                        & "Select Min(SampleNo) SampleNo from JobSample" _
                        & " where JobSerialNo=" & l_JobSrNo _
                        & " and PartParaCode='" & SqlText(s_PartParaCode) _
                        & "' And " _
                        & " (HomogenizationInd Is Null Or HomogenizationInd='N') "

            s_lclSQLstr = s_lclSQLstr & " And Month(SampleDate) = Month('" & s_lclDateSelect & "')"
            s_lclSQLstr = s_lclSQLstr & " And Year(SampleDate) = Year('" & s_lclDateSelect & "')"
            s_lclSQLstr = s_lclSQLstr & " order by SampleNo"
            ds_lclRetValue = DataSetReturn(s_lclSQLstr)
            ' Min over no rows still yields one row with a null SampleNo, so the null test, not
            ' the row count, decides whether the month had samples.
            If ds_lclRetValue.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(ds_lclRetValue.Tables(0).Rows(0).Item("SampleNo")) Then
                l_lclFromSampleNo = ds_lclRetValue.Tables(0).Rows(0).Item("SampleNo").ToString()
                Exit Do
            End If

            ' Reformats as dd-MMM-yyyy text so the next pass can embed it in the Month and Year
            ' calls.
            s_lclDateSelect = VB6.Format(DateAdd("M", -1, s_lclDateSelect), "dd-MMM-yyyy")
            ds_lclRetValue.Dispose()
            i_lclCount = i_lclCount + 1

            ' i_lclCount reaches 2 after the second empty month, ending the search with 0.
            If i_lclCount > 1 Then Exit Do

        Loop

        'Get the Minimum Samplenumber for last month

        Return l_lclFromSampleNo
L0:
        DisplayError(Err.Number, Err.Description, "", "")

    End Function


#Region "Cp,Cpk,Pp,Ppk Properties"
    ''' <summary>
    ''' Current-period Cp written by CalculateCpkValue; setting it changes what UpdateCpkPpkValues
    ''' and InsertMonthlyCpk next store.
    ''' </summary>
    Public Property Cp() As Double
        Get
            Cp = d_lclCpValue
        End Get
        Set(ByVal Value As Double)
            d_lclCpValue = Value
        End Set
    End Property
    Public Property Cpk() As Double
        Get
            Cpk = d_lclCpkValue
        End Get
        Set(ByVal Value As Double)
            d_lclCpkValue = Value
        End Set
    End Property
    Public Property Pp() As Double
        Get
            Pp = d_lclPpValue
        End Get
        Set(ByVal Value As Double)
            d_lclPpValue = Value
        End Set
    End Property
    Public Property Ppk() As Double
        Get
            Ppk = d_lclPpkValue
        End Get
        Set(ByVal Value As Double)
            d_lclPpkValue = Value
        End Set
    End Property
    'Updates cp,cpk,pp,ppk values for part parameter from and to sample
    Public Sub UpdateCpkPpkValues(ByVal s_Month As String, ByVal s_Year As String, ByVal l_FromSampleNo As Long, ByVal l_JobSerialNo As Long, ByVal s_PartParaCode As String, Optional ByVal l_NxtSampleNo As Long = 0, Optional ByVal b_RBar As Boolean = False, Optional ByVal d_RBar As Double = Nothing)

        Dim s_lclUpdateSQLstr As String

        s_lclUpdateSQLstr = ""
        Err.Clear()

        On Error GoTo L0
        'Updating cp,cpk values.
        s_lclUpdateSQLstr = "Update ControlLimitsRevision set "
        ' The four current-period fields are written as they stand, so CalculateCpkValue and
        ' CalculatePpkValue, or the matching property setters, must have set them first; the row
        ' is the revision of this job and parameter starting at l_FromSampleNo.
        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " Cp = " & ReplaceCommaByDecimal(d_lclCpValue) & ", Cpk = " & ReplaceCommaByDecimal(d_lclCpkValue) & ","
        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " Pp = " & ReplaceCommaByDecimal(d_lclPpValue) & ", Ppk = " & ReplaceCommaByDecimal(d_lclPpkValue) & ""

        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " Where FromSample = " & l_FromSampleNo & ""
        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And JobSerialNo = " & l_JobSerialNo & ""
        s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And PartParaCode = '" & SqlText(s_PartParaCode) & "'"

        ExecuteNonQueryForDML(s_lclUpdateSQLstr)

        'Updating RBar in Next Row.
        If b_RBar = True Then
            ' With b_RBar set, d_RBar goes to the revision row starting at l_NxtSampleNo and
            ' belonging to s_Month and s_Year; s_Year is placed unquoted, so it must be numeric
            ' text.
            s_lclUpdateSQLstr = "Update ControlLimitsRevision set "
            s_lclUpdateSQLstr = s_lclUpdateSQLstr & " RBar = " & d_RBar & ""

            s_lclUpdateSQLstr = s_lclUpdateSQLstr & " Where Month = '" & SqlText(s_Month) & "'"
            s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And Year = " & s_Year & ""
            s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And FromSample = " & l_NxtSampleNo & ""
            s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And JobSerialNo = " & l_JobSerialNo & ""
            s_lclUpdateSQLstr = s_lclUpdateSQLstr & " And PartParaCode = '" & SqlText(s_PartParaCode) & "'"

            ExecuteNonQueryForDML(s_lclUpdateSQLstr)
        End If


        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Sample standard deviation of the first Count entries of Values, using the n−1 divisor in
    ''' sum-of-squares form. For 2, 4 and 6: sum 12, squares 56, mean 4, variance (56 − 3 × 16) / 2
    ''' = 4, result 2. With Count of 1 or 0 the function value is never assigned, so it returns 0.
    ''' </summary>
    Public Function StandardDeviation(ByRef Values() As Double, ByRef Count As Integer) As Double
        Dim i_lclCount As Integer
        Dim d_lclSum As Double
        Dim d_lclSumOfSquares As Double
        Dim d_lclAvg As Double
        Dim d_lclVariance As Double
        i_lclCount = 0
        d_lclVariance = 0

        Err.Clear()
        On Error GoTo L0

        d_lclSum = 0.0#
        d_lclSumOfSquares = 0.0#

        For i_lclCount = 0 To Count - 1
            d_lclSum = d_lclSum + Values(i_lclCount)
            d_lclSumOfSquares = d_lclSumOfSquares + Values(i_lclCount) ^ 2
        Next

        d_lclAvg = d_lclSum / Count
        If Count > 1 Then
            d_lclVariance = (d_lclSumOfSquares - (Count * d_lclAvg ^ 2)) / (Count - 1)
            ' Rounding in the sum-of-squares form can push a near-zero variance slightly below
            ' zero; such values give 0 instead of the NaN Math.Sqrt returns for negatives.
            If d_lclVariance > 0 Then
                StandardDeviation = System.Math.Sqrt(d_lclVariance)
            Else
                StandardDeviation = 0
            End If
        End If

        Exit Function
L0:
        DisplayError(Err.Number, Err.Description, "", "")

    End Function
    ''' <summary>
    ''' Main entry for Cp, Cpk, Pp and Ppk of one parameter. It settles a sample range, reads the
    ''' sample totals and the overall deviation of the readings, computes either the Last values
    ''' (b_ForCurrentData) or the current ones, then stores them in ControlLimitsRevision or
    ''' MonthlyCpk depending on the flags. i_SampleCount and i_LastSampleNo only decide whether
    ''' there is work; the sample count used in the formulas comes from the database.
    ''' </summary>
    Public Sub CalculateLastSampleNo(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String, ByVal i_SampleCount As Short, ByVal i_LastSampleNo As Short, Optional ByVal s_StartMonth As String = "", Optional ByVal s_EndMonth As String = "", Optional ByVal b_ForCurrentData As Boolean = True, Optional ByRef i_CurrentRow As Short = 0, Optional ByRef s_ProcName As String = "", Optional ByVal d_USL As Double = 0.0#, Optional ByVal d_LSL As Double = 0.0#, Optional ByVal b_DeleteReadingFlag As Boolean = False, Optional ByVal i_FromSampleNo As Integer = 0, Optional ByVal i_ToSampleNo As Integer = 0, Optional ByVal b_MonthlyCpkcal As Boolean = False, Optional ByVal b_ZendatorDateCalc As Boolean = False)

        Dim d_lclCpkSumXBar, d_lclRangeSum, d_lclStandardDeviationSum As Double
        Dim d_lclStdDeviation As Double
        Dim s_lclSQLStr As String
        Dim reader As OdbcDataReader
        Dim l_lclSampleCount As Integer
        Dim i_lclSampleNoStart, i_lclSampleNoEnd As Short
        Dim s_lclMonthYear() As String
        Dim s_lclArrStartEndSample(2) As Short

        Err.Clear()
        On Error GoTo L0
        s_lclSQLStr = ""

        d_lclCpkSumXBar = CDbl(0)
        d_lclRangeSum = CDbl(0)
        d_lclStdDeviation = CDbl(0)
        d_lclStandardDeviationSum = CDbl(0)

        i_lclSampleNoStart = CShort(0)
        i_lclSampleNoEnd = CShort(0)

        s_lclStartMonth = s_StartMonth
        s_lclEndMonth = s_EndMonth
        ' The Cpk and Ppk routines read these fields, so they must be set before those run.
        d_lclUSL = d_USL
        d_lclLSL = d_LSL

        ' Get the Start Month

        'FOR DELETE READIING FUNCTIONALITY i_FromSampleNo and i_ToSampleNo is used for recalc
        If b_DeleteReadingFlag = False Then
            ' Outside deletion mode the range is the first and last valid SampleNo of the month
            ' window that SampleStartEnd builds from the start and end months copied above.
            s_lclArrStartEndSample = SampleStartEnd(l_JobSerialNo, s_PartParaCode, i_LastSampleNo, b_ForCurrentData, b_MonthlyCpkcal, b_ZendatorDateCalc)
            If b_MonthlyCpkcal = False And g_MonthsForCpkCalculation = 0 Then
                ' With g_MonthsForCpkCalculation 0 and no monthly run, both branches take the
                ' SampleStartEnd range; the call gives up when i_LastSampleNo is 0, or when
                ' i_SampleCount is 0 while i_LastSampleNo is positive. For example i_SampleCount 0
                ' with i_LastSampleNo 20 exits, while 5 with 20 continues.
                If i_SampleCount >= i_LastSampleNo And i_LastSampleNo <> 0 Then
                    i_lclSampleNoStart = s_lclArrStartEndSample(0)
                    i_lclSampleNoEnd = s_lclArrStartEndSample(1)
                Else
                    If i_SampleCount < i_LastSampleNo And i_LastSampleNo <> 0 And i_SampleCount <> 0 Then
                        i_lclSampleNoStart = s_lclArrStartEndSample(0)
                        i_lclSampleNoEnd = s_lclArrStartEndSample(1)
                    Else
                        ' On giving up, the current Cp, Cpk, Pp and Ppk are copied into the Last
                        ' fields, so LastCpValue and the others show the current-period results.
                        d_lclLastCpValue = d_lclCpValue
                        d_lclLastCpkValue = d_lclCpkValue
                        d_lclLastPpValue = d_lclPpValue
                        d_lclLastPpkValue = d_lclPpkValue
                        Exit Sub
                    End If
                End If
                ' Outside b_ZendatorDateCalc the range never starts before g_FromSample.
                If g_FromSample > i_lclSampleNoStart And Not b_ZendatorDateCalc Then
                    i_lclSampleNoStart = g_FromSample
                End If
            Else
                i_lclSampleNoStart = s_lclArrStartEndSample(0)
                i_lclSampleNoEnd = s_lclArrStartEndSample(1)
            End If
        ElseIf b_DeleteReadingFlag = True Then
            ' Deletion mode takes the caller's range as it is, with no g_FromSample clamp; a 0 to
            ' 0 range means nothing to recalculate.
            i_lclSampleNoStart = i_FromSampleNo
            i_lclSampleNoEnd = i_ToSampleNo
            If i_FromSampleNo = 0 And i_ToSampleNo = 0 Then
                Exit Sub
            End If
        End If

        ' An end of 0 means SampleStartEnd found no valid samples, so nothing is computed or
        ' written.
        If i_lclSampleNoEnd = 0 Then
            Exit Sub
        End If

        ' Case T1                        I-      I-        I-                         I-             I-   REJECTED
        ' Case T2      I-       I-      I-     I-      I-    Received                   -I      -I    -I    REJECTED
        ' Case T3                        I-      I-      I- Received                  -I              -I   ACCEPTED
        ' Case T5                                -I      -I      -I       -I         -I -I            -I ACCEPTED

        s_lclSQLStr = "Select sum(XBar),sum(SampleRange),count(*),sum(JobSample.stddeviation) from JobSample" _
                    & " where JobSerialNo=" & l_JobSerialNo _
                    & " and  PartParaCode='" & SqlText(s_PartParaCode) _
                    & "' and (SampleNo>=" & i_lclSampleNoStart _
                    & " and  SampleNo<=" & i_lclSampleNoEnd & ")" _
                    & " And (HomogenizationInd Is Null Or HomogenizationInd='N')"

        ' Totals for the chosen range: XBar, SampleRange, sample count and per-sample standard
        ' deviation, again only for non-homogenized samples.
        reader = ExecuteReaderSelect(s_lclSQLStr)

        If reader.HasRows Then
            d_lclCpkSumXBar = reader.Item(0)
            d_lclRangeSum = reader.Item(1)
            ' i_LastSampleNo is a ByVal copy, reused here to carry the sample count into the Cpk
            ' and Ppk routines as their i_SampleCount.
            i_LastSampleNo = reader.Item(2)
            l_lclSampleCount = reader.Item(2)
            d_lclStandardDeviationSum = FormatNumber(reader.Item(3), i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclStandardDeviationSum = d_lclStandardDeviationSum / l_lclSampleCount
        End If

        reader.Close()
        ' Loads d2 and the chart constants for the size set through SampleSize, needed by
        ' LastSampleNoCpkValue when sigma comes from R-bar over d2.
        FetchStatsConstants(i_lclSampleSize)
        ' Overall standard deviation of every non-null individual reading in the range; the SQRT
        ' method and both Ppk routines use it as sigma.
        d_lclStdDeviation = StdDeviationForLastSampleNo(l_JobSerialNo, s_PartParaCode, i_lclSampleNoStart, i_lclSampleNoEnd)
        b_lclForCurrentData = b_ForCurrentData

        ' Current data fills the Last fields; past data fills the current-period fields that
        ' UpdateCpkPpkValues and InsertMonthlyCpk later store.
        If b_ForCurrentData Then
            LastSampleNoCpkValue(i_LastSampleNo, d_lclCpkSumXBar, d_lclRangeSum, i_CurrentRow, s_ProcName, d_lclStdDeviation)
            LastSampleNoPpkValue(i_LastSampleNo, d_lclCpkSumXBar, d_lclStdDeviation, i_CurrentRow)
        Else
            ' This is fn to calculate till last month data for a month when data for the 2 months appended.
            CalculateCpkValue(i_LastSampleNo, d_lclCpkSumXBar, d_lclRangeSum, i_CurrentRow, s_ProcName, d_lclStdDeviation)
            CalculatePpkValue(i_LastSampleNo, d_lclCpkSumXBar, d_lclStdDeviation, i_CurrentRow)
        End If

        ' Past data outside deletion and monthly runs is stored on the revision row starting at
        ' g_FromSample.
        If Not b_ForCurrentData And Not b_DeleteReadingFlag And Not b_MonthlyCpkcal Then
            l_lclFromSampleNo = g_FromSample
            l_lclToSample = i_LastSampleNo
            l_lclJobSerialNo = l_JobSerialNo
            s_lclMonthYear = Split(s_lclStartMonth, "-")
            ' s_lclStartMonth may carry two hyphen parts, month and year, or three, day, month and
            ' year; the month and year are picked by that count.
            If s_lclMonthYear.Length = 2 Then
                s_lclMonth = Trim(s_lclMonthYear(0).ToString)
                s_lclYear = Trim(s_lclMonthYear(1).ToString)
            Else
                s_lclMonth = Trim(s_lclMonthYear(1).ToString)
                s_lclYear = Trim(s_lclMonthYear(2).ToString)
            End If

            s_lclPartParaCode = s_PartParaCode
            UpdateCpkPpkValues(s_lclMonth, s_lclYear, l_lclFromSampleNo, l_lclJobSerialNo, s_lclPartParaCode)

        ElseIf b_DeleteReadingFlag Then
            '  If Current sample No is marked for deletion then in that case cp would be modified in from sample of that range of cpk
            If Not UpdateCpkFlag(l_JobSerialNo, s_PartParaCode, i_FromSampleNo) Then
                ' After a deletion the values go to the revision row starting at i_FromSampleNo
                ' unless UpdateCpkFlag reports a null Cp on the row holding that sample; when no
                ' revision row covers it the flag is False and the update runs.
                UpdateCpkPpkValues(s_lclMonth, s_lclYear, i_FromSampleNo, l_JobSerialNo, s_PartParaCode)
            End If
        End If

        ' A monthly run without b_ZendatorDateCalc turns the totals into per-sample averages,
        ' computes X-bar and range limits from them and inserts one MonthlyCpk row with the
        ' current-period indices and the sample range; an empty year skips both.
        If b_MonthlyCpkcal = True And b_ZendatorDateCalc = False Then

            s_lclMonthYear = Split(s_lclStartMonth, "-")
            If s_lclMonthYear.Length = 2 Then
                s_lclMonth = Trim(s_lclMonthYear(0).ToString)
                s_lclYear = Trim(s_lclMonthYear(1).ToString)
            Else
                s_lclMonth = Trim(s_lclMonthYear(1).ToString)
                s_lclYear = Trim(s_lclMonthYear(2).ToString)
            End If
            ' Example: an XBar total of 40.8 and a range total of 2.0 over 4 samples become 10.2
            ' and 0.5, the arguments to CalculateControlLimtis.
            d_lclCpkSumXBar = d_lclCpkSumXBar / l_lclSampleCount
            d_lclRangeSum = d_lclRangeSum / l_lclSampleCount
            If s_lclYear <> "" Then
                CalculateControlLimtis(i_lclSampleSize, d_lclCpkSumXBar, d_lclRangeSum)
                InsertMonthlyCpk(s_lclMonth, s_lclYear, l_JobSerialNo, s_PartParaCode, d_lclCpkSumXBar, d_lclRangeSum, d_lclCpValue, d_lclCpkValue, d_lclPpValue, d_lclPpkValue, s_CalcMethod, i_lclSampleNoStart, i_lclSampleNoEnd, d_lclUCL, d_lclLCL, d_lclUCLr, d_lclLCLr)
            End If
        End If

        Exit Sub
L0:
        If Not reader Is Nothing AndAlso Not reader.IsClosed Then reader.Close()
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    'Calculates Cpk for last sample no
    Public Sub LastSampleNoCpkValue(ByVal i_SampleCount As Short, ByVal d_XDoubleBarSum As Double, ByVal d_RangeSum As Double, Optional ByRef i_CurrentRow As Short = 0, Optional ByRef s_ProcName As String = "", Optional ByVal d_StdDeviation As Double = 0.0#)
        Dim d_lclUpper, d_lclLower, d_lclSigma As Double
        Dim d_lclCpkRBar, d_lclCpkXDoubleBar As Double
        Dim d_lclUpperLimit, d_lclLowerLimit As Double

        Err.Clear()
        On Error GoTo L0
        d_lclCpkRBar = CDbl(0)
        d_lclCpkXDoubleBar = CDbl(0)
        d_lclUpperLimit = CDbl(0)
        d_lclLowerLimit = CDbl(0)
        ' The inspection flag is fixed to Y here, and both cases divide the totals by the sample
        ' count, giving X-double-bar and R-bar.
        s_lcl100PercentInsp = "Y"

        If i_SampleCount > 0 Then
            Select Case s_lcl100PercentInsp
                Case "N"
                    d_lclCpkXDoubleBar = d_XDoubleBarSum / (i_SampleCount)
                    d_lclCpkRBar = d_RangeSum / (i_SampleCount)

                Case "Y"
                    d_lclCpkRBar = d_RangeSum / (i_SampleCount)
                    d_lclCpkXDoubleBar = d_XDoubleBarSum / (i_SampleCount)
            End Select
            If i_SampleCount <> 0 Then
                ' SQRT takes the overall reading deviation as sigma; any other method uses R-bar
                ' over d2, which relies on FetchStatsConstants having loaded d2 beforehand, as
                ' CalculateLastSampleNo does. With R-bar 0.5 and d2 = 2.5, sigma is 0.2.
                If s_CalcMethod = "SQRT" Then
                    d_lclSigma = d_StdDeviation
                Else
                    d_lclSigma = d_lclCpkRBar / d_lclD2
                End If
            End If
            ' Cp needs both limits, so only the two-sided indicator B gets a value; L, U and
            ' others get 0, as does a zero sigma.
            If s_lclOneSidedIndicator = "B" Then
                If d_lclSigma <> 0 Then
                    d_lclLastCpValue = (d_lclUSL - d_lclLSL) / (6 * d_lclSigma)
                    d_lclLastCpValue = FormatNumber(d_lclLastCpValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                Else
                    d_lclLastCpValue = 0.0#
                End If
            Else
                d_lclLastCpValue = 0.0#
            End If
            ' Distances from the mean to each limit in units of three sigma. With LSL 9.5, USL
            ' 10.5, mean 10.1 and sigma 0.1, lower is 0.6/0.3 = 2 and upper is 0.4/0.3 ≈ 1.33,
            ' while Cp above is 1.0/0.6 ≈ 1.67. A zero sigma leaves both sides at 0.
            If d_lclSigma <> 0 Then
                d_lclLower = (d_lclCpkXDoubleBar - d_lclLSL) / (3 * d_lclSigma)
                d_lclLower = FormatNumber(d_lclLower, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclUpper = (d_lclUSL - d_lclCpkXDoubleBar) / (3 * d_lclSigma)
                d_lclUpper = FormatNumber(d_lclUpper, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
            ' Two-sided takes the smaller side, 1.33 in the example; L and U take their own side.
            ' Any other indicator leaves the Cpk field as it was, apart from the rounding below.
            Select Case s_lclOneSidedIndicator
                Case "B"
                    If d_lclLower < d_lclUpper Then
                        d_lclLastCpkValue = d_lclLower
                    Else
                        d_lclLastCpkValue = d_lclUpper
                    End If
                Case "L"
                    d_lclLastCpkValue = d_lclLower

                Case "U"
                    d_lclLastCpkValue = d_lclUpper
            End Select
            ' Each stored result is rounded to i_lclPrecisionInd decimal places.
            d_lclLastCpkValue = FormatNumber(d_lclLastCpkValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclSigma = FormatNumber(d_lclSigma, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            d_lclLastCpValue = 0.0#
            d_lclLastCpkValue = 0.0#
            d_lclSigma = 0.0#
        End If
        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    'Calculates Cp,Cpk values
    Public Sub CalculateCpkValue(ByVal i_SampleCount As Short, ByVal d_XDoubleBarSum As Double, ByVal d_RangeSum As Double, Optional ByRef i_CurrentRow As Short = 0, Optional ByRef s_ProcName As String = "", Optional ByVal d_StdDeviation As Double = 0.0#)

        Dim d_lclUpper, d_lclLower, d_lclSigma As Double
        Dim d_lclCpkRBar, d_lclCpkXDoubleBar As Double
        Dim d_lclUpperLimit, d_lclLowerLimit As Double

        Err.Clear()
        On Error GoTo L0

        d_lclCpkRBar = CDbl(0)
        d_lclCpkXDoubleBar = CDbl(0)
        d_lclUpperLimit = CDbl(0)
        d_lclLowerLimit = CDbl(0)

        ' Same steps as LastSampleNoCpkValue, but the results go to the current-period fields
        ' d_lclCpValue and d_lclCpkValue.
        s_lcl100PercentInsp = "Y"
        If i_SampleCount > 0 Then
            Select Case s_lcl100PercentInsp
                Case "N"
                    d_lclCpkXDoubleBar = d_XDoubleBarSum / (i_SampleCount)
                    d_lclCpkRBar = d_RangeSum / (i_SampleCount)

                Case "Y"
                    d_lclCpkRBar = d_RangeSum / (i_SampleCount)
                    d_lclCpkXDoubleBar = d_XDoubleBarSum / (i_SampleCount)
            End Select
            If i_SampleCount <> 0 Then
                If s_CalcMethod = "SQRT" Then
                    d_lclSigma = d_StdDeviation
                Else

                    ' Reloads the constants for the SampleSize value before dividing R-bar by d2,
                    ' so this routine does not depend on an earlier FetchStatsConstants call.
                    FetchStatsConstants(i_lclSampleSize)
                    d_lclSigma = d_lclCpkRBar / d_lclD2
                End If
            End If



            If s_lclOneSidedIndicator = "B" Then
                If d_lclSigma <> 0 Then
                    d_lclCpValue = (d_lclUSL - d_lclLSL) / (6 * d_lclSigma)
                    d_lclCpValue = FormatNumber(d_lclCpValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                Else
                    d_lclCpValue = 0.0#
                End If
            Else
                d_lclCpValue = 0.0#
            End If
            If d_lclSigma <> 0 Then
                d_lclLower = (d_lclCpkXDoubleBar - d_lclLSL) / (3 * d_lclSigma)
                d_lclLower = FormatNumber(d_lclLower, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclUpper = (d_lclUSL - d_lclCpkXDoubleBar) / (3 * d_lclSigma)
                d_lclUpper = FormatNumber(d_lclUpper, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
            ' Same selection as in LastSampleNoCpkValue; an indicator other than B, L or U keeps
            ' the previous Cpk.
            Select Case s_lclOneSidedIndicator
                Case "B"
                    If d_lclLower < d_lclUpper Then
                        d_lclCpkValue = d_lclLower
                    Else
                        d_lclCpkValue = d_lclUpper
                    End If
                Case "L"
                    d_lclCpkValue = d_lclLower

                Case "U"
                    d_lclCpkValue = d_lclUpper
            End Select
            d_lclCpValue = FormatNumber(d_lclCpValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclCpkValue = FormatNumber(d_lclCpkValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclSigma = FormatNumber(d_lclSigma, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            d_lclCpValue = 0.0#
            d_lclCpkValue = 0.0#
            d_lclSigma = 0.0#
        End If
        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
    ''' <summary>
    ''' Pp and Ppk for current data, stored in the Last fields; sigma is the overall deviation
    ''' passed in, never R-bar over d2, and Pp needs both limits, so only indicator B gets a value.
    ''' For LSL 9.5, USL 10.5, mean 10.1 and deviation 0.125: Pp = 1/0.75 ≈ 1.33, lower 0.6/0.375 =
    ''' 1.6, upper 0.4/0.375 ≈ 1.07, so Ppk ≈ 1.07.
    ''' </summary>
    Public Sub LastSampleNoPpkValue(ByVal i_SampleCount As Short, ByVal d_XDoubleBarSum As Double, ByVal d_StandardDeviation As Double, Optional ByRef i_CurrentRow As Short = 0)
        'Calculates Ppk,Pp values for Current Sample No
        Dim d_lclUpper, d_lclLower, d_lclSigma As Double

        Dim d_lclCpkRBar, d_lclCpkXDoubleBar As Double


        Err.Clear()
        On Error GoTo L0

        d_lclCpkRBar = CDbl(0)
        d_lclCpkXDoubleBar = CDbl(0)

        d_lclLower = CDbl(0)
        d_lclUpper = CDbl(0)

        If i_SampleCount > 0 Then
            d_lclCpkXDoubleBar = d_XDoubleBarSum / (i_SampleCount)

            'Pp
            If s_lclOneSidedIndicator = "B" Then
                If d_StandardDeviation <> 0 Then
                    d_lclLastPpValue = (d_lclUSL - d_lclLSL) / (6 * d_StandardDeviation)
                    d_lclLastPpValue = FormatNumber(d_lclLastPpValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                Else
                    d_lclLastPpValue = 0.0#
                End If
            Else
                d_lclLastPpValue = 0.0#
            End If
            'Ppk
            If d_StandardDeviation <> 0 Then
                ' A zero deviation leaves both sides at 0, so Ppk becomes 0 for B, L and U alike.
                d_lclLower = (d_lclCpkXDoubleBar - d_lclLSL) / (3 * d_StandardDeviation)
                d_lclLower = FormatNumber(d_lclLower, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclUpper = (d_lclUSL - d_lclCpkXDoubleBar) / (3 * d_StandardDeviation)
                d_lclUpper = FormatNumber(d_lclUpper, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
            Select Case s_lclOneSidedIndicator
                Case "B"
                    If d_lclLower < d_lclUpper Then
                        d_lclLastPpkValue = d_lclLower
                    Else
                        d_lclLastPpkValue = d_lclUpper
                    End If

                Case "L"
                    d_lclLastPpkValue = d_lclLower

                Case "U"
                    d_lclLastPpkValue = d_lclUpper
            End Select
            d_lclLastPpkValue = FormatNumber(d_lclLastPpkValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            d_lclLastPpValue = FormatNumber(d_lclLastPpValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

        Else
            d_lclLastPpValue = CDbl(0)
            d_lclLastPpkValue = CDbl(0)
        End If

        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Same as LastSampleNoPpkValue, but fills the current-period Pp and Ppk fields that
    ''' UpdateCpkPpkValues and InsertMonthlyCpk store; an indicator other than B, L or U keeps the
    ''' previous Ppk.
    ''' </summary>
    Public Sub CalculatePpkValue(ByVal i_SampleCount As Short, ByVal d_XDoubleBarSum As Double, ByVal d_StandardDeviation As Double, Optional ByRef i_CurrentRow As Short = 0)
        'Calculates Ppk,Pp values for whole of Cp,Cpk
        Dim d_lclUpper, d_lclLower, d_lclSigma As Double

        Dim d_lclCpkRBar, d_lclCpkXDoubleBar As Double


        Err.Clear()
        On Error GoTo L0

        d_lclCpkRBar = CDbl(0)
        d_lclCpkXDoubleBar = CDbl(0)

        d_lclLower = CDbl(0)
        d_lclUpper = CDbl(0)

        If i_SampleCount > 0 Then
            d_lclCpkXDoubleBar = d_XDoubleBarSum / (i_SampleCount)

            'Pp
            If s_lclOneSidedIndicator = "B" Then
                If d_StandardDeviation <> 0 Then
                    d_lclPpValue = (d_lclUSL - d_lclLSL) / (6 * d_StandardDeviation)
                    d_lclPpValue = FormatNumber(d_lclPpValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                Else
                    d_lclPpValue = 0.0#
                End If
            Else
                d_lclPpValue = 0.0#
            End If
            'Ppk
            If d_StandardDeviation <> 0 Then
                d_lclLower = (d_lclCpkXDoubleBar - d_lclLSL) / (3 * d_StandardDeviation)
                d_lclLower = FormatNumber(d_lclLower, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclUpper = (d_lclUSL - d_lclCpkXDoubleBar) / (3 * d_StandardDeviation)
                d_lclUpper = FormatNumber(d_lclUpper, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
            Select Case s_lclOneSidedIndicator
                Case "B"
                    If d_lclLower < d_lclUpper Then
                        d_lclPpkValue = d_lclLower
                    Else
                        d_lclPpkValue = d_lclUpper
                    End If

                Case "L"
                    d_lclPpkValue = d_lclLower

                Case "U"
                    d_lclPpkValue = d_lclUpper
            End Select

            d_lclPpkValue = FormatNumber(d_lclPpkValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclPpValue = FormatNumber(d_lclPpValue, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            d_lclPpValue = CDbl(0)
            d_lclPpkValue = CDbl(0)
        End If


        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Returns a Short array whose elements 0 and 1 are the first and last valid SampleNo inside a
    ''' month window, and records the last in i_lclMaxSampleNo. The window comes from
    ''' s_lclStartMonth and s_lclEndMonth, set by CalculateLastSampleNo, adjusted by the flags and
    ''' globals. With no matching samples both elements are 0.
    ''' </summary>
    Public Function SampleStartEnd(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String, ByRef i_CpkLastSample As Short, ByVal b_ForCurrentData As Boolean, ByVal b_MonthlyCPkCal As Boolean, Optional ByVal b_ZendatorDateCal As Boolean = False) As Short()
        'b_MonthlyCPkCal if true then Sample no range is calculate for the selected month else whole range of month in the Monthly Cpk hdr table
        'if b_ZendatorDateCal Then then log book date from and to date selected by user for cpk range is directly used not derived other wise all samples for the month are used including others
        Dim s_lclSQLStr As String
        Dim ds_lclRetValue As New DataSet
        Dim s_lclMonthYearStart As String
        Dim s_lclMonthYearEnd As String
        Dim i_lclCountSamples As Integer
        Dim i_lclSampleNoStart, i_lclSampleNoEnd As Short

        Dim s_lclArrStartEnd(2) As Short

        s_lclSQLStr = ""
        s_lclMonthYearStart = ""
        s_lclMonthYearEnd = ""
        i_lclSampleNoStart = 0
        i_lclSampleNoEnd = 0
        i_lclCountSamples = 0
        Err.Clear()
        On Error GoTo L0

        ' Get the Start Month
        'Changed for Zendator "Last Horizon"

        If b_ZendatorDateCal = False Then
            ' A start month of three characters or fewer falls back to the end month, making a
            ' one-month window.
            If s_lclStartMonth.Length > 3 Then
                s_lclMonthYearStart = VB6.Format(s_lclStartMonth, "MMM-yyyy")
            Else
                s_lclMonthYearStart = VB6.Format(s_lclEndMonth, "MMM-yyyy")
            End If
            s_lclMonthYearEnd = VB6.Format(s_lclEndMonth, "MMM-yyyy")

            If b_MonthlyCPkCal = False Then
                ' For past data with last-month data on, the window starts one month before the
                ' end month.
                If g_LastMonthDataFlag And b_ForCurrentData = False Then
                    s_lclMonthYearStart = DateAdd("M", -1, s_lclMonthYearEnd)
                End If
                ' From frmGlobalJobs the window becomes a single month, the one before the
                ' revision month that GetMonthYearFromRevForToDate finds for the sample set
                ' through SampleForDeletion; an empty answer keeps the end month.
                If gblActiveForm = "frmGlobalJobs" Then
                    s_lclMonthYearEnd = GetMonthYearFromRevForToDate(l_JobSerialNo, s_PartParaCode, i_lclSampleForDelete)
                    If s_lclMonthYearEnd <> "" Then
                        s_lclMonthYearEnd = DateAdd("M", -1, s_lclMonthYearEnd)
                        s_lclMonthYearStart = s_lclMonthYearEnd
                    Else
                        s_lclMonthYearEnd = VB6.Format(s_lclEndMonth, "MMM-yyyy")
                    End If
                End If
            End If
        Else
            s_lclMonthYearStart = s_lclStartMonth
            s_lclMonthYearEnd = s_lclEndMonth
        End If

        '  Get the Maximum Samplenumber for that month
        s_lclSQLStr = " Select SampleNo" _
                      & " from JobSample JS" _
                      & " where  JS.PartParaCode = '" & SqlText(s_PartParaCode) & "' "
        s_lclSQLStr = s_lclSQLStr & " and  JS.JobSerialNo = " & l_JobSerialNo & " And " _
                                  & " (JS.HomogenizationInd Is Null Or  Js.HomogenizationInd='N') "
        ' If b_MonthlyCpkCal false and g_LastMonthDataFLag is true then in fn clsCommon.SampleStartEnd . change from and to date value 1 month
        If b_ZendatorDateCal = False Then
            ' Equal start and end months match one calendar month by Month and Year; when both are
            ' empty no date filter is added and all valid samples count.
            If s_lclMonthYearStart <> "" And s_lclMonthYearEnd <> "" And s_lclMonthYearStart = s_lclMonthYearEnd Then
                s_lclSQLStr = s_lclSQLStr & " And Month(SampleDate) = '" & Month(s_lclMonthYearStart) & "'"
                s_lclSQLStr = s_lclSQLStr & " And Year(SampleDate) = '" & Year(s_lclMonthYearStart) & "'"
            Else
                If s_lclMonthYearStart <> s_lclMonthYearEnd Then
                    s_lclMonthYearStart = s_lclMonthYearStart
                    s_lclSQLStr = s_lclSQLStr & " And SampleDate >= " & ChangeDateFormat(s_lclMonthYearStart) & ""
                    ' Past data stops before the end month's date. Current data instead runs
                    ' through the last day of the end month.
                    If b_ForCurrentData = False Then
                        s_lclSQLStr = s_lclSQLStr & " And SampleDate < " & ChangeDateFormat(s_lclMonthYearEnd) & " "
                    Else
                        s_lclSQLStr = s_lclSQLStr & " And (Year(SampleDate) < " & Year(s_lclMonthYearEnd) & " Or (Year(SampleDate) = " & Year(s_lclMonthYearEnd) & " "
                        s_lclSQLStr = s_lclSQLStr & " And  Month(SampleDate) <= " & Month(s_lclMonthYearEnd) & ")) "
                    End If
                End If
            End If
        Else
            ' With b_ZendatorDateCal the chosen dates bound the range inclusively. For the monthly
            ' calculation only the end month's samples are used.
            If b_MonthlyCPkCal = False Then
                s_lclSQLStr = s_lclSQLStr & " And SampleDate >= " & ChangeDateFormat(s_lclMonthYearStart) & ""
                s_lclSQLStr = s_lclSQLStr & " And SampleDate <= " & ChangeDateFormat(s_lclMonthYearEnd) & ""
            Else
                s_lclSQLStr = s_lclSQLStr & " And  Month(SampleDate) = " & Month(s_lclMonthYearEnd) & " "
                s_lclSQLStr = s_lclSQLStr & " And  Year(SampleDate) = " & Year(s_lclMonthYearEnd) & " "
            End If
        End If

        s_lclSQLStr = s_lclSQLStr & "order by SampleNo"
        ds_lclRetValue = DataSetReturn(s_lclSQLStr)

        ' Rows come sorted by SampleNo, so the last row gives the end and the first row the start;
        ' the comparison with i_CpkLastSample picks the first row in both cases.
        If ds_lclRetValue.Tables(0).Rows.Count > 0 Then
            i_lclCountSamples = ds_lclRetValue.Tables(0).Rows.Count - 1
            ' CShort fails for a SampleNo beyond the Short range, which sends control to L0, and
            ' the function then returns Nothing.
            i_lclSampleNoEnd = CShort(ds_lclRetValue.Tables(0).Rows(i_lclCountSamples).Item("SampleNo"))

            If ds_lclRetValue.Tables(0).Rows.Count >= i_CpkLastSample Then
                i_lclSampleNoStart = CShort(ds_lclRetValue.Tables(0).Rows(0).Item("SampleNo"))
            Else
                i_lclSampleNoStart = CShort(ds_lclRetValue.Tables(0).Rows(0).Item("SampleNo"))
            End If
        End If

        ' Element 2 of the three-element array stays 0; CalculateLastSampleNo reads only elements
        ' 0 and 1.
        s_lclArrStartEnd(0) = i_lclSampleNoStart
        s_lclArrStartEnd(1) = i_lclSampleNoEnd
        i_lclMaxSampleNo = i_lclSampleNoEnd
        SampleStartEnd = CType(VB6.CopyArray(s_lclArrStartEnd), Short())
        ds_lclRetValue.Clear()
        Exit Function
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ' Gets the Std Devation for a range of Sample Nos
    Private Function StdDeviationForLastSampleNo(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String, ByVal i_SampleNoStart As Short, ByVal i_SampleNoEnd As Short) As Double
        Dim s_lclStdDeviationSQLStr As String
        Dim i_lclCounter As Integer
        Dim ds_lclStdDeviation As New DataSet
        Dim d_lclGroupOFReading() As Double
        Dim i_lclValidCount As Integer = 0
        s_lclStdDeviationSQLStr = ""
        i_lclCounter = 0

        Err.Clear()
        On Error GoTo L0

        StdDeviationForLastSampleNo = 0.0#

        ' Reads individual readings joined to their samples, skipping homogenized readings,
        ' ordered by sample and reading serial number.
        s_lclStdDeviationSQLStr = " Select JR.Reading, JR.ReadingSerialNo from JobReading JR, JobSample JS where JR.JobSerialNo= " & l_JobSerialNo _
                                & " and  JR.PartParaCode= '" & SqlText(s_PartParaCode) _
                                & "' and JR.JobSerialNo = JS.JobSerialNo and JR.PartParaCode = JS.PartParaCode and  JR.sampleno = JS.SampleNo" _
                                & " and (JR.HomogenizationInd is null or JR.HomogenizationInd = 'N') and  (JR.SampleNo>=" & i_SampleNoStart _
                                & " and JR.SampleNo<=" & i_SampleNoEnd & ") order by JR.SampleNo, JR.ReadingSerialNo"

        ds_lclStdDeviation = DataSetReturn(s_lclStdDeviationSQLStr)

        ' Sized to the row count plus one; only the first i_lclValidCount slots are filled and
        ' that count is passed on, so null readings are dropped rather than counted as zero.
        ReDim Preserve d_lclGroupOFReading(ds_lclStdDeviation.Tables(0).Rows.Count)
        If ds_lclStdDeviation.Tables(0).Rows.Count > 0 Then
            For i_lclCounter = 0 To ds_lclStdDeviation.Tables(0).Rows.Count - 1
                If Not IsDBNull(ds_lclStdDeviation.Tables(0).Rows(i_lclCounter).Item("Reading")) Then
                    d_lclGroupOFReading(i_lclValidCount) = ds_lclStdDeviation.Tables(0).Rows(i_lclCounter).Item("Reading")
                    i_lclValidCount = i_lclValidCount + 1
                End If
            Next
        End If
        StdDeviationForLastSampleNo = cPQMS.StandardDeviation(d_lclGroupOFReading, i_lclValidCount)
        ds_lclStdDeviation.Clear()
        Exit Function

L0:
        DisplayError(Err.Number, Err.Description, "", "")

    End Function
    ''' <summary>
    ''' Inserts one MonthlyCpk row with values in table column order, since the statement names no
    ''' columns; reordering the table's columns or these values would put data in the wrong columns.
    ''' s_Year and the numbers are placed unquoted, so s_Year must be numeric text.
    ''' </summary>
    Private Sub InsertMonthlyCpk(ByVal s_Month As String, ByVal s_Year As String, ByVal l_JobSerialNo As String, ByVal s_PartParacode As String, ByVal d_XDBar As Double, ByVal d_RBar As Double, ByVal d_Cp As Double, ByVal d_Cpk As Double, ByVal d_Pp As Double, ByVal d_Ppk As Double, ByVal s_CpkCalcFlag As String, ByVal i_FromSample As Integer, ByVal i_ToSample As Integer, ByVal d_UCL As Double, ByVal d_LCL As Double, ByVal d_UCLr As Double, ByVal d_LCLr As Double)

        Dim s_lclInsertSQLstr As String
        Dim i_lclCounter As Integer
        Dim ds_lclStdDeviation As New DataSet
        s_lclInsertSQLstr = ""
        i_lclCounter = 0

        Err.Clear()
        On Error GoTo L0

        s_lclInsertSQLstr = "Insert Into MonthlyCpk Values ('" & SqlText(s_Month) & "'," & s_Year & "," & l_JobSerialNo & ",'" & SqlText(s_PartParacode) & "'," & d_XDBar & ","
        s_lclInsertSQLstr = s_lclInsertSQLstr & " " & d_RBar & ", " & d_Cp & ", " & d_Cpk & "," & d_Pp & "," & d_Ppk & ", "
        s_lclInsertSQLstr = s_lclInsertSQLstr & " '" & SqlText(s_CpkCalcFlag) & "'," & i_FromSample & " ,  " & i_ToSample & ","
        s_lclInsertSQLstr = s_lclInsertSQLstr & " " & d_UCL & "," & d_LCL & "," & d_UCLr & "," & d_LCLr & ")"

        ExecuteNonQueryForDML(s_lclInsertSQLstr)

        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
#End Region
#Region "Current Cp,Cpk,Pp,Ppk for prev month for monthly calculation for demo ixtevia"
    ''' <summary>
    ''' Indicator read by every Cp, Cpk, Pp and Ppk routine: B for both limits, L for lower only, U
    ''' for upper only.
    ''' </summary>
    Public Property OneSideInd() As String
        Get
            OneSideInd = s_lclOneSidedIndicator
        End Get
        Set(ByVal Value As String)
            s_lclOneSidedIndicator = Value
        End Set
    End Property
    ''' <summary>
    ''' Lets a caller set d2 directly; any later FetchStatsConstants call that finds a
    ''' StatsConstants row overwrites it.
    ''' </summary>
    Public Property D2() As Double
        Get
            D2 = d_lclD2
        End Get
        Set(ByVal Value As Double)
            d_lclD2 = Value
        End Set
    End Property
    ''' <summary>
    ''' CalNUpdateControlLimitForMonths sets this to the X-double-bar of its range; RangeBar gets
    ''' the matching R-bar.
    ''' </summary>
    Public Property XDBar() As Double
        Get
            XDBar = d_lclXDoubleBar
        End Get
        Set(ByVal Value As Double)
            d_lclXDoubleBar = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads the Cp computed for current data by LastSampleNoCpkValue, or copied from the current
    ''' Cp when CalculateLastSampleNo finds no work.
    ''' </summary>
    Public ReadOnly Property LastCpValue() As Double
        Get
            'Get the Cp value for Prevoius Month. 
            Err.Clear()
            On Error GoTo L0
            LastCpValue = d_lclLastCpValue

            Exit Property
L0:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    Public ReadOnly Property LastCpkValue() As Double
        Get
            'Get the Cpk value for Prevoius Month. 
            Err.Clear()
            On Error GoTo L0
            LastCpkValue = d_lclLastCpkValue

            Exit Property
L0:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    Public ReadOnly Property LastPpValue() As Double
        Get
            'Get the Pp value for Prevoius Month. 
            Err.Clear()
            On Error GoTo L0
            LastPpValue = d_lclLastPpValue

            Exit Property
L0:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    Public ReadOnly Property LastPpkValue() As Double
        Get
            'Get the Ppk value for Prevoius Month. 
            Err.Clear()
            On Error GoTo L0
            LastPpkValue = d_lclLastPpkValue

            Exit Property
L0:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    ''' <summary>
    ''' Decimal places for the rounding in the Cpk, Ppk and control-limit code;
    ''' CalNUpdateControlLimitForMonths uses its own i_PrecisionInd argument instead.
    ''' </summary>
    Public Property PrecisionInd() As Integer
        Get
            PrecisionInd = i_lclPrecisionInd
        End Get
        Set(ByVal Value As Integer)
            i_lclPrecisionInd = Value
        End Set
    End Property
    Public Property RangeBar() As Double
        Get
            RangeBar = d_lclRangeBar
        End Get
        Set(ByVal Value As Double)
            d_lclRangeBar = Value
        End Set
    End Property
    ''' <summary>
    ''' SQRT makes the Cpk routines use the overall reading deviation as sigma; any other value uses
    ''' R-bar over d2. The text is also stored in MonthlyCpk.
    ''' </summary>
    Public Property CalculationMethod() As String
        Get
            CalculationMethod = s_CalcMethod
        End Get
        Set(ByVal Value As String)
            s_CalcMethod = Value
        End Set
    End Property
#End Region
#Region "Sigma limits"
    ''' <summary>
    ''' Sigma-chart limits, set only by CalNUpdateControlLimitForMonths.
    ''' </summary>
    Public ReadOnly Property UCLs() As Double
        Get
            UCLs = d_lclUCLs
        End Get
    End Property
    Public ReadOnly Property LCLs() As Double
        Get
            LCLs = d_lclLCLs
        End Get
    End Property
#End Region
    Public ReadOnly Property LCLr() As Double
        Get
            LCLr = d_lclLCLr
        End Get
    End Property
    Public ReadOnly Property UCLr() As Double
        Get
            UCLr = d_lclUCLr
        End Get
    End Property
    Public ReadOnly Property LCL() As Double
        Get
            LCL = d_lclLCL
        End Get
    End Property
    Public ReadOnly Property UCL() As Double
        Get
            UCL = d_lclUCL
        End Get
    End Property
    Public ReadOnly Property UCLxS() As Double
        Get
            UCLxS = d_lclUCLxS
        End Get
    End Property
    Public ReadOnly Property LCLxS() As Double
        Get
            LCLxS = d_lclLCLxS
        End Get
    End Property

#Region "Calculations for control limits"
    ''' <summary>
    ''' X-bar and range limits from per-sample averages, with A2, D3 and D4 reloaded for
    ''' i_SampleSize: UCL and LCL are d_XBar ± A2 × d_RBar, UCLr is D4 × d_RBar and LCLr is D3 ×
    ''' d_RBar, each rounded. For 10.2 and 0.5 with A2 0.6, D4 2.0 and D3 0 this gives 10.5, 9.9,
    ''' 1.0 and 0.
    ''' </summary>
    Private Sub CalculateControlLimtis(ByVal i_SampleSize As Integer, ByVal d_XBar As Double, ByVal d_RBar As Double)

        FetchStatsConstants(i_SampleSize)

        d_lclUCL = d_XBar + (d_lclA2 * d_RBar)
        d_lclUCL = FormatNumber(d_lclUCL, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

        d_lclLCL = d_XBar - (d_lclA2 * d_RBar)
        d_lclLCL = FormatNumber(d_lclLCL, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

        d_lclUCLr = d_lclD4 * d_RBar
        d_lclUCLr = FormatNumber(d_lclUCLr, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

        d_lclLCLr = d_lclD3 * d_RBar
        d_lclLCLr = FormatNumber(d_lclLCLr, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

    End Sub
    ''' <summary>
    ''' Loads the chart constants for one sample size from StatsConstants into the class fields;
    ''' only the first matching row is read.
    ''' </summary>
    Private Sub FetchStatsConstants(ByVal i_SampleSize As Integer)
        Dim ds_lclStats As New DataSet
        Dim s_lclSQLStr As String

        Err.Clear()
        On Error GoTo L0
        s_lclSQLStr = ""

        s_lclSQLStr = " Select A2, D3, D4, D2, B3, B4, E2,a3,a2median from StatsConstants " _
                    & " where SampleSize = " & i_SampleSize & ""

        ds_lclStats = DataSetReturn(s_lclSQLStr)

        ' With no row for this size every constant keeps its earlier value, which may belong to
        ' another sample size.
        If ds_lclStats.Tables(0).Rows.Count > 0 Then
            ' A null or zero column becomes 0; OrElse keeps CDbl from running on a null.
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("A2")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("A2")) = 0 Then
                d_lclA2 = 0.0#
            Else
                d_lclA2 = ds_lclStats.Tables(0).Rows(0).Item("A2")
            End If
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("D3")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("D3")) = 0 Then
                d_lclD3 = 0.0#
            Else
                d_lclD3 = ds_lclStats.Tables(0).Rows(0).Item("D3")
            End If
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("D4")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("D4")) = 0 Then
                d_lclD4 = 0.0#
            Else
                d_lclD4 = ds_lclStats.Tables(0).Rows(0).Item("D4")
            End If
            'D2 is used for the Cpk calculation
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("D2")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("D2")) = 0 Then
                d_lclD2 = 0.0#
            Else
                d_lclD2 = ds_lclStats.Tables(0).Rows(0).Item("D2")
            End If
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("B3")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("B3")) = 0 Then
                d_lclB3 = 0.0#
            Else
                d_lclB3 = ds_lclStats.Tables(0).Rows(0).Item("B3")
            End If
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("B4")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("B4")) = 0 Then
                d_lclB4 = 0.0#
            Else
                d_lclB4 = ds_lclStats.Tables(0).Rows(0).Item("B4")
            End If
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("E2")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("E2")) = 0 Then
                d_lclE2 = 0.0#
            Else
                d_lclE2 = ds_lclStats.Tables(0).Rows(0).Item("E2")
            End If
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("a2median")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("a2median")) = 0 Then
                s_lclA2Median = 0.0#
            Else
                s_lclA2Median = ds_lclStats.Tables(0).Rows(0).Item("a2median")
            End If
            If IsDBNull(ds_lclStats.Tables(0).Rows(0).Item("A3")) OrElse CDbl(ds_lclStats.Tables(0).Rows(0).Item("A3")) = 0 Then
                s_lclA3 = 0.0#
            Else
                s_lclA3 = ds_lclStats.Tables(0).Rows(0).Item("A3")
            End If
        End If
        ds_lclStats.Clear()

        Exit Sub
L0:
        DisplayError(Err.Number, Err.Description, "ClsCalculateControlLimitCpk", "FetchStatsConstants()")

    End Sub
#End Region
    ''' <summary>
    ''' Sample size for the StatsConstants lookups in CalculateLastSampleNo and CalculateCpkValue;
    ''' it must be set before those run.
    ''' </summary>
    Public WriteOnly Property SampleSize() As Integer
        Set(ByVal Value As Integer)
            i_lclSampleSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns FromSample and ToSample, as text, of the revision of this job and parameter whose
    ''' range contains l_SampleDeleted; only the first matching row is used, and both elements stay
    ''' Nothing when none matches.
    ''' </summary>
    Public Function GetFromToSampleForDeletion(ByVal l_JobSrNo As Long, ByVal s_PartParaCode As String, ByVal l_SampleDeleted As Long) As String()
        Dim s_lclSQLStr As String
        Dim ds_lclRetValue As DataSet
        Dim s_lclArrCtrlSampleNo() As String
        Err.Clear()

        On Error GoTo L0
        s_lclSQLStr = ""
        s_lclSQLStr = " Select FromSample,ToSample from ControlLimitsRevision Where JobSerialNo = " & l_JobSrNo & ""
        s_lclSQLStr = s_lclSQLStr & " And PartParaCode = '" & SqlText(s_PartParaCode) & "' And " _
                                  & " " & l_SampleDeleted & " Between FromSample And ToSample"

        ds_lclRetValue = DataSetReturn(s_lclSQLStr)

        ReDim s_lclArrCtrlSampleNo(1)

        If ds_lclRetValue.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(ds_lclRetValue.Tables(0).Rows(0).Item("FromSample").ToString) Then
                s_lclArrCtrlSampleNo(0) = ds_lclRetValue.Tables(0).Rows(0).Item("FromSample").ToString
            End If
            If Not IsDBNull(ds_lclRetValue.Tables(0).Rows(0).Item("ToSample").ToString) Then
                s_lclArrCtrlSampleNo(1) = ds_lclRetValue.Tables(0).Rows(0).Item("ToSample").ToString
            Else
                s_lclArrCtrlSampleNo(1) = ds_lclRetValue.Tables(0).Rows(0).Item("FromSample").ToString
            End If
        End If
        ds_lclRetValue.Dispose()

        Return s_lclArrCtrlSampleNo
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Month and year, joined by a hyphen, of the revision with the highest FromSample for this job
    ''' and parameter; empty when none exists.
    ''' </summary>
    Public Function MonthYearForCalc(ByVal l_JobSerialNo As Long, ByVal s_PartParaCode As String) As String
        Dim s_lclSQLStr As String
        Dim ds_lclRetValue As DataSet
        Dim s_lclMonthYear As String

        s_lclSQLStr = ""
        s_lclMonthYear = ""

        Err.Clear()

        On Error GoTo L0
        s_lclSQLStr = " Select Month,Year from ControlLimitsRevision Where JobSerialNo = " & l_JobSerialNo & ""
        s_lclSQLStr = s_lclSQLStr & " And PartParaCode = '" & SqlText(s_PartParaCode) & "'"
        s_lclSQLStr = s_lclSQLStr & " Order by FromSample Desc"

        ds_lclRetValue = DataSetReturn(s_lclSQLStr)

        If ds_lclRetValue.Tables(0).Rows.Count > 0 Then
            s_lclMonthYear = ds_lclRetValue.Tables(0).Rows(0).Item("Month").ToString()
            s_lclMonthYear = s_lclMonthYear & "-" & ds_lclRetValue.Tables(0).Rows(0).Item("Year").ToString()

        End If
        ds_lclRetValue.Dispose()

        Return s_lclMonthYear
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Returns the month-year of the latest revision starting at or before i_SampleNo, or empty
    ''' when that is also the revision holding the job's highest SampleNo. SampleStartEnd steps the
    ''' answer back one month, so it yields a month only when the sample lies in an earlier revision
    ''' than the newest sample.
    ''' </summary>
    Public Function GetMonthYearFromRevForToDate(ByVal l_Jobserialno As Long, ByVal s_ParaCode As String, ByVal i_SampleNo As Integer) As String
        Err.Clear()
        On Error GoTo L0
        Dim s_lclSQLStr As String = ""
        Dim s_lclGetMonthYearFromRev As String = ""
        Dim s_lclGetMonthYearFromSample As String = ""
        Dim ds0_lclNewFunc As DataSet
        Dim i_lclMaxSampleNo As Integer = 0

        'Get the Month Year value with From and to sample range
        s_lclSQLStr = "Select Month, Year From ControlLimitsRevision Where JobSerialNo =" & l_Jobserialno & ""
        s_lclSQLStr = s_lclSQLStr & " And PartParaCode = '" & SqlText(s_ParaCode) & "' "
        s_lclSQLStr = s_lclSQLStr & " And FromSample <= " & i_SampleNo & " Order by FromSample Desc "

        ds0_lclNewFunc = DataSetReturn(s_lclSQLStr)

        If ds0_lclNewFunc.Tables(0).Rows.Count > 0 Then
            s_lclGetMonthYearFromRev = ds0_lclNewFunc.Tables(0).Rows(0).Item("Month").ToString() & "-" & ds0_lclNewFunc.Tables(0).Rows(0).Item("Year").ToString()
        End If
        ds0_lclNewFunc.Dispose()

        'For the test 3 &4, which sampleNo is being deleted,for that the year/month is getting derived.
        'Get the Max SampleNo in the month before the deleted sample. 
        s_lclSQLStr = "Select Max(SampleNo) SampleNo From JobSample" _
                    & " Where JobSerialNo =" & l_Jobserialno & ""
        ' The highest SampleNo here ignores HomogenizationInd, unlike the sample counts elsewhere
        ' in the class.
        s_lclSQLStr = s_lclSQLStr & " And PartParaCode = '" & SqlText(s_ParaCode) & "' "
        s_lclSQLStr = s_lclSQLStr & " Order by SampleNo Desc "

        ds0_lclNewFunc = DataSetReturn(s_lclSQLStr)

        If ds0_lclNewFunc.Tables(0).Rows.Count > 0 Then
            i_lclMaxSampleNo = ds0_lclNewFunc.Tables(0).Rows(0).Item("SampleNo").ToString()
        End If
        ds0_lclNewFunc.Dispose()

        'TO get the Current date for the sample and find the lesser date month year value.
        s_lclSQLStr = "Select Month, Year From ControlLimitsRevision Where JobSerialNo =" & l_Jobserialno & ""
        s_lclSQLStr = s_lclSQLStr & " And PartParaCode = '" & SqlText(s_ParaCode) & "' "
        ' If the highest sample falls inside no revision range, this month-year stays empty and
        ' the comparison below returns the first month-year unchanged, unless that is empty too.
        s_lclSQLStr = s_lclSQLStr & " And " & i_lclMaxSampleNo & " Between FromSample And ToSample "

        ds0_lclNewFunc = DataSetReturn(s_lclSQLStr)

        If ds0_lclNewFunc.Tables(0).Rows.Count > 0 Then
            s_lclGetMonthYearFromSample = ds0_lclNewFunc.Tables(0).Rows(0).Item("Month").ToString() & "-" & ds0_lclNewFunc.Tables(0).Rows(0).Item("Year").ToString()

        End If
        ds0_lclNewFunc.Dispose()

        ' For example, when both lookups name the same revision month, the sample belongs to the
        ' newest revision and the function returns empty.
        If s_lclGetMonthYearFromRev = s_lclGetMonthYearFromSample Then
            s_lclGetMonthYearFromRev = ""
        End If

        Return s_lclGetMonthYearFromRev
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Highest SampleNo from the latest SampleStartEnd call, 0 when it found none.
    ''' </summary>
    Public ReadOnly Property GetMaxSampleNo() As Integer
        Get
            GetMaxSampleNo = (i_lclMaxSampleNo)
        End Get

    End Property

    ''' <summary>
    ''' Sample whose revision month SampleStartEnd looks up when gblActiveForm is frmGlobalJobs.
    ''' </summary>
    Public WriteOnly Property SampleForDeletion() As Integer
        Set(ByVal Value As Integer)
            i_lclSampleForDelete = Value
        End Set
    End Property
    ''' <summary>
    ''' True when the revision containing i_SampleNo has a null Cp; False when it has a Cp, and also
    ''' when no revision contains the sample or an error occurs, since the result is then never
    ''' assigned.
    ''' </summary>
    Private Function UpdateCpkFlag(ByVal l_Jobserialno As Long, ByVal s_ParaCode As String, ByVal i_SampleNo As Integer) As Boolean
        Err.Clear()
        On Error GoTo L0
        Dim s_lclSQLStr As String = ""
        Dim ds0_lclNewFunc As DataSet

        s_lclSQLStr = "Select Cp From ControlLimitsRevision Where JobSerialNo =" & l_Jobserialno & ""
        s_lclSQLStr = s_lclSQLStr & " And PartParaCode = '" & SqlText(s_ParaCode) & "' "
        s_lclSQLStr = s_lclSQLStr & " And " & i_SampleNo & " Between FromSample And ToSample "

        ds0_lclNewFunc = DataSetReturn(s_lclSQLStr)

        If ds0_lclNewFunc.Tables(0).Rows.Count > 0 Then
            If IsDBNull(ds0_lclNewFunc.Tables(0).Rows(0).Item("Cp")) Then
                UpdateCpkFlag = True
            Else
                UpdateCpkFlag = False
            End If
        End If

        Exit Function
L0:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function
    ''' <summary>
    ''' Reading date used by GetFromSampleNo as the base for the previous-month search; an empty or
    ''' unset value means today.
    ''' </summary>
    Public WriteOnly Property DataCollectionReadingDate() As String
        Set(ByVal Value As String)
            s_lclDataCollectionRadingDate = Value
        End Set
    End Property

End Class
