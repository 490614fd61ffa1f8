Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Globalization
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form
#Region "Functions & Subs"
    ''' <summary>
    ''' Saves the current reading as a new JobSample row, then decides whether control limits must
    ''' be recalculated. Recalculation happens either on a month schedule (g_MonthsForCntrlLimitCal)
    ''' or every i_lclReCalcLimitAfterSamples samples, and the sample is flagged as faulted when its
    ''' mean falls outside the spec or control limits. Unless the chart is "PCT", it then recomputes
    ''' Cp/Cpk/Pp/Ppk through cClsCalculation or cGeneral. It gets a status color from cPQMS and
    ''' writes the limits, indices and color back to JobParameter and to the sample row. When a new
    ''' limit period starts, it records a control-limit revision and moves the from-sample markers
    ''' kept in j_lclJobs and in the g_FromSample/g_ToSample globals. Form fields such as d_lclUCL
    ''' and the Cpk values are both read and overwritten here, and any runtime error jumps to
    ''' ErrHandler, so the remaining steps are not run.
    ''' </summary>
    Private Sub SaveSample()
        On Error GoTo ErrHandler
        Dim strSQL As String
        Dim SampleDateString As String
        Dim SampleTimeString As String
        Dim SampleColorStatus As String
        Dim b_lclCalculateCtrlLimit As Boolean

        Dim strSQL1 As String
        Dim strSCode As String
        Dim strReadingMode As String
        Dim strTemp As String
        Dim condition As String
        Dim strExcludeSample As String
        Dim lclDifMonth As Integer

        strSQL = ""
        strSCode = ""
        strExcludeSample = ""
        ' Reading mode is stored as "M" unless b_lclAutomatic is set, in which case it becomes
        ' "A".
        strReadingMode = "M"
        SampleColorStatus = ""
        condition = ""
        strSQL1 = ""
        strTemp = ""
        If b_lclAutomatic = True Then
            strReadingMode = "A"
        End If
        ' Only the common-file source with every other integration flag off takes its date and
        ' time from the file reading; all other sources use s_lclReadingTime and d_lclReadingDate.
        If g_SellanexCommonFile = True And g_HeatTreatment = False And g_MirabexMySQL = False And g_Telrevex = False And g_OPCServer = False Then
            If b_lclAutomatic = True Then
                ' The Replace turns any "." in the formatted time into ":", so the stored time
                ' always uses colons whatever separator the format produced.
                SampleTimeString = VB6.Format(s_lclCSVFileReadingTime, "hh:mm:ss AM/PM")
                SampleTimeString = Replace(SampleTimeString, ".", ":")

                If g_SellanexCsvFile = True Then
                    Dim dateValue As DateTime
                    Dim myPr As CultureInfo = CultureInfo.InvariantCulture
                    ' The file date may arrive with "-" or "/" separators; both are normalised to
                    ' "/" and parsed day-first with the invariant culture. A string that does not
                    ' match dd/MM/yyyy makes ParseExact throw, which goes to ErrHandler before any
                    ' row is inserted.
                    s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "-", "/")
                    dateValue = DateTime.ParseExact(s_lclCSVFileReadingDate, "dd/MM/yyyy", myPr)
                    ' Assigning the DateTime to a String converts it with the current culture's
                    ' date format, and ChangeDateFormat later works on that text.
                    SampleDateString = dateValue
                Else
                    SampleDateString = s_lclCSVFileReadingDate
                End If
            Else
                ' A manual reading in common-file mode is stamped with the current clock time and
                ' today's date rather than a file value.
                SampleTimeString = VB6.Format(TimeOfDay, "HH:MM:SS AM/PM")
                SampleTimeString = Replace(SampleTimeString, ".", ":")

                SampleDateString = Now.Date
                ' b_lclDumpReading is set only on this manual common-file path.
                b_lclDumpReading = True
            End If
        Else
            SampleTimeString = VB6.Format(s_lclReadingTime, "HH:MM:SS AM/PM")
            SampleTimeString = Replace(SampleTimeString, ".", ":")
            ' CDate is applied to d_lclReadingDate and the result is stored as text, like the
            ' other branches, so SampleDateString is always assigned before the insert.
            SampleDateString = CDate(d_lclReadingDate)
        End If
        ' The column list and the value list must stay in the same order; the two extra
        ' g_IsSolbetix columns added here are matched by the two Nulls appended further down.
        strSQL = " Insert into JobSample (SampleNo, JobSerialNo, PartParaCode, jobstartdate, jobstarttime, xbar, SampleRange, readingmode, "
        strSQL = strSQL & " sampledate, sampletime, partparatype, stddeviation, setfault, disposalactiontakenind, machineno, operator, HomogenizationInd"
        If g_IsSolbetix = True Then
            strSQL = strSQL + ", DieCode, SupervisorCode"
        End If
        strSQL = strSQL & ")"
        strSQL = strSQL & " values (" & l_lclSampleNo & ", " & l_lclJobSerialNumber & ", '" & s_lclParameterCode & "',"
        strSQL = strSQL & "  " & ChangeDateFormat(s_lclJobStartDate) & ",'" & s_lclJobStartTime & "', "

        strSQL = strSQL & " " & ReplaceCommaByDecimal(d_lclMean) & ","
        'casting range to str bcoz sql server convert automatically to datetym if range
        strSQL = strSQL & "" & ReplaceCommaByDecimal(d_lclRange) & ",'" & strReadingMode & "',"

        ' The computed sample date and time are used only when g_SellanexCommonFile or g_Telrevex
        ' is set; otherwise today's date and the current time are inserted. IIf evaluates both
        ' arms, so ChangeDateFormat runs on SampleDateString even when its result is discarded.
        strSQL = strSQL & " " & IIf(g_SellanexCommonFile Or g_Telrevex, ChangeDateFormat(SampleDateString), ChangeDateFormat(Now.Date)) & ","
        strSQL = strSQL & " '" & IIf(g_SellanexCommonFile Or g_Telrevex, SampleTimeString, Replace(VB6.Format(TimeOfDay, "HH:MM:SS AM/PM"), ".", ":")) & "',"
        ' partparatype is always 'V', and setfault is inserted with its value before any
        ' recalculation; the recalculation branches below may overwrite it on this same row.
        strSQL = strSQL & " 'V'," & ReplaceCommaByDecimal(d_lclCurrentStdDev) & " , " & "'" & s_lclSetFault & "','" & s_lclDisposalActionTakenInd & "', "
        ' Single quotes in the machine number are doubled so the literal stays intact; operator is
        ' fixed to "ADMIN" and HomogenizationInd to "N".
        strSQL = strSQL & " '" & Replace(s_lclMachineNo, "'", "''") & "','" & "ADMIN" & "','" & "N" & "'"
        ' The screen holds no die code or supervisor, so Solbetix's two columns get none.
        If g_IsSolbetix = True Then strSQL = strSQL & ", Null, Null"
        strSQL = strSQL & ")"
        ' The insert runs first, so the later UPDATE statements keyed by JobSerialNo, PartParaCode
        ' and SampleNo find the new row.
        ExecuteNonQueryForDML(strSQL)
        'For control limit calculation
        b_lclCalculateCtrlLimit = False
        lclDifMonth = 0
        ' lclDifMonth is the month difference between the stored period start and the reading
        ' date, and recalculation is due only on exact multiples of the period. Example: with a
        ' period of 3 and a start month of 1, readings in month 4 or 7 give 3 or 6 (due), while
        ' month 5 gives 4 (not due). Date.Parse uses the current culture, and a parse failure
        ' reaches ErrHandler after the insert has already run.
        If g_MonthYearForCntrlLmtCal <> "" And g_MonthsForCntrlLimitCal > 0 Then
            lclDifMonth = CInt(DateDiff("M", Date.Parse(g_MonthYearForCntrlLmtCal), d_lclReadingDate))
            If lclDifMonth >= g_MonthsForCntrlLimitCal Then
                If lclDifMonth Mod g_MonthsForCntrlLimitCal = 0 Then
                    b_lclCalculateCtrlLimit = True
                End If
            End If
        End If

        ' The month-based path needs more than one sample. The ElseIf below is tried whenever this
        ' test fails, including month mode with only one sample.
        If g_MonthsForCntrlLimitCal > 0 And l_lclSampleCount > 1 Then
            If b_lclCalculateCtrlLimit = True Then
                ' g_ToSample is set to this sample number before the calculation and becomes the
                ' new period's from-sample below.
                g_ToSample = l_lclSampleNo
                ' The reading date is set on the calculator only for this call and is cleared
                ' again right after it.
                cClsCalculation.DataCollectionReadingDate = d_lclReadingDate
                cClsCalculation.CalNUpdateControlLimitForMonths(l_lclJobSerialNumber, s_lclParameterCode, i_lclSampleSize, i_lclReCalcLimitAfterSamples, i_lclPrecisionInd, d_lclA2, d_lclD3, d_lclD4, d_lclB3, d_lclB4, s_lclA3, d_lclUCL, d_lclLCL, d_lclUCLr, d_lclLCLr, d_lclUCLxS, d_lclLCLxS, d_lclUCLs, d_lclLCLs, b_lclCalculateCtrlLimit, 0)
                cClsCalculation.DataCollectionReadingDate = ""

                ' The recalculated limits, R-bar and X-double-bar are read back from the
                ' calculator into the form fields, and the revision-table copy of X-double-bar
                ' receives the same value.
                d_lclUCL = cClsCalculation.UCL
                d_lclLCL = cClsCalculation.LCL
                d_lclUCLr = cClsCalculation.UCLr
                d_lclLCLr = cClsCalculation.LCLr
                d_lclUCLxS = cClsCalculation.UCLxS
                d_lclLCLxS = cClsCalculation.LCLxS
                d_lclUCLs = cClsCalculation.UCLs
                d_lclLCLs = cClsCalculation.LCLs
                d_lclRBar = cClsCalculation.RangeBar
                d_lclXDoubleBar = cClsCalculation.XDBar
                d_lclXDBarCntRevTbl = cClsCalculation.XDBar

                UpdateJobArrayDetails()
                s_lclSetFault = "N"
                ' The fault is "Y" when the mean is outside the spec band or the control band;
                ' values equal to a limit count as inside. Example: with LCL 9.8, UCL 10.2 and USL
                ' 10.5, a mean of 10.3 is faulted because it is above UCL even though it is within
                ' spec.
                If d_lclMean > d_lclUSL Or d_lclMean < d_lclLSL Or d_lclMean > d_lclUCL Or d_lclMean < d_lclLCL Then
                    s_lclSetFault = "Y"
                End If

                ' This rewrites setfault on the row just inserted, using the newly recalculated
                ' limits.
                strSQL = "Update JobSample set setfault='" & s_lclSetFault & "' where JobSerialNo=" & l_lclJobSerialNumber & " and " & " PartParaCode='" & s_lclParameterCode & "' and SampleNo=" & l_lclSampleNo & ""
                ExecuteNonQueryForDML(strSQL)
                ' When the parameter has more than one sample, the new period starts at this
                ' sample. The month-year stamp moves to the reading's three-letter month and year,
                ' which becomes the base for the next DateDiff above and for the Cpk window.
                If b_lclCalculateCtrlLimit = True And j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount > 1 Then
                    'used for CPK histogram while saving the sample
                    j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample = g_ToSample

                    If g_ToSample <> 0 Then
                        g_FromSample = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample
                    End If

                    ' MonthName follows the current culture, and only its first three letters are
                    ' kept for the "Mmm-yyyy" stamp.
                    g_MonthForcalCulation = Mid(MonthName(DatePart("M", d_lclReadingDate)), 1, 3)
                    g_YearForcalCulation = (DatePart("YYYY", d_lclReadingDate))
                    j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_MonthYearForCal = g_MonthForcalCulation & "-" & g_YearForcalCulation
                    g_MonthYearForCntrlLmtCal = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_MonthYearForCal
                    j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_MonthYearForCpkCal = g_MonthYearForCntrlLmtCal
                    g_MonthYearForCpkCal = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_MonthYearForCal
                End If

            End If
        ElseIf g_CalCtrlLimit = True And i_lclReCalcLimitAfterSamples > 0 Then
            'calculating the controllimit at run time
            If l_lclSampleCount Mod i_lclReCalcLimitAfterSamples = 0 Then
                ' On the sample-count path, limits are recalculated only when the count is an
                ' exact multiple of the interval, e.g. every 25 gives samples 25, 50 and 75;
                ' afterwards X-double-bar is taken from the revision-table copy.
                CalculateControlLimits(l_lclJobSerialNumber, s_lclParameterCode, True)

                'Used for CPK histogram while saving the sample
                d_lclXDoubleBar = d_lclXDBarCntRevTbl
                ' With "Y", every recalculation starts a new revision period. With "N", only the
                ' first one does (count equal to the interval). Any other value leaves
                ' b_lclCntrlLmtCalculatePrd unchanged.
                If j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_RepeateRecalculation = "Y" Then
                    b_lclCntrlLmtCalculatePrd = True
                ElseIf j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_RepeateRecalculation = "N" Then
                    If l_lclSampleCount = i_lclReCalcLimitAfterSamples Then
                        b_lclCntrlLmtCalculatePrd = True
                    Else
                        b_lclCntrlLmtCalculatePrd = False
                    End If
                End If
                ' This uses the same fault rule as the month path, applied to the limits just
                ' recalculated.
                s_lclSetFault = "N"
                If d_lclMean > d_lclUSL Or d_lclMean < d_lclLSL Or d_lclMean > d_lclUCL Or d_lclMean < d_lclLCL Then
                    s_lclSetFault = "Y"
                End If

                strSQL = "Update JobSample set setfault='" & s_lclSetFault & "' where JobSerialNo=" & l_lclJobSerialNumber & " and " & " PartParaCode='" & s_lclParameterCode & "' and SampleNo=" & l_lclSampleNo & ""
                ExecuteNonQueryForDML(strSQL)
            End If

        End If
        ' This runs on every path, whether or not the limits changed.
        UpdateJobArrayDetails()

        ' A "PCT" chart skips capability calculation, so the Last* values keep their previous
        ' contents when stored at DISPLY.
        If s_lclCurrentChart = "PCT" Then GoTo DISPLY
        'calculate cpk at run time on reading save
        cGeneral.CpValue = d_lclCpValue
        ' cGeneral is seeded with the current indices, spec limits and constants before either
        ' calculator runs.
        cGeneral.CpkValue = d_lclCpkValue
        cGeneral.PpValue = d_lclPpValue
        cGeneral.PpkValue = d_lclPpkValue

        cGeneral.LSLvalue = d_lclLSL
        cGeneral.USLValue = d_lclUSL

        cGeneral.Precision = CStr(i_lclPrecisionInd)
        cGeneral.D2 = d_lclD2
        cGeneral.OneSideInd = s_lclOneSidedIndicator
        cGeneral.PercentInsp = s_lcl100PercentInsp
        ' With a monthly Cpk period, cClsCalculation computes the indices for the window named by
        ' g_MonthYearForCpkCal; otherwise cGeneral computes them from the sample count and
        ' i_CpkPpkLastSamples.
        If g_MonthsForCpkCalculation > 0 Then
            cClsCalculation.OneSideInd = s_lclOneSidedIndicator
            cClsCalculation.D2 = d_lclD2
            cClsCalculation.CalculationMethod = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_CalculationMethod
            cClsCalculation.PrecisionInd = i_lclPrecisionInd
            cClsCalculation.Cp = d_lclCpValue
            cClsCalculation.Cpk = d_lclCpkValue
            cClsCalculation.Pp = d_lclPpValue
            cClsCalculation.Ppk = d_lclPpkValue
            cClsCalculation.CalculateLastSampleNo(l_lclJobSerialNumber, s_lclParameterCode, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_CpkPpkLastSamples _
                               , g_MonthYearForCpkCal, CDate(d_lclReadingDate), True, i_lclCurrentRow, "US", d_lclUSL, d_lclLSL, False, 0, 0, False, False)
            d_lclLastCpValue = cClsCalculation.LastCpValue
            d_lclLastCpkValue = cClsCalculation.LastCpkValue
            d_lclLastPpValue = cClsCalculation.LastPpValue
            d_lclLastPpkValue = cClsCalculation.LastPpkValue
            ' With no control-revision data, the current indices become the last-computed ones.
            ' Otherwise they take the calculator's Cp/Cpk values only when b_lclCalculateCpk is
            ' set, and they stay unchanged in every other case.
            If j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_DataExistInCntrlRevisionTbl = False Then
                d_lclCpValue = cClsCalculation.LastCpValue
                d_lclCpkValue = cClsCalculation.LastCpkValue
                d_lclPpValue = cClsCalculation.LastPpValue
                d_lclPpkValue = cClsCalculation.LastPpkValue
            ElseIf b_lclCalculateCpk = True Then
                d_lclCpValue = cClsCalculation.Cp
                d_lclCpkValue = cClsCalculation.Cpk
                d_lclPpValue = cClsCalculation.Pp
                d_lclPpkValue = cClsCalculation.Ppk
            End If
            ' The final indices are pushed back to cGeneral so both helpers hold the same values.
            cGeneral.CpValue = d_lclCpValue
            cGeneral.CpkValue = d_lclCpkValue
            cGeneral.PpValue = d_lclPpValue
            cGeneral.PpkValue = d_lclPpkValue

        Else
            cGeneral.OneSideInd = s_lclOneSidedIndicator
            cGeneral.D2 = d_lclD2
            cGeneral.CalculationMethod = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_CalculationMethod
            cGeneral.Precision = CStr(i_lclPrecisionInd)
            cGeneral.CalculateLastSampleNo(l_lclJobSerialNumber, s_lclParameterCode, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_CpkPpkLastSamples, i_lclCurrentRow, "US")
            d_lclLastCpValue = cGeneral.LastCpValue : d_lclLastCpkValue = cGeneral.LastCpkValue : d_lclLastPpValue = cGeneral.LastPpValue : d_lclLastPpkValue = cGeneral.LastPpkValue
            ' On this path the current and Last indices are identical, and they are copied into
            ' cClsCalculation so both helpers stay in step.
            d_lclCpValue = cGeneral.LastCpValue : d_lclCpkValue = cGeneral.LastCpkValue : d_lclPpValue = cGeneral.LastPpValue : d_lclPpkValue = cGeneral.LastPpkValue
            cClsCalculation.Cp = d_lclCpValue
            cClsCalculation.Cpk = d_lclCpkValue
            cClsCalculation.Pp = d_lclPpValue
            cClsCalculation.Ppk = d_lclPpkValue
        End If

DISPLY:
        ' All paths, including "PCT", reach this point and store the last indices on the job
        ' parameter.
        j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LastCpk = d_lclLastCpkValue
        j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LastPpk = d_lclLastPpkValue
        j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LastCp = d_lclLastCpValue
        j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).d_LastPp = d_lclLastPpValue
        'To avoid the execption when CPK used for process status is not calculated and displayed in reading screen.
        If j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_100PercentInsp = "Y" Then
            strSCode = objLanguage.GetResString(2372)
        Else
            strSCode = objLanguage.GetResString(2084)
        End If
        SampleColorStatus = cPQMS.ProcessStatusColor(d_lclMean, d_lclLCL, d_lclUCL, d_lclLastCpkValue, d_lclLastPpkValue, strSCode)


        ' Each fragment ends with a comma except lcls/ucls, and the optional ColorStatus fragment
        ' starts with one, so the fragment order must be kept. The capability columns are left out
        ' for "PCT".
        strSQL = " Update JobParameter set  lclxbar = " & ReplaceCommaByDecimal(d_lclLCL) & ","
        strSQL = strSQL & " uclxbar = " & ReplaceCommaByDecimal(d_lclUCL) & ","
        strSQL = strSQL & "  uclr = " & ReplaceCommaByDecimal(d_lclUCLr) & ","
        strSQL = strSQL & "  lclr = " & ReplaceCommaByDecimal(d_lclLCLr) & ","
        If s_lclCurrentChart <> "PCT" Then
            strSQL = strSQL & " cp = " & ReplaceCommaByDecimal(d_lclCpValue) & ","
            strSQL = strSQL & " cpk = " & ReplaceCommaByDecimal(d_lclCpkValue) & ","
            strSQL = strSQL & " pp = " & ReplaceCommaByDecimal(d_lclPpValue) & ","
            strSQL = strSQL & "  ppk = " & ReplaceCommaByDecimal(d_lclPpkValue) & ","
            strSQL = strSQL & "  LastCp = " & ReplaceCommaByDecimal(d_lclLastCpValue) & ","
            strSQL = strSQL & "  LastCpk = " & ReplaceCommaByDecimal(d_lclLastCpkValue) & ","
            strSQL = strSQL & "  LastPp = " & ReplaceCommaByDecimal(d_lclLastPpValue) & ","
            strSQL = strSQL & " LastPpk = " & ReplaceCommaByDecimal(d_lclLastPpkValue) & ","
        End If
        strSQL = strSQL & "  lcls = " & ReplaceCommaByDecimal(d_lclLCLs) & "," & " ucls = " & ReplaceCommaByDecimal(d_lclUCLs) & ""

        If SampleColorStatus <> "" Then

            strTemp = " ,ColorStatus = '" & Trim(SampleColorStatus) & "'"
            strSQL = strSQL + strTemp
        End If

        ' The job parameter row is identified by part, process, parameter, work order, batch,
        ' machine and job serial number; quotes are doubled only in the part, batch and machine
        ' values.
        strSQL1 = " where partno = '" & Replace(s_lclPartcode, "'", "''") & "' and " & " processcode = '" & s_lclProcessCode & "'"
        strSQL1 = strSQL1 & "  and  PartParaCode = '" & s_lclParameterCode & "' and " & " workorderno = '" & s_lclWorkOrderNumber & "'"
        strSQL1 = strSQL1 & "  and  batchno = '" & Replace(s_lclBatchNo, "'", "''") & "' and  MachineNo = '" & Replace(s_lclMachineNo, "'", "''") & "'"
        strSQL1 = strSQL1 & " and JobSerialNo = " & l_lclJobSerialNumber & ""
        strSQL = strSQL & strSQL1
        ExecuteNonQueryForDML(strSQL)
        If s_lclCurrentChart <> "PCT" Then

            ' The sample row stores the last-computed indices, not the current ones written to
            ' JobParameter.
            strSQL = "Update JobSample set cp = " & ReplaceCommaByDecimal(d_lclLastCpValue) & "," & " cpk = " & ReplaceCommaByDecimal(d_lclLastCpkValue) & "," & " pp = " & ReplaceCommaByDecimal(d_lclLastPpValue) & "," & " ppk = " & ReplaceCommaByDecimal(d_lclLastPpkValue) & "" & " where JobSerialNo = " & l_lclJobSerialNumber & " And " & " PartParaCode='" & s_lclParameterCode & "' and SampleNo=" & l_lclSampleNo & ""
            ExecuteNonQueryForDML(strSQL)


            ' A revision is recorded on the first sample or on a month-based recalculation,
            ' starting at the sample before the current one. This branch passes d_lclRBar, while
            ' the other two pass d_lclRBarCntRevTbl.
            If (j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount = 1 Or b_lclCalculateCtrlLimit = True) And g_MonthsForCntrlLimitCal > 0 Then
                g_MonthForcalCulation = Mid(MonthName(DatePart("M", d_lclReadingDate)), 1, 3)
                g_YearForcalCulation = (DatePart("YYYY", d_lclReadingDate))
                d_lclXDBarCntRevTbl = FormatNumber(d_lclXDBarCntRevTbl, i_lclPrecisionInd)
                j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleNumber - 1
                cPQMS.InsertIntoControlLimitsRevision(j_lclJobs(i_lcljobIndex).l_JobSerialNumber, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_Code, d_lclLCL, d_lclUCL, d_lclXDBarCntRevTbl, d_lclLCLr, d_lclUCLr, d_lclRBar, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample)

            ElseIf b_lclCntrlLmtCalculatePrd = False And j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount = 1 Then
                g_MonthForcalCulation = Mid(MonthName(DatePart("M", d_lclReadingDate)), 1, 3)
                g_YearForcalCulation = (DatePart("YYYY", d_lclReadingDate))
                d_lclXDoubleBar = FormatNumber(d_lclXDoubleBar, i_lclPrecisionInd)
                j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleNumber - 1
                cPQMS.InsertIntoControlLimitsRevision(j_lclJobs(i_lcljobIndex).l_JobSerialNumber, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_Code, d_lclLCL, d_lclUCL, d_lclXDBarCntRevTbl, d_lclLCLr, d_lclUCLr, d_lclRBarCntRevTbl, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample)

            ElseIf b_lclCntrlLmtCalculatePrd = True Then
                g_MonthForcalCulation = Mid(MonthName(DatePart("M", d_lclReadingDate)), 1, 3)
                g_YearForcalCulation = (DatePart("YYYY", d_lclReadingDate))
                d_lclXDBarCntRevTbl = FormatNumber(d_lclXDBarCntRevTbl, i_lclPrecisionInd)
                j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleNumber - 1
                cPQMS.InsertIntoControlLimitsRevision(j_lclJobs(i_lcljobIndex).l_JobSerialNumber, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_Code, d_lclLCL, d_lclUCL, d_lclXDBarCntRevTbl, d_lclLCLr, d_lclUCLr, d_lclRBarCntRevTbl, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleNumber)
                cClsCalculation.UpdateToSample(j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample, j_lclJobs(i_lcljobIndex).l_JobSerialNumber, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_Code, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample, g_MonthForcalCulation, g_YearForcalCulation)
                cClsCalculation.UpdateCpkPpkValues(g_MonthForcalCulation, g_YearForcalCulation, g_FromSample, j_lclJobs(i_lcljobIndex).l_JobSerialNumber, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_Code, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleNumber, True, d_lclRBarCntRevTbl)
                j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleNumber
                g_FromSample = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleNumber
                b_lclCntrlLmtCalculatePrd = False
            End If
        End If
        ' On every path, the open period's to-sample is stamped with the sample just saved.
        cClsCalculation.UpdateToSample(l_lclSampleNo, j_lclJobs(i_lcljobIndex).l_JobSerialNumber, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_Code, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_FromSample, g_MonthForcalCulation, g_YearForcalCulation)

        ' The sample row receives the control limits in force after any recalculation, plus the
        ' color when one was produced.
        strSQL = "Update JobSample Set LCLx = " & ReplaceCommaByDecimal(d_lclLCL) & ", " & " UCLx = " & ReplaceCommaByDecimal(d_lclUCL) & " ,  LCLr =" & ReplaceCommaByDecimal(d_lclLCLr) & "," & " UCLr = " & ReplaceCommaByDecimal(d_lclUCLr) & ""
        If SampleColorStatus <> "" Then

            strTemp = " ,ColorStatus = '" & Trim(SampleColorStatus) & "'"
            strSQL = strSQL + strTemp
        End If
        strSQL = strSQL & "  Where JobSerialNo=" & l_lclJobSerialNumber & " and " & " PartParaCode='" & s_lclParameterCode & "' and SampleNo=" & l_lclSampleNo & ""

        ExecuteNonQueryForDML(strSQL)
        ' The extra Cpk save runs only when g_Zendator is set.
        If g_Zendator Then
            SaveCpkForYTM()
        End If
        ' The display is not refreshed in common-file mode.
        If g_SellanexCommonFile = False Then DisplaySampleOrReading()
        Exit Sub
ErrHandler:
        ' The error number and text are passed to DisplayError, and none of the remaining steps
        ' run.
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


#End Region
End Class
