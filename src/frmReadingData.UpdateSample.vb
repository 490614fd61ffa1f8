' Processes one finished sample for the job parameter selected by i_lcljobIndex and
' i_lclParaIndex. It reads that sample's readings from JobReading and computes their mean, range
' and standard deviation. These are folded into the running sums copied from j_lclJobs into
' form-level fields, giving X-double-bar, R-bar, S-bar and, depending on the recalculation
' settings, X-bar/S control limits. It then runs the Cpk/Ppk routines or, when a Cpk period
' boundary is reached, hands off to cClsCalculation, and sets a fault flag for an out-of-limit
' mean. Finally it appends the sample to JobSampleData before SaveSample and CallTrendClass use
' the same form state.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    Private Sub UpdateSample()
        Dim b_lclCpkMonthReached As Boolean
        Dim d_lclDelSamples() As Double
        Dim d_lclSampleNo, d_lclSampleMoreThan, d_lclSampleLessThan As Double
        Dim l_lcl_delta_mnth As Integer
        Dim rsChkReadingData As System.Data.DataSet
        Dim rsDelReadings As System.Data.DataSet
        Dim rsLastRecSample As System.Data.DataSet
        Dim MyString As String
        Dim index As Integer
        Dim l_lclReCalculateAfterSamples As Integer

        rsChkReadingData = New System.Data.DataSet
        rsDelReadings = New System.Data.DataSet
        rsLastRecSample = New System.Data.DataSet

        ' Any runtime error from here on jumps to the handler at the end, which skips SaveSample
        ' and CallTrendClass.
        Err.Clear()
        On Error GoTo ShowErrDetails

        d_lclSampleNo = 0
        d_lclSampleMoreThan = 0
        d_lclSampleLessThan = 0

        Dim l_lclGridRow, index_chkReadingData As Integer
        Dim l_lclSumOfDelSample As Long
        Dim i_lclValidReadings As Integer = 0
        index_chkReadingData = 0
        l_lclGridRow = 0
        l_lclReCalculateAfterSamples = 0
        MyString = ""
        s_lclRegCalCtrlLimit = ""
        s_lclRegCalCtrlLimitForAngle = ""
        s_lclRegCalCtrlLimitForTorque = ""
        ' Both indicators are reset to "N" on every call; only the limit check near the end sets
        ' s_lclSetFault to "Y".
        s_lclSetFault = "N"
        s_lclDisposalActionTakenInd = "N"
        ' These form-level fields are shared with the helper routines called below, so they must
        ' be loaded from the selected job and parameter before any of those calls.
        s_lclWorkOrderNumber = j_lclJobs(i_lcljobIndex).s_WorkOrderNumber
        s_lclWorkOrderDate = j_lclJobs(i_lcljobIndex).s_WorkOrderDate
        s_lclBatchNo = j_lclJobs(i_lcljobIndex).s_Batchno
        s_lclPartcode = j_lclJobs(i_lcljobIndex).s_PartCode
        s_lclProcessCode = j_lclJobs(i_lcljobIndex).s_ProcessCode
        d_lclXBarSum = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_XBarSum
        d_lclRangeSum = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_RangeSum
        d_lclSDSum = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_SDSum
        l_lclSampleCount = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount
        i_lclSampleSize = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_SampleSize
        i_lclHomogenizedSamples = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_HomogenizedSampleCount
        i_lclReCalcLimitAfterSamples = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_RecalculationSampleNo
        s_lclRepetativeReCalc = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_RepeateRecalculation
        d_lclLCLr = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LCLr
        d_lclUCLr = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_UCLr
        l_lclGridRow = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_GridRow
        ' The count is incremented here so the averages below include the sample being processed.
        ' For example, 4 earlier samples plus this one divide the sums by 5.
        l_lclSampleCount = l_lclSampleCount + 1
        g_MonthsForCntrlLimitCal = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_MonthsForCntrLimit
        g_MonthsForCpkCalculation = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_MonthsForCpk

        ' Reads only the readings of the current sample. Single quotes in the parameter code are
        ' doubled so they stay inside the SQL string literal.
        MyString = " Select Reading from JobReading where  SampleNo = " & l_lclSampleNo & " and  JobSerialNo = " & l_lclJobSerialNumber & " and  PartParaCode = '" & Replace(s_lclParameterCode, "'", "''") & "'"
        rsChkReadingData = DataSetReturn(MyString)
        ' With no readings the method returns at once, so nothing is saved, no running sum changes
        ' and the trend chart is not refreshed.
        If rsChkReadingData.Tables(0).Rows.Count = 0 Then
            Exit Sub
        Else
            ' The array gets one slot per row plus a spare. Null readings leave their slot at zero
            ' and add nothing to the total.
            ReDim d_lclDelSamples(rsChkReadingData.Tables(0).Rows.Count())
            For index_chkReadingData = 0 To rsChkReadingData.Tables(0).Rows.Count - 1
                If IsDBNull(rsChkReadingData.Tables(0).Rows(index_chkReadingData).Item("Reading")) = False Then
                    d_lclDelSamples(index_chkReadingData) = rsChkReadingData.Tables(0).Rows(index_chkReadingData).Item("Reading")
                    d_lclSampleNo = d_lclSampleNo + rsChkReadingData.Tables(0).Rows(index_chkReadingData).Item("Reading")
                End If
            Next
            ' FormatNumber returns text rounded to i_lclPrecisionInd decimals, and with Option
            ' Strict Off it is converted back to Double. The same pattern rounds each statistic
            ' below.
            d_lclSampleNo = FormatNumber(d_lclSampleNo, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If i_lclSampleSize > 0 Then
                ' The mean divides by the configured sample size, not by the number of rows read.
                ' If i_lclSampleSize is 0 or less, d_lclMean keeps whatever value it already held.
                d_lclMean = d_lclSampleNo / i_lclSampleSize
            End If
            FetchStatsConstants()
            d_lclMean = FormatNumber(d_lclMean, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_CurrentXBar = d_lclMean

            ' The current sample's standard deviation uses only the first row-count slots of the
            ' array, which hold this sample's readings.
            d_lclCurrentStdDev = cPQMS.StandardDeviation(d_lclDelSamples, rsChkReadingData.Tables(0).Rows.Count)
            d_lclCurrentStdDev = FormatNumber(d_lclCurrentStdDev, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            Call CalculateMinMaxValue(d_lclSampleMoreThan, d_lclSampleLessThan)

            ' Running X-bar sum example: a previous sum of 50.0 plus a mean of 12.5 gives 62.5,
            ' and over a count of 5 that gives an X-double-bar of 12.5.
            d_lclXBarSum = FormatNumber(d_lclXBarSum + d_lclMean, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            d_lclXDoubleBarSum = d_lclXBarSum

            If l_lclSampleCount > 0 Then
                d_lclXDoubleBar = d_lclXBarSum / l_lclSampleCount
            End If

            ' The range is the difference of the two values CalculateMinMaxValue left in these
            ' variables.
            d_lclRange = FormatNumber(d_lclSampleLessThan - d_lclSampleMoreThan, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            d_lclRangeSum = FormatNumber(d_lclRangeSum + d_lclRange, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If l_lclSampleCount > 0 Then
                d_lclRangeBar = d_lclRangeSum / l_lclSampleCount
            End If
            d_lclRangeBar = FormatNumber(d_lclRangeBar, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            index_chkReadingData = 0
            b_lclCpkMonthReached = False

            ' A Cpk period only applies when a start month/year is stored and the period length is
            ' positive. DateDiff "M" counts month boundaries crossed. With a period of 3, deltas
            ' of 3, 6 and 9 reach it, while 2, 4 and 5 do not.
            If (g_MonthYearForCpkCal.Length > 3) And (g_MonthsForCpkCalculation > 0) Then
                l_lcl_delta_mnth = DateDiff("M", g_MonthYearForCpkCal, d_lclReadingDate)
                If l_lcl_delta_mnth >= g_MonthsForCpkCalculation Then
                    If l_lcl_delta_mnth Mod g_MonthsForCpkCalculation = 0 Then
                        b_lclCpkMonthReached = True
                    End If
                End If
            End If
            b_lclCalculateCpk = b_lclCpkMonthReached

            If b_lclCpkMonthReached = False Then
                ' Outside a Cpk period, this fetches every earlier non-homogenized reading of this
                ' job and parameter that has a matching JobSample row, in sample and reading
                ' order.
                MyString = " Select JR.Reading, JR.ReadingSerialNo from JobReading JR,  JobSample JS where JR.JobSerialNo= " & l_lclJobSerialNumber & " and JR.PartParaCode= '" & Replace(s_lclParameterCode, "'", "''") & "' and  JR.JobSerialNo = JS.JobSerialNo and  JR.PartParaCode = JS.PartParaCode  and JR.sampleno = JS.SampleNo and (JR.HomogenizationInd is null or  JR.HomogenizationInd = 'N')  order by JR.SampleNo, JR.ReadingSerialNo"
                rsDelReadings = DataSetReturn(MyString)
                ' ReDim Preserve keeps the current sample's readings at the front. The history is
                ' written starting at slot i_lclSampleSize, and null readings are skipped without
                ' leaving gaps.
                ReDim Preserve d_lclDelSamples(rsDelReadings.Tables(0).Rows.Count() + i_lclSampleSize)
                If rsDelReadings.Tables(0).Rows.Count > 0 Then
                    For index_chkReadingData = 0 To rsDelReadings.Tables(0).Rows.Count - 1
                        If IsDBNull(rsDelReadings.Tables(0).Rows(index_chkReadingData).Item("Reading")) = False Then
                            d_lclDelSamples(i_lclSampleSize + i_lclValidReadings) = rsDelReadings.Tables(0).Rows(index_chkReadingData).Item("Reading")
                            i_lclValidReadings = i_lclValidReadings + 1
                        End If
                    Next
                End If
                ' The overall standard deviation covers the current sample plus every non-null
                ' historical reading.
                d_lclStandardDeviation = cPQMS.StandardDeviation(d_lclDelSamples, i_lclValidReadings + i_lclSampleSize)
                l_lclSumOfDelSample = rsDelReadings.Tables(0).Rows.Count + (i_lclSampleSize)
                rsDelReadings.Clear()
            End If

            d_lclSDSum = FormatNumber(d_lclSDSum + d_lclCurrentStdDev, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If l_lclSampleCount > 0 Then
                d_lclSDBar = d_lclSDSum / l_lclSampleCount
            End If
            d_lclSDBar = FormatNumber(d_lclSDBar, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            ' For these import modes, a non-empty angle or torque setting in the application's
            ' Startup registry section replaces the X and R limits with the ones already stored on
            ' the job parameter.
            If (g_SellanexCsvFile = True Or g_SellanexEngineCSVFile = True Or g_HeatTreatment = True) Then
                s_lclRegCalCtrlLimitForAngle = GetSetting("Pro-qms", "Startup", "CalculateControlLimitAngle", "")
                s_lclRegCalCtrlLimitForTorque = GetSetting("Pro-qms", "Startup", "CalculateControlLimitTorque", "")
                If Trim(s_lclRegCalCtrlLimitForAngle) <> "" Or Trim(s_lclRegCalCtrlLimitForTorque) <> "" Then
                    d_lclUCL = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_UCLx
                    d_lclLCL = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LCLx
                    d_lclUCLr = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_UCLr
                    d_lclLCLr = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LCLr
                End If
            End If

            ' When repeated recalculation is on with g_CalCtrlLimit set, this method computes no
            ' X-bar/S limits itself.
            If (g_CalCtrlLimit = True And s_lclRepetativeReCalc = "Y") And i_lclReCalcLimitAfterSamples > 0 Then

            ElseIf s_lclRepetativeReCalc = "N" And i_lclReCalcLimitAfterSamples > 0 And l_lclSampleCount >= i_lclReCalcLimitAfterSamples Then
                ' This logic is done to recalculate Xbar , Rangebar from all the previous samples.
                l_lclReCalculateAfterSamples = i_lclReCalcLimitAfterSamples
                ' The query built by SumXRSDBar returns stored X-bar, range and SD sums in columns
                ' 0 to 2, and column 3 is compared with the recalculation threshold.
                MyString = SumXRSDBar(l_lclJobSerialNumber, s_lclParameterCode, i_lclReCalcLimitAfterSamples)
                rsLastRecSample = DataSetReturn(MyString)
                If rsLastRecSample.Tables(0).Rows.Count > 0 Then
                    ' With a threshold of 25, a column-3 value of 24 adds the current sample
                    ' before dividing by 25. A value of 25 or more divides only the stored sums,
                    ' so the averages stay fixed from then on.
                    If rsLastRecSample.Tables(0).Rows(0).Item(3) < l_lclReCalculateAfterSamples Then
                        d_lclXDoubleBar = (rsLastRecSample.Tables(0).Rows(0).Item(0) + d_lclMean) / l_lclReCalculateAfterSamples
                        d_lclRangeBar = (rsLastRecSample.Tables(0).Rows(0).Item(1) + d_lclRange) / l_lclReCalculateAfterSamples
                        d_lclSDBar = (rsLastRecSample.Tables(0).Rows(0).Item(2) + d_lclCurrentStdDev) / l_lclReCalculateAfterSamples
                    Else
                        d_lclXDoubleBar = (rsLastRecSample.Tables(0).Rows(0).Item(0)) / l_lclReCalculateAfterSamples
                        d_lclRangeBar = (rsLastRecSample.Tables(0).Rows(0).Item(1)) / l_lclReCalculateAfterSamples
                        d_lclSDBar = (rsLastRecSample.Tables(0).Rows(0).Item(2)) / l_lclReCalculateAfterSamples
                    End If
                End If
                ' These are X-bar/S chart limits: X-double-bar plus or minus A3 times S-bar, with
                ' the S chart limits given by B3 and B4 times S-bar.
                d_lclUCLxS = d_lclXDoubleBar + s_lclA3 * d_lclSDBar
                d_lclLCLxS = d_lclXDoubleBar - s_lclA3 * d_lclSDBar

                d_lclUCLxS = FormatNumber(d_lclUCLxS, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclLCLxS = FormatNumber(d_lclLCLxS, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                d_lclLCLs = d_lclB3 * d_lclSDBar
                d_lclUCLs = d_lclB4 * d_lclSDBar

                d_lclLCLs = FormatNumber(d_lclLCLs, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclUCLs = FormatNumber(d_lclUCLs, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            ElseIf s_lclRepetativeReCalc = "N" And i_lclReCalcLimitAfterSamples = 0 Then
                ' With no recalculation threshold, the limits follow the running averages and
                ' change with every sample.
                d_lclUCLxS = d_lclXDoubleBar + s_lclA3 * d_lclSDBar
                d_lclLCLxS = d_lclXDoubleBar - s_lclA3 * d_lclSDBar

                d_lclUCLxS = FormatNumber(d_lclUCLxS, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclLCLxS = FormatNumber(d_lclLCLxS, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                d_lclLCLs = d_lclB3 * d_lclSDBar
                d_lclUCLs = d_lclB4 * d_lclSDBar

                d_lclLCLs = FormatNumber(d_lclLCLs, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                d_lclUCLs = FormatNumber(d_lclUCLs, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If

            ' CalculateControlLimits runs only when the global g_CalCtrlLimit flag is off, and it
            ' runs after the limit values above have been set.
            If g_CalCtrlLimit = False Then Call CalculateControlLimits(l_lclJobSerialNumber, s_lclParameterCode, False)

            If b_lclCpkMonthReached = False Then
                ' The Cpk/Ppk routines are skipped for the PCT chart. They take the calculation
                ' method and sample size from the fields set just before them.
                If s_lclCurrentChart <> "PCT" Then
                    s_lclCalcMethod = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_CalculationMethod
                    s_lclSampleSize = CInt(j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_SampleSize)

                    If g_MonthsForCpkCalculation > 0 Then
                        Call CalculatePpkValue(i_lclCurrentRow)
                        Call CalculateCpkValue(i_lclCurrentRow, "US")
                    Else
                        Call CalculatePpkValue(i_lclCurrentRow)
                        Call CalculateCpkValue(i_lclCurrentRow, "US")
                    End If
                End If
            Else
                ' At a Cpk period boundary, cClsCalculation is given the one-sided indicator, d2,
                ' the method and the precision before CalculateLastSampleNo runs. Its four results
                ' are then copied into the form fields.
                If b_lclCpkMonthReached = True Then
                    cClsCalculation.OneSideInd = s_lclOneSidedIndicator
                    cClsCalculation.D2 = d_lclD2
                    cClsCalculation.CalculationMethod = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_CalculationMethod
                    cClsCalculation.PrecisionInd = i_lclPrecisionInd
                    cClsCalculation.CalculateLastSampleNo(l_lclJobSerialNumber, s_lclParameterCode, CShort(j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount), CShort(j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_CpkPpkLastSamples), g_MonthYearForCpkCal, CStr(d_lclReadingDate), False, i_lclCurrentRow, "US", d_lclUSL, d_lclLSL, False, 0, 0, False, False)
                    d_lclCpValue = cClsCalculation.Cp
                    d_lclCpkValue = cClsCalculation.Cpk
                    d_lclPpValue = cClsCalculation.Pp
                    d_lclPpkValue = cClsCalculation.Ppk
                End If
            End If

            ' The sample is marked as a fault when its mean falls outside either the specification
            ' limits or the X control limits.
            If d_lclMean > d_lclUSL Or d_lclMean < d_lclLSL Or d_lclMean > d_lclUCL Or d_lclMean < d_lclLCL Then
                s_lclSetFault = "Y"
            End If

            ' The array always keeps one empty trailing slot. With an upper bound of 3, the sample
            ' goes into slot 3 and the array grows to bound 4, leaving slot 4 free for the next
            ' call.
            If VB.UBound(j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData, 1) > 0 Then
                index = VB.UBound(j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData, 1)
            Else
                index = 0
            End If


            ReDim Preserve j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData(index + 1)
            j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData(index).d_SampleXBar = d_lclMean
            j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData(index).d_SampleRange = d_lclRange
            j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData(index).d_SampleStdDev = d_lclCurrentStdDev
            j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData(index).l_SampleNo = l_lclSampleNo
            ' The sample date is built from the current time in mm/dd/yyyy form, passed through
            ' ChangeDateFormat, and has its quotes removed. The time uses a 12-hour format with
            ' AM/PM.
            j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData(index).s_SampleDate = Replace(ChangeDateFormat((VB6.Format(Now, "mm/dd/yyyy"))), "'", "")
            j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).JobSampleData(index).s_SampleTime = VB6.Format(Now, "HH:MM:SS AM/PM")
        End If
        rsChkReadingData.Clear()
        rsDelReadings.Clear()
        ' SaveSample runs after the new JobSampleData entry and the fault flag are set, so it sees
        ' this sample's values.
        Call SaveSample()
        ' The current chart type is refreshed from the job parameter. A PCT chart clears the
        ' signal flag before the trend update.
        s_lclCurrentChart = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_OnlineChart
        If j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_OnlineChart = "PCT" Then
            b_lclSignalPassed = False
        End If
        Call CallTrendClass(l_lclGridRow)
        Exit Sub
ShowErrDetails:
        ' The error number and description are shown to the user, and the method ends without
        ' saving the sample.
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

End Class
