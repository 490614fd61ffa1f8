Option Strict Off
Option Explicit On

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    Private Sub GetDataInArray()
        Dim i_Loopvar1 As Short
        Dim i_LoopVar2 As Short
        Dim Arrjobdetails(,) As String
        Dim ArrParameters(,) As String
        Dim rs As DataSet
        Dim rs1 As DataSet
        Dim i_lclRowCount As Short
        Dim i_Jobcount As Short
        Dim s_GetReadingsQry As String
        Dim s_SelJobQuery As String
        Dim s_JobSerialNos As String
        Dim i As Integer
        Dim j As Integer
        Dim s_ImportSql As String

        s_JobSerialNos = ""
        s_ImportSql = ""
        i = 0
        j = 0

        Err.Clear()
        On Error GoTo ErrHandler

        ' For each ProcessCode, this query finds the highest JobSerialNo for the part at this
        ' station and server, leaving out imported jobs. The GROUP BY gives one row per process
        ' code, so the comma list built below has no repeats.
        If g_MirabexMySQL = True Or (g_Telrevex = True And gblMirabexMySQLPartSeq <> 0) Then
            s_ImportSql = " Select j.ProcessCode,Max(JobSerialNo) From job j"
            s_ImportSql = s_ImportSql & " Where " & " j.PartNo = " & " '" & s_lclExcelPartCode & "'" & " and " & " j.stationno = " & " '" & IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName) & "' "
            s_ImportSql = s_ImportSql & " and (j.ImportedJob<>'Y' or j.ImportedJob is null)  "
            s_ImportSql = s_ImportSql & " and j.serverid = " & " '" & gblServer & "' "
            s_ImportSql = s_ImportSql & "  group by " & " j.ProcessCode"

            rs1 = DataSetReturn(s_ImportSql)

            For i = 0 To rs1.Tables(0).Rows.Count - 1
                If i = 0 Then
                    s_JobSerialNos = rs1.Tables(0).Rows(i)(1).ToString()
                Else
                    s_JobSerialNos = s_JobSerialNos + "," + rs1.Tables(0).Rows(i)(1).ToString()
                End If
            Next

            rs1.Dispose()
        End If

        ' The job query keeps jobs at this station that have no JobParameter row with a fixture
        ' code for the same start date and time. Each source flag below then narrows the result
        ' further.
        s_SelJobQuery = " SELECT "
        If g_SELLANEXLorrevel = True Then
            s_SelJobQuery = s_SelJobQuery + " Top 1"
        End If
        s_SelJobQuery = s_SelJobQuery + " job.workorderno, job.partno, job.processcode, job.machineno, 0, job.batchno, "
        s_SelJobQuery = s_SelJobQuery + " job.jobserialno,job.JobStartDate,job.JobStartTime,job.WorkOrderDate,job.QapProcessSeqNo"

        s_SelJobQuery = s_SelJobQuery & " from job "
        s_SelJobQuery = s_SelJobQuery & " Where job.jobserialno not in (select jobserialno from JobParameter jp  where "
        s_SelJobQuery = s_SelJobQuery & " jp.jobserialno = jobserialno and jp.fixtureCode IS NOT NULL and "
        s_SelJobQuery = s_SelJobQuery & " jp.jobstartdate = job.jobstartdate and  jp.jobstarttime = job.jobstarttime ) and "
        s_SelJobQuery = s_SelJobQuery & " job.stationno = " & " '" & IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName) & "'"

        ' An import monitor reads only jobs marked ImportedJob 'Y'. Every other monitor reads jobs
        ' that are not marked 'Y', including those where the column is null.
        If b_lclIsImportMonitor = True Then
            s_SelJobQuery = s_SelJobQuery & " and ImportedJob='Y'"
        Else
            s_SelJobQuery = s_SelJobQuery & " and (ImportedJob<>'Y' or ImportedJob is null)"
        End If

        If g_SellanexEngineCSVFile = True Then
            ' g_PartCode and the ExcelSCL part and machine values are placed inside IN (...) as
            ' they are. They must therefore already be comma lists in valid SQL form.
            s_SelJobQuery = s_SelJobQuery & " and PartNo in ( " & g_PartCode & ")"
        End If
        If g_ExcelSCL = True Then
            s_SelJobQuery = s_SelJobQuery & " and PartNo in (" & s_lclExcelPartCode & ") and  MachineNo in (" & s_lclExcelMachineNo & ")"
        End If
        If g_SELLANEXLorrevel = True Then
            s_SelJobQuery = s_SelJobQuery & " and PartNo = " & " '" & s_lclExcelPartCode & "'" & " And TableNames = '" & s_lclTableName & "'"
        End If
        If g_MirabexMySQL = True Or (g_Telrevex = True And gblMirabexMySQLPartSeq <> 0) Then
            s_SelJobQuery = s_SelJobQuery & " and PartNo = " & " '" & s_lclExcelPartCode + "' "
            ' When the grouped query returned no serial numbers, the serial filter is dropped and
            ' only PartNo limits the jobs.
            If s_JobSerialNos.ToString() <> "" Then
                s_SelJobQuery = s_SelJobQuery & " and Jobserialno in (" & s_JobSerialNos & ")"
            End If
        End If
        If g_MirabexPFocus = True Or (g_Telrevex = True And gblMirabexMySQLPartSeq = 0) Or g_OPCServer = True Or g_WhirlPool = True Then
            ' Non-empty entries of s_lclJobSerialNo are appended to s_lclJobSerNo with commas. If
            ' the list ends up empty, the IN () clause makes the query fail, and control goes to
            ' ErrHandler.
            For i_Loopvar1 = 0 To s_lclJobSerialNo.Length - 1
                If s_lclJobSerialNo(i_Loopvar1) <> "" Then
                    If s_lclJobSerNo = "" Then
                        s_lclJobSerNo = s_lclJobSerialNo(i_Loopvar1).ToString()
                    Else
                        s_lclJobSerNo = s_lclJobSerNo & "," & s_lclJobSerialNo(i_Loopvar1).ToString()
                    End If
                End If
            Next
            ' i_Loopvar1 is reset because it is reused below as the row index into Arrjobdetails.
            i_Loopvar1 = 0
            s_SelJobQuery = s_SelJobQuery & " and job.Jobserialno in (" & s_lclJobSerNo & ")"
        End If
        ' Jobs are ordered newest serial first, so Top 1 in the Lorrevel case picks the latest
        ' job.
        s_SelJobQuery = s_SelJobQuery & " and job.serverid = " & " '" & gblServer & "' order by job.jobserialno desc"

        rs = DataSetReturn(s_SelJobQuery)
        ' When no jobs are found, b_lclTmrForGrid is set True and nothing is loaded. Only the
        ' sources not named in the condition show the no-jobs message.
        If rs.Tables(0).Rows.Count() = 0 Then
            If g_ExcelSCL = False And g_SELLANEXLorrevel = False And g_MirabexMySQL = False And g_Telrevex = False And g_OPCServer = False Then
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgNoJobsForMonitoring, "", "", 0, 0, "", "")
            End If
            b_lclTmrForGrid = True
            Exit Sub
        Else
            b_lclTmrForGrid = False
        End If

        If rs.Tables(0).Rows.Count() > 0 Then
            ReDim Arrjobdetails(rs.Tables(0).Rows.Count(), 9)
        End If

        i_lclRowCount = rs.Tables(0).Rows.Count()


        ' This first pass only counts the parameter rows of every job, so ArrParameters can be
        ' sized before the second pass fills it with the same query.
        For i = 0 To rs.Tables(0).Rows.Count() - 1
            s_GetReadingsQry = "Select jp.workorderno,jp.partno,jp.partparacode,  "
            s_GetReadingsQry = s_GetReadingsQry & " partparameter.partparadescription,'LastSampleDt','LastSampleTime', "
            s_GetReadingsQry = s_GetReadingsQry & "'NoOfReadings',jp.PartParaType,0,jp.jobserialno, "
            s_GetReadingsQry = s_GetReadingsQry & " jp.ReadingMode,jp.CentPercentInspInd, "
            s_GetReadingsQry = s_GetReadingsQry & " jp.InstrumentNo,Jp.InstrumentType,Jp.MappedSequence from "
            s_GetReadingsQry = s_GetReadingsQry & " jobparameter jp, partparameter ,WoQapParameter WP where "
            s_GetReadingsQry = s_GetReadingsQry & " WP.workorderno = jp.workorderno  and WP.workorderDate = jp.workorderDate"
            s_GetReadingsQry = s_GetReadingsQry & " and WP.PartNo = jp.PartNo  and WP.ProcessCode = jp.ProcessCode"
            s_GetReadingsQry = s_GetReadingsQry & " and WP.partparacode = jp.partparacode  and jp.partparacode = partparameter.partparacode "
            s_GetReadingsQry = s_GetReadingsQry & " and jp.jobserialno = " & rs.Tables(0).Rows(i).Item("JobSerialNo").ToString & ""
            s_GetReadingsQry = s_GetReadingsQry & " order by jp.jobserialno Desc,Wp.partparaSeqNo"
            rs1 = DataSetReturn(s_GetReadingsQry)
            i_Jobcount = i_Jobcount + rs1.Tables(0).Rows.Count
            rs1.Dispose()
        Next
        i_lcljobCount = i_lclRowCount

        ' Bounds given to ReDim are upper bounds, so each array gets one spare empty last row.
        ' AddJobs relies on that row: it takes UBound as the count and loops to UBound - 1.
        ReDim Arrjobdetails(i_lclRowCount, 9)
        ReDim ArrParameters(i_Jobcount, 3)

        For i = 0 To rs.Tables(0).Rows.Count() - 1

            ' Column order is: 0 serial, 1 start time, 2 start date, 3 work order no, 4 work order
            ' date, 5 batch, 6 part, 7 process, 8 machine. AddJobs reads the same positions, and
            ' column 9 stays unused.
            Arrjobdetails(i_Loopvar1, 0) = rs.Tables(0).Rows(i).Item("JobSerialNo").ToString
            Arrjobdetails(i_Loopvar1, 1) = rs.Tables(0).Rows(i).Item("jobstarttime").ToString
            Arrjobdetails(i_Loopvar1, 2) = rs.Tables(0).Rows(i).Item("JobStartDate").ToString
            Arrjobdetails(i_Loopvar1, 3) = rs.Tables(0).Rows(i).Item("WorkOrderNo").ToString
            Arrjobdetails(i_Loopvar1, 4) = rs.Tables(0).Rows(i).Item("WorkOrderDate").ToString
            Arrjobdetails(i_Loopvar1, 5) = rs.Tables(0).Rows(i).Item("BatchNo").ToString
            Arrjobdetails(i_Loopvar1, 6) = rs.Tables(0).Rows(i).Item("PartNo").ToString
            Arrjobdetails(i_Loopvar1, 7) = rs.Tables(0).Rows(i).Item("ProcessCode").ToString
            Arrjobdetails(i_Loopvar1, 8) = rs.Tables(0).Rows(i).Item("MachineNo").ToString
            i_Loopvar1 = i_Loopvar1 + 1
            s_GetReadingsQry = "Select jp.workorderno,jp.partno,jp.partparacode,  "
            s_GetReadingsQry = s_GetReadingsQry & "partparameter.partparadescription,'LastSampleDt','LastSampleTime', "
            s_GetReadingsQry = s_GetReadingsQry & "'NoOfReadings',jp.PartParaType,0,jp.jobserialno, "
            s_GetReadingsQry = s_GetReadingsQry & " jp.ReadingMode,jp.CentPercentInspInd, jp.InstrumentNo,Jp.InstrumentType,Jp.MappedSequence "
            s_GetReadingsQry = s_GetReadingsQry & " from jobparameter jp, partparameter ,WoQapParameter WP where"
            s_GetReadingsQry = s_GetReadingsQry & " WP.workorderno = jp.workorderno and WP.workorderDate = jp.workorderDate "
            s_GetReadingsQry = s_GetReadingsQry & " and WP.PartNo = jp.PartNo  and WP.ProcessCode = jp.ProcessCode"
            s_GetReadingsQry = s_GetReadingsQry & " and WP.partparacode = jp.partparacode  and jp.partparacode = partparameter.partparacode "
            s_GetReadingsQry = s_GetReadingsQry & " and jp.jobserialno = " & rs.Tables(0).Rows(i).Item("JobSerialNo").ToString & ""
            s_GetReadingsQry = s_GetReadingsQry & " order by jp.jobserialno Desc,Wp.partparaSeqNo"
            rs1 = DataSetReturn(s_GetReadingsQry)
            For j = 0 To rs1.Tables(0).Rows.Count - 1
                ArrParameters(i_LoopVar2, 0) = rs1.Tables(0).Rows(j).Item("JobSerialNo").ToString
                ArrParameters(i_LoopVar2, 1) = rs1.Tables(0).Rows(j).Item("PartParaCode").ToString
                ArrParameters(i_LoopVar2, 2) = rs1.Tables(0).Rows(j).Item("PartParaDescription").ToString
                ' Column 3 normally holds each parameter's own MappedSequence. Telrevex read by
                ' parameter name instead gives every parameter the single
                ' gblVeldalixMappedReadingCol column.
                If g_Telrevex = False Or (g_Telrevex = True And g_TelrevexVertical = True) Then
                    ArrParameters(i_LoopVar2, 3) = Val(rs1.Tables(0).Rows(j).Item("MappedSequence").ToString)
                Else
                    If g_Telrevex = True And g_TelrevexVertical = False Then
                        ArrParameters(i_LoopVar2, 3) = Val(gblVeldalixMappedReadingCol)
                    End If
                End If
                i_LoopVar2 = i_LoopVar2 + 1
            Next
        Next
        ' The order matters here. j_lclJobs must be filled before PopulateReadings fills the grid,
        ' and cTrendAnalysis is sized from the grid's row count after that.
        Call AddJobs(Arrjobdetails, ArrParameters)

        SetStationType()

        Call PopulateReadings() 'Populates the Reading got in the First Call for the Job and Part Parameter.

        ReDim cTrendAnalysis(grdReadings.RowCount)

        i_lclReadingCnt = grdReadings.RowCount

        ' Callers index the analysers by grid row (from 1) and by row - 1, so 0 to RowCount are made.
        For i_lclCnt = 0 To i_lclReadingCnt
            ' Each analyser is created and has its trend settings applied before any reading
            ' reaches it.
            cTrendAnalysis(i_lclCnt) = New ClsTrendAnalysis
            cTrendAnalysis(i_lclCnt).RaisingTrendSetting()
        Next i_lclCnt
        Exit Sub

' Any failing query or step jumps here, and all later steps are skipped. That includes building
' the trend analysers.
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Turns the job and parameter arrays from GetDataInArray into j_lclJobs. Each job gets its own
    ''' JobPrameters array, and per-parameter settings are loaded through cPQMS and the form's
    ''' lookup functions.
    ''' </summary>
    Private Sub AddJobs(ByRef Jobdetails(,) As String, ByRef Parameters(,) As String)

        Err.Clear()
        On Error GoTo ErrHandler

        Dim rs As DataSet
        Dim j As Short
        Dim i As Short
        Dim i_lclJobParameterNumber As Short
        Dim i_lclNoOfrow As Short
        Dim i_lclParametercount As Short
        Dim s_GetInstrumentsQry As String

        i_lclParametercount = 0
        ' i_lclNoOfRows is a form-level count of every Parameters row scanned for every job. With
        ' 2 jobs and UBound(Parameters, 1) = 5, it ends at 10.
        i_lclNoOfRows = 0
        b_FormClose = False

        ' Jobdetails carries one spare row, so its UBound equals the job count. j_lclJobs(count)
        ' is created but left empty, and the loops stop at count - 1.
        i_lcljobCount = UBound(Jobdetails, 1)
        ReDim j_lclJobs(i_lcljobCount)

        For j = 0 To i_lcljobCount - 1
            j_lclJobs(j).l_JobSerialNumber = Jobdetails(j, 0)
            j_lclJobs(j).s_JobStartTime = Jobdetails(j, 1)
            j_lclJobs(j).s_JobStartDate = Jobdetails(j, 2)
            j_lclJobs(j).s_WorkOrderNumber = Jobdetails(j, 3)
            j_lclJobs(j).s_WorkOrderDate = Jobdetails(j, 4)
            j_lclJobs(j).s_Batchno = Jobdetails(j, 5)
            j_lclJobs(j).s_PartCode = Jobdetails(j, 6)
            j_lclJobs(j).s_ProcessCode = Jobdetails(j, 7)
            j_lclJobs(j).s_MachineNo = Jobdetails(j, 8)

            ' The job came from the Job table, so Rows(0) exists. A null SingleSwitch is stored as
            ' "N".
            s_GetInstrumentsQry = "Select SingleInstrument,SingleSwitch from Job Where JobSerialno=" & Jobdetails(j, 0)
            rs = DataSetReturn(s_GetInstrumentsQry)
            j_lclJobs(j).s_SingleInstrument = rs.Tables(0).Rows(0).Item("SingleInstrument").ToString()
            j_lclJobs(j).s_SingleSwitch = IIf(IsDBNull(rs.Tables(0).Rows(0).Item("SingleSwitch")), "N", rs.Tables(0).Rows(0).Item("SingleSwitch").ToString())
            j_lclJobs(j).i_lclInitParacount = 0
        Next

        ' The first pass counts each job's matching parameter rows. ReDim to that count leaves one
        ' spare slot, so UBound(JobPrameters) equals the real parameter count, which
        ' SaveReadingForSellanexSanand uses as l_JobParamLen and loops below.
        For j = 0 To i_lcljobCount - 1
            i_lclParametercount = 0
            For i = 0 To UBound(Parameters, 1) - 1
                If Parameters(i, 0) <> "" Then
                    If j_lclJobs(j).l_JobSerialNumber = Parameters(i, 0) Then
                        i_lclParametercount = i_lclParametercount + 1
                    End If
                End If
            Next i
            ReDim j_lclJobs(j).JobPrameters(i_lclParametercount)

        Next 'j
        i_lclJobParameterNumber = 0

        For j = 0 To i_lcljobCount - 1

            i_lclJobParameterNumber = 0

            i_lclNoOfrow = UBound(Parameters, 1)
            ' Stopping at UBound - 1 skips the spare empty row of Parameters. The "" check also
            ' skips any unfilled row.
            For i = 0 To i_lclNoOfrow - 1
                If Parameters(i, 0) <> "" Then
                    If j_lclJobs(j).l_JobSerialNumber = Parameters(i, 0) Then
                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_Code = Parameters(i, 1)
                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_ParameterDesc = Parameters(i, 2)

                        ' Under heat treatment i_MappedSeqNo stays 0. The merge in
                        ' SaveReadingForSellanexSanand always treats 0 as already present.
                        If g_HeatTreatment = False Then
                            j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_MappedSeqNo = Parameters(i, 3)
                        End If

                        ' Each of these settings is looked up separately, keyed by job serial
                        ' number and parameter code. As a result, a job with many parameters makes
                        ' many calls per job.
                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_RefJobSrNo = cPQMS.GetRefJobSrNo(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_ReadingNumberToXBar = cPQMS.GetReadingNumberToXBar(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_MonthsForCpk = cPQMS.GetMonthsForCpkCal(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_MonthsForCntrLimit = cPQMS.GetMonthsForCntrlLimitCal(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_MonthYearForCal = cPQMS.GetMonthYearFromRev(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_FromSample = cPQMS.GetFromSampleFromRev(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))
                        ' g_FromSample is overwritten for every parameter, so after the loop it
                        ' holds the value of the last parameter processed.
                        g_FromSample = j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_FromSample

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_MonthYearForCpkCal = cPQMS.GetMonthYearForCpCpkFromRev(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_CalculationMethod = cPQMS.GetCalculationMethod(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_DataExistInCntrlRevisionTbl = ChkRecordExistsInCntrlLimitRivision(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))
                        ' The online chart is loaded only in manual mode. In automatic mode
                        ' s_OnlineChart is left unset.
                        If b_lclAutomatic = False Then
                            j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_OnlineChart = GetChartForParameter(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))
                        End If
                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).d_QtyFrequecny = GetQtyFreqFromJobParameter(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_SampleUnit = GetSampleUnitFromJobParameter(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))

                        If g_OPCServer = True Then
                            ' The OPC server URL depends only on the machine, yet it is fetched
                            ' again for each parameter of the job. The precision indicator is
                            ' fetched per parameter code.
                            j_lclJobs(j).s_OPCServerUrl = GetMachineNoOPCServerUrl(j_lclJobs(j).s_MachineNo.Trim)
                            j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).i_PrecisionInd = GetPrecisionInd(j_lclJobs(j).l_JobSerialNumber, j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).s_Code)
                        End If

                        If g_MirabexTrend Then
                            ' With g_MirabexTrend set, each parameter's reading list is preloaded
                            ' here.
                            j_lclJobs(j).JobPrameters(i_lclJobParameterNumber).Arr_ReadingList = FillReadingArray(j_lclJobs(j).l_JobSerialNumber, (Parameters(i, 1)))
                        End If

                        i_lclJobParameterNumber = i_lclJobParameterNumber + 1

                    End If
                End If
                i_lclNoOfRows = i_lclNoOfRows + 1
            Next i
        Next j

        Exit Sub

' The error is shown and the sub ends. j_lclJobs may then be only partly filled.
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
End Class
