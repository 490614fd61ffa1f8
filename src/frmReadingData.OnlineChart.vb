' Calculates the statistics behind the reading form's online chart. It loads the current
' parameter's specification and control limits and queries the minimum and maximum reading of the
' current sample. It recalculates X-bar/R and X-bar/S control limits and derives the Pp/Ppk and
' Cp/Cpk capability indices. The methods return nothing. They read and write shared form fields
' such as l_lclSampleCount, i_lclPrecisionInd and the d_lcl averages and constants, so callers
' must fill those fields before calling. Errors jump to DisplayError, and any fields assigned
' before the failure keep their new values.
#Region "   Option Statements"

Option Strict Off
Option Explicit On

#End Region

Imports System.Data
Imports ADODB
#Region " Imports statements  "

Imports Microsoft.VisualBasic.Compatibility


#End Region

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

#Region " Declaration of Variables "


#End Region
#Region "   Function Definitions"


    ''' <summary>
    ''' Copies the spec limits (LSL/USL) and X-bar control limits (LCL/UCL) of the job and parameter
    ''' selected by i_lcljobIndex and i_lclParaIndex into the form fields that the capability
    ''' methods below read.
    ''' </summary>
    Private Sub UpdateOnlineChart()
        On Error GoTo ErrPart


        Dim i_counter As Short
        Dim i_CurrentIndex As Short
        Dim d_CurrentX As Double
        Dim d_CurrentR As Double
        Dim d_PlotBarX As Double


        i_CurrentIndex = -1
        i_counter = 0
        d_CurrentX = 0
        d_CurrentR = 0
        d_PlotBarX = 0

        ' An index outside either array raises an error that goes to ErrPart, and any limits
        ' already copied stay set.
        d_lclLSL = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LSLvalue
        d_lclUSL = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_USLvalue
        d_lclLCL = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LCLx
        d_lclUCL = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_UCLx

        Exit Sub
ErrPart:
        DisplayError(Err.Number, Err.Description)
    End Sub
    ''' <summary>
    ''' Fills the ByRef arguments with the lowest and highest reading of the current sample, leaving
    ''' out readings whose HomogenizationInd is anything other than null or 'N'. When the query
    ''' returns no row or a blank value, the caller's values are left untouched, so callers should
    ''' set defaults first.
    ''' </summary>
    Private Sub CalculateMinMaxValue(ByRef d_MinValue As Double, ByRef d_MaxValue As Double)
        On Error GoTo ErrPart

        Dim StrSql As String
        Dim rs_Local As DataSet

        StrSql = ""
        ' Single quotes in the parameter code are doubled so the SQL string literal stays intact.
        ' The sample and serial numbers are numeric and are concatenated without quotes.
        StrSql = " Select min(Reading),max(Reading) from JobReading  where SampleNo = " & l_lclSampleNo & " and JobSerialNo = " & l_lclJobSerialNumber & " and PartParaCode = '" & Replace(s_lclParameterCode, "'", "''") & "' And (HomogenizationInd Is Null Or HomogenizationInd='N') group by SampleNo,PartParaCode"
        rs_Local = DataSetReturn(StrSql)
        If rs_Local.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(rs_Local.Tables(0).Rows(0).Item(0)) And (rs_Local.Tables(0).Rows(0).Item(0).ToString <> "") Then
                ' FormatNumber rounds to i_lclPrecisionInd decimals and returns text, which Option
                ' Strict Off converts back to Double. For example, 12.3456 at precision 2 gives
                ' 12.35.
                d_MinValue = FormatNumber(rs_Local.Tables(0).Rows(0).Item(0).ToString, i_lclPrecisionInd)
            End If
            If Not IsDBNull(rs_Local.Tables(0).Rows(0).Item(1).ToString) And (rs_Local.Tables(0).Rows(0).Item(1).ToString <> "") Then
                d_MaxValue = FormatNumber(rs_Local.Tables(0).Rows(0).Item(1).ToString, i_lclPrecisionInd)
            End If
        End If
        rs_Local.Dispose()
        Exit Sub
ErrPart:
        DisplayError(Err.Number, Err.Description)
    End Sub
    ''' <summary>
    ''' Recalculates the control limits for the X-bar, range, S and X-bar-S charts from the current
    ''' averages and the chart constants (A2, D3, D4, B3, B4, A3). The mode depends on
    ''' s_lclRepetativeReCalc, g_CalCtrlLimit and b_Calculate.
    ''' </summary>
    Private Sub CalculateControlLimits(Optional ByVal l_JobSrNo As Integer = 0, Optional ByRef s_PartParaCode As String = "", Optional ByVal b_Calculate As Boolean = False)
        On Error GoTo ErrPart
        Dim i_SampleSize As Short
        Dim i_ReCalcAfter As Short
        i_SampleSize = 0
        i_ReCalcAfter = 0
        ' With no samples yet the averages are meaningless, so the existing limits are kept.
        If l_lclSampleCount = 0 Then Exit Sub
        If s_lclRepetativeReCalc = "Y" Then
            ' In this mode the recalculation is handed to CalNUpdateControlLimit, and
            ' UpdateJobArrayDetails then runs. Nothing happens unless the caller passes
            ' b_Calculate = True.
            If g_CalCtrlLimit And i_lclReCalcLimitAfterSamples > 0 Then
                If b_Calculate = True Then
                    i_SampleSize = i_lclSampleSize 'Variable used to assign since arguments gets confused between ByRef and ByVal
                    i_ReCalcAfter = i_lclReCalcLimitAfterSamples 'Variable used to assign since arguments gets confused between ByRef and ByVal
                    CalNUpdateControlLimit(l_JobSrNo, s_PartParaCode, i_SampleSize, i_ReCalcAfter, i_lclPrecisionInd, d_lclA2, d_lclD3, d_lclD4, d_lclB3, d_lclB4, s_lclA3, d_lclUCL, d_lclLCL, d_lclUCLr, d_lclLCLr, d_lclUCLxS, d_lclLCLxS, d_lclUCLs, d_lclLCLs, d_lclRBarCntRevTbl, d_lclXDBarCntRevTbl)
                    UpdateJobArrayDetails()
                End If
            Else
                ' Torque ("T…") and angle ("A…") parameters keep their current limits whenever the
                ' matching s_lclRegCalCtrlLimit setting is non-blank.
                If Microsoft.VisualBasic.Left(s_lclParameterCode, 1) = "T" Then
                    If Trim(s_lclRegCalCtrlLimitForTorque) <> "" Then Exit Sub
                ElseIf Microsoft.VisualBasic.Left(s_lclParameterCode, 1) = "A" Then
                    If Trim(s_lclRegCalCtrlLimitForAngle) <> "" Then Exit Sub
                End If
                ' Limits are recalculated only on every Nth sample. With an interval of 5, that is
                ' samples 5, 10, 15 and so on. A zero interval recalculates none, as below.
                If i_lclReCalcLimitAfterSamples > 0 AndAlso l_lclSampleCount Mod i_lclReCalcLimitAfterSamples = 0 Then
                    ' X-bar limits are XDoubleBar ± A2·RBar. For example, XDoubleBar 10, A2 0.577
                    ' and RBar 2 give 11.154 and 8.846, which round to 11.15 and 8.85 at precision
                    ' 2.
                    d_lclUCL = d_lclXDoubleBar + (d_lclA2 * d_lclRangeBar)
                    d_lclUCL = FormatNumber(d_lclUCL, i_lclPrecisionInd)
                    d_lclLCL = d_lclXDoubleBar - (d_lclA2 * d_lclRangeBar)
                    d_lclLCL = FormatNumber(d_lclLCL, i_lclPrecisionInd)

                    ' Range chart limits are D4·RBar and D3·RBar. They are rounded the same way as
                    ' the X-bar limits.
                    d_lclUCLr = d_lclD4 * d_lclRangeBar
                    d_lclUCLr = FormatNumber(d_lclUCLr, i_lclPrecisionInd)
                    d_lclLCLr = d_lclD3 * d_lclRangeBar
                    d_lclLCLr = FormatNumber(d_lclLCLr, i_lclPrecisionInd)

                    ' S chart limits scale the average standard deviation by B3 and B4.
                    d_lclLCLs = d_lclB3 * d_lclSDBar
                    d_lclUCLs = d_lclB4 * d_lclSDBar
                    d_lclLCLs = FormatNumber(d_lclLCLs, i_lclPrecisionInd)
                    d_lclUCLs = FormatNumber(d_lclUCLs, i_lclPrecisionInd)

                    ' s_lclA3 is used in arithmetic, and Option Strict Off converts it to a number
                    ' here.
                    d_lclUCLxS = d_lclXDoubleBar + (s_lclA3 * d_lclSDBar)
                    d_lclLCLxS = d_lclXDoubleBar - (s_lclA3 * d_lclSDBar)
                    d_lclUCLxS = FormatNumber(d_lclUCLxS, i_lclPrecisionInd)
                    d_lclLCLxS = FormatNumber(d_lclLCLxS, i_lclPrecisionInd)

                    ' Records the range and grand averages the limits were based on.
                    d_lclRBarCntRevTbl = d_lclRangeBar
                    d_lclXDBarCntRevTbl = d_lclXDoubleBar
                End If
            End If
        Else
            If Microsoft.VisualBasic.Left(s_lclParameterCode, 1) = "T" Then
                If Trim(s_lclRegCalCtrlLimitForTorque) <> "" Then Exit Sub
            ElseIf Microsoft.VisualBasic.Left(s_lclParameterCode, 1) = "A" Then
                If Trim(s_lclRegCalCtrlLimitForAngle) <> "" Then Exit Sub
            End If
            ' Unlike the branch above, this recalculates on every call once the count reaches the
            ' interval. With an interval of 5, that means samples 5, 6, 7 and so on.
            If l_lclSampleCount >= i_lclReCalcLimitAfterSamples And i_lclReCalcLimitAfterSamples > 0 Then
                d_lclUCL = d_lclXDoubleBar + (d_lclA2 * d_lclRangeBar)
                d_lclLCL = d_lclXDoubleBar - (d_lclA2 * d_lclRangeBar)
                d_lclUCL = FormatNumber(d_lclUCL, i_lclPrecisionInd)
                d_lclLCL = FormatNumber(d_lclLCL, i_lclPrecisionInd)
                d_lclUCLr = d_lclD4 * d_lclRangeBar
                d_lclLCLr = d_lclD3 * d_lclRangeBar
                d_lclUCLr = FormatNumber(d_lclUCLr, i_lclPrecisionInd)
                d_lclLCLr = FormatNumber(d_lclLCLr, i_lclPrecisionInd)

                d_lclLCLs = d_lclB3 * d_lclSDBar
                d_lclUCLs = d_lclB4 * d_lclSDBar
                d_lclLCLs = FormatNumber(d_lclLCLs, i_lclPrecisionInd)
                d_lclUCLs = FormatNumber(d_lclUCLs, i_lclPrecisionInd)

                d_lclUCLxS = d_lclXDoubleBar + (s_lclA3 * d_lclSDBar)
                d_lclLCLxS = d_lclXDoubleBar - (s_lclA3 * d_lclSDBar)
                d_lclUCLxS = FormatNumber(d_lclUCLxS, i_lclPrecisionInd)
                d_lclLCLxS = FormatNumber(d_lclLCLxS, i_lclPrecisionInd)

                ' Only the range reference is refreshed here. d_lclXDBarCntRevTbl keeps its
                ' earlier value in this branch.
                d_lclRBarCntRevTbl = d_lclRangeBar
            End If
        End If
        Exit Sub
ErrPart:
        DisplayError(Err.Number, Err.Description)

    End Sub

    ''' <summary>
    ''' Computes performance indices from d_lclStandardDeviation and the mean XDoubleBarSum / sample
    ''' count. Pp needs both spec limits, while Ppk takes the worse side. The results are rounded to
    ''' i_lclPrecisionInd.
    ''' </summary>
    Private Sub CalculatePpkValue(Optional ByRef i_CurrentRow As Short = 0)
        On Error GoTo ErrPart
        d_lclPpValue = 0.0#
        d_lclPpLower = 0.0#
        d_lclPpUpper = 0.0#
        d_lclPpkValue = 0.0#

        If l_lclSampleCount > 0 Then

            Dim d_lclMean As Double
            d_lclMean = d_lclXDoubleBarSum / l_lclSampleCount

            ' Pp is computed only for two-sided specs ("B"). One-sided parameters keep Pp at 0.
            If s_lclOneSidedIndicator = "B" Then
                If d_lclStandardDeviation <> 0 Then
                    ' With USL 10.6, LSL 9.4 and a deviation of 0.2, Pp = 1.2 / 1.2 = 1.0.
                    d_lclPpValue = (d_lclUSL - d_lclLSL) / (6.0# * d_lclStandardDeviation)
                    d_lclPpValue = FormatNumber(d_lclPpValue, i_lclPrecisionInd)
                End If
            Else
                d_lclPpValue = 0.0#
            End If


            If d_lclStandardDeviation <> 0 Then

                ' With mean 10.1, the lower side is 0.7 / 0.6 ≈ 1.167 and the upper side is 0.5 /
                ' 0.6 ≈ 0.833. A zero deviation leaves both sides at 0.
                d_lclPpLower = (d_lclMean - d_lclLSL) / (3.0# * d_lclStandardDeviation)

                d_lclPpLower = FormatNumber(d_lclPpLower, i_lclPrecisionInd)

                d_lclPpUpper = (d_lclUSL - d_lclMean) / (3.0# * d_lclStandardDeviation)
                d_lclPpUpper = FormatNumber(d_lclPpUpper, i_lclPrecisionInd)

            End If

            ' "B" takes the smaller side, so the example gives Ppk 0.83. "L" and "U" take one
            ' side, and any other indicator leaves Ppk at 0.
            Select Case s_lclOneSidedIndicator

                Case "B"
                    If d_lclPpLower < d_lclPpUpper Then
                        d_lclPpkValue = d_lclPpLower
                    Else
                        d_lclPpkValue = d_lclPpUpper
                    End If

                Case "L"
                    d_lclPpkValue = d_lclPpLower
                Case "U"
                    d_lclPpkValue = d_lclPpUpper
            End Select

            d_lclPpkValue = FormatNumber(d_lclPpkValue, i_lclPrecisionInd)
            d_lclPpValue = FormatNumber(d_lclPpValue, i_lclPrecisionInd)
        Else
            d_lclPpValue = 0.0#
            d_lclPpkValue = 0.0#
        End If
        Exit Sub
ErrPart:
        DisplayError(Err.Number, Err.Description)
    End Sub

    ''' <summary>
    ''' Computes capability indices like CalculatePpkValue, but the sigma can be estimated from the
    ''' average range instead of the overall standard deviation. The source of the mean and range
    ''' depends on s_lcl100PercentInsp and s_ProcName.
    ''' </summary>
    Private Sub CalculateCpkValue(Optional ByRef i_CurrentRow As Short = 0, Optional ByRef s_ProcName As String = "")
        On Error GoTo ErrPart
        Dim d_R As Double
        Dim d_Mean As Double

        d_lclCpValue = 0.0#
        d_lclCpLower = 0.0#
        d_lclCpStandardDeviation = 0.0#
        d_lclCpUpper = 0.0#
        d_lclCpkValue = 0.0#


        If l_lclSampleCount > 0 Then

            ' Without 100% inspection, the mean and average range are the accumulated sums divided
            ' by the sample count.
            If s_lcl100PercentInsp = "N" Then

                d_Mean = d_lclXDoubleBarSum / l_lclSampleCount

                ' After a deletion, the RBar sum replaces the range sum for this one call. The
                ' flag is cleared so later calls use the range sum again.
                If b_DeleteFlag Then
                    d_R = d_lclRBarSum / l_lclSampleCount
                    b_DeleteFlag = False
                Else
                    d_R = d_lclRangeSum / l_lclSampleCount
                End If

            ElseIf s_lcl100PercentInsp = "Y" Then
                ' With 100% inspection, "US" uses d_lclRangeBar and "UJ" uses d_lclRBar. Any other
                ' name leaves d_R at 0, which makes the range-based sigma 0 and every index 0.
                If s_ProcName = "US" Then
                    d_R = d_lclRangeBar
                ElseIf s_ProcName = "UJ" Then
                    d_R = d_lclRBar
                End If
                d_Mean = d_lclXDoubleBar
            End If

            If l_lclSampleCount <> 0 Then
                If s_lclCalcMethod = "SQRT" Then
                    d_lclCpStandardDeviation = d_lclStandardDeviation
                Else
                    ' FetchStatsConstants is called before d_lclD2 is read. The sigma is then R /
                    ' d2, so d_R 0.4 with d2 2 gives 0.2.
                    FetchStatsConstants()
                    d_lclCpStandardDeviation = d_R / d_lclD2
                End If
            End If

            If s_lclOneSidedIndicator = "B" Then
                If d_lclCpStandardDeviation <> 0 Then
                    d_lclCpValue = (d_lclUSL - d_lclLSL) / (6.0# * d_lclCpStandardDeviation)
                    d_lclCpValue = FormatNumber(d_lclCpValue, i_lclPrecisionInd)
                Else
                    d_lclCpValue = 0.0#
                End If
            Else
                d_lclCpValue = 0.0#
            End If

            ' The side indices use d_Mean from the branch above. If s_lcl100PercentInsp is neither
            ' "Y" nor "N", the mean stays 0.
            If d_lclCpStandardDeviation <> 0 Then

                d_lclCpLower = (d_Mean - d_lclLSL) / (3.0# * d_lclCpStandardDeviation)

                d_lclCpLower = FormatNumber(d_lclCpLower, i_lclPrecisionInd)

                d_lclCpUpper = (d_lclUSL - d_Mean) / (3.0# * d_lclCpStandardDeviation)
                d_lclCpUpper = FormatNumber(d_lclCpUpper, i_lclPrecisionInd)

            End If

            Select Case s_lclOneSidedIndicator

                Case "B"
                    If d_lclCpLower < d_lclCpUpper Then
                        d_lclCpkValue = d_lclCpLower
                    Else
                        d_lclCpkValue = d_lclCpUpper
                    End If

                Case "L"
                    d_lclCpkValue = d_lclCpLower
                Case "U"
                    d_lclCpkValue = d_lclCpUpper
            End Select

            d_lclCpkValue = FormatNumber(d_lclCpkValue, i_lclPrecisionInd)
            ' The stored sigma is rounded only after Cp and Cpk have been computed from its
            ' unrounded value.
            d_lclCpStandardDeviation = FormatNumber(d_lclCpStandardDeviation, i_lclPrecisionInd)

        Else
            d_lclCpValue = 0.0#
            d_lclCpkValue = 0.0#
            d_lclCpStandardDeviation = 0.0#
        End If

        If d_lclCpkValue = 0 Then

        End If
        Exit Sub
ErrPart:
        DisplayError(Err.Number, Err.Description)
    End Sub

#End Region
End Class
