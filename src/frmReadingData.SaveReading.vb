' Stores one instrument reading for a job parameter. It works out the sample number from the rows
' already in JobReading. It then adjusts the value (absolute value for listed codes, setting
' offset, optional truncation), takes the reading date and time from the active interface flags,
' validates the reading, and writes JobReading, CorrectiveAction and EventRemarks rows as
' conditions require. Job data arrives through j_lclJobs(JobInd).JobPrameters(ParaInd) and is
' copied into fields declared outside this method, which the helpers it calls work from. The
' result goes to the parameter's grid row, coloured against control and specification limits;
' afterwards online charts refresh and a full sample is closed through UpdateSample.
Imports System.Data
Imports System.Math
Imports System.Data.Odbc
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reading is the raw value as text; if it is not numeric, d_lclReading keeps whatever it held
    ''' before the call. DispReading, when given, replaces the numeric value shown in the grid, and
    ''' s_NotConsideredData is written as an event remark only in heat-treatment mode.
    ''' </summary>
    Private Sub SaveReading(ByVal Reading As String, ByVal ParaInd As Short, ByVal JobInd As Short, Optional ByVal DispReading As String = "", Optional ByVal s_NotConsideredData As String = "")
        Dim GraphSampleSize As Boolean
        Dim SampleExistFlag As Boolean
        Dim InRangeflag As Boolean
        Dim s_DBVariable As String
        Dim rsGetMinMax As DataSet
        Dim ReadingNo As String = ""
        Dim bestCase_Msg As String
        Dim bestCase_res As String
        Dim Arr_TrendData() As String
        Dim Arr_MirabexSignals As String
        Dim TimeString As String = ""
        Dim j As Integer
        Dim i_lclSignalNo1 As Integer
        Dim i_lclSignalNo As Integer
        Dim i_lclGridRow As Short
        Dim m_lclAckChannelNo As String
        Dim s_lclsubcode As String
        Dim s_lclsampleCode As String
        Dim s_CSVFileReadingDate As String
        Dim s_CSVFileReadingTime As String = ""

        j = 0
        i_lclSignalNo1 = 0
        i_lclSignalNo = 0

        ' Every runtime error from here on, including failed conversions of dates or grid text,
        ' jumps to ReadingError, which reports it and ends the method without the steps that
        ' follow.
        On Error GoTo ReadingError

        SampleExistFlag = False
        d_lclSettingValue = 0
        m_lclAckChannelNo = ""
        GraphSampleSize = True
        bestCase_Msg = ""
        bestCase_res = ""

        ' The grid row is taken from the parameter record, not from the grid's current row, so the
        ' reading always lands on the row bound to this parameter.
        i_lclGridRow = j_lclJobs(JobInd).JobPrameters(ParaInd).i_GridRow
        i_lclCurrentRow = i_lclGridRow

        l_lclJobSerialNumber = j_lclJobs(JobInd).l_JobSerialNumber
        s_lclJobStartdate = j_lclJobs(JobInd).S_JobStartDate
        s_lclJobStartTime = j_lclJobs(JobInd).S_JobStartTime

        s_lclMachineNo = j_lclJobs(JobInd).S_MachineNo
        s_lclParameterCode = j_lclJobs(JobInd).JobPrameters(ParaInd).S_Code
        d_lclSettingValue = j_lclJobs(JobInd).JobPrameters(ParaInd).d_SettingValue
        s_lclOneSidedIndicator = j_lclJobs(JobInd).JobPrameters(ParaInd).S_OneSidedInd

        ' When g_Ofm is False the stored precision is one more than the job's value. When it is
        ' True the job's value is used unchanged, and it is also the digit count for the
        ' truncation further down.
        If g_Ofm = False Then
            i_lclPrecisionInd = j_lclJobs(JobInd).JobPrameters(ParaInd).i_PrecisionInd + 1
        Else
            i_lclPrecisionInd = j_lclJobs(JobInd).JobPrameters(ParaInd).i_PrecisionInd
        End If
        i_lclSampleSize = j_lclJobs(JobInd).JobPrameters(ParaInd).i_SampleSize
        i_lclReadingSrNo = j_lclJobs(JobInd).JobPrameters(ParaInd).i_ReadingNumber

        d_lclLSL = j_lclJobs(JobInd).JobPrameters(ParaInd).d_LSLvalue
        d_lclUSL = j_lclJobs(JobInd).JobPrameters(ParaInd).d_USLvalue
        d_lclLCL = j_lclJobs(JobInd).JobPrameters(ParaInd).d_LCLx
        d_lclUCL = j_lclJobs(JobInd).JobPrameters(ParaInd).d_UCLx
        g_MonthYearForCntrlLmtCal = j_lclJobs(JobInd).JobPrameters(ParaInd).S_MonthYearForCal
        g_MonthYearForCpkCal = j_lclJobs(JobInd).JobPrameters(ParaInd).S_MonthYearForCpkCal
        g_FromSample = j_lclJobs(JobInd).JobPrameters(ParaInd).I_FromSample

        Dim Sql As String
        Dim Sql1 As String
        Dim rsGetMaxSampleNo As DataSet
        ' Finds the highest sample number already stored for this job serial and parameter code.
        ' Together with the next query, this decides whether the new reading opens a new sample or
        ' joins the last one.
        Sql = "Select Max(JR.SampleNo) as MaxSampleNo from JobReading JR where " & _
                " JR.JobSerialNo=" & l_lclJobSerialNumber & " and " & _
                " JR.PartParaCode='" & Replace(s_lclParameterCode, "'", "''") & "'"
        rsGetMaxSampleNo = DataSetReturn(Sql)
        If rsGetMaxSampleNo.Tables(0).Rows.Count > 0 Then
            ' A NULL maximum means no readings exist yet for this parameter, so numbering starts
            ' at sample 1.
            If IsDBNull(rsGetMaxSampleNo.Tables(0).Rows(0).Item("MaxSampleNo")) Then
                l_lclSampleNo = 1
            Else
                Sql1 = "Select Max(JR.ReadingSerialNo) as MaxReadingSrNo from JobReading JR where "
                Sql1 = Sql1 & " JR.JobSerialNo=" & l_lclJobSerialNumber & " and " & _
                " JR.PartParaCode='" & Replace(s_lclParameterCode, "'", "''") & "' "
                Sql1 = Sql1 & " and JR.Sampleno=" & rsGetMaxSampleNo.Tables(0).Rows(0).Item("MaxSampleNo").ToString & ""
                rsGetMinMax = DataSetReturn(Sql1)
                If rsGetMinMax.Tables(0).Rows.Count > 0 Then
                    ' Example with sample size 5: last sample 4 already has reading serial 5, so
                    ' the new reading goes to sample 5. If its highest serial is 3, the reading
                    ' stays in sample 4. If the highest serial is above the sample size, or the
                    ' second query returns no row, l_lclSampleNo keeps the value it had before
                    ' this call.
                    If rsGetMinMax.Tables(0).Rows(0).Item("MaxReadingSrNo") = i_lclSampleSize Then
                        l_lclSampleNo = rsGetMaxSampleNo.Tables(0).Rows(0).Item("MaxSampleNo").ToString + 1
                    Else
                        If rsGetMinMax.Tables(0).Rows(0).Item("MaxReadingSrNo").ToString < i_lclSampleSize Then
                            l_lclSampleNo = rsGetMaxSampleNo.Tables(0).Rows(0).Item("MaxSampleNo").ToString
                        End If
                    End If
                End If
            End If
        End If
        rsGetMaxSampleNo.Dispose()
        ' For unit ANG the current d_lclReading is passed to ConvertDecToAngle here, before the
        ' new Reading text has been parsed below.
        If j_lclJobs(JobInd).JobPrameters(ParaInd).S_UOM = "ANG" Then
            ConvertDecToAngle(d_lclReading)
        End If
        s_lcl100PercentInsp = j_lclJobs(JobInd).JobPrameters(ParaInd).S_100PercentInsp

        m_lclAckChannelNo = j_lclJobs(JobInd).JobPrameters(ParaInd).S_AckChannelNo

        If IsNumeric(Reading) = True Then
            d_lclReading = CDbl(Reading)
        End If

        ' Only parameter codes listed in arr_ListPfParaForAbs are made positive, and only when
        ' g_MirabexCompressorAssembly is set. This happens before the setting value is added, so a
        ' reading of -0.2 with setting 1.0 becomes 0.2 + 1.0 = 1.2, not 0.8.
        If g_MirabexCompressorAssembly Then
            If arr_ListPfParaForAbs.IndexOf(j_lclJobs(JobInd).JobPrameters(ParaInd).S_Code) <> -1 Then
                d_lclReading = System.Math.Abs(d_lclReading)
            End If
        End If

        'Addition of Setting Value.
        d_lclReading = d_lclReading + d_lclSettingValue

        ' The running sum for the parameter is updated here with the setting value included,
        ' before truncation and before ValidateIndividualReading runs.
        j_lclJobs(JobInd).JobPrameters(ParaInd).d_XBarSums = j_lclJobs(JobInd).JobPrameters(ParaInd).d_XBarSums + d_lclReading

        'Reason : As per precision in standard , some reading send with more precision, which has to remove.
        'reason: in gr_Batchpont ofm precision is taken as 3 for temp, 4 for volt, 5 for pre.

        If g_Ofm = True Then
            Dim Sr_lclReading As String
            Dim ctr As Short

            ' The conversion to text and back truncates rather than rounds. With 12.345678 and
            ' precision 3, the "." is at position 3, Mid keeps 3 + 3 = 6 characters, giving
            ' "12.345". A value without a decimal point is left unchanged.
            Sr_lclReading = d_lclReading
            ctr = InStr(1, Sr_lclReading, ".")
            If ctr > 0 Then Sr_lclReading = Mid(Sr_lclReading, 1, (ctr + i_lclPrecisionInd))
            d_lclReading = Sr_lclReading
        End If

        'Reason : For getting current time
        If g_SellanexCommonFile And Not g_HeatTreatment And Not g_MirabexMySQL And Not g_Telrevex Then
            ' In automatic mode the date and time come from the CSV fields filled by the caller.
            ' Dashes become slashes for CSV files, a date still holding dashes is reparsed, and
            ' the result is normalised to MM/dd/yyyy. In manual mode the current time and date are
            ' used and the reading is always marked for storing.
            If b_lclAutomatic = True Then
                s_CSVFileReadingTime = VB6.Format(s_lclCSVFileReadingTime, "hh:mm:ss AM/PM")
                s_CSVFileReadingTime = Replace(s_CSVFileReadingTime, ".", ":")
                If g_SellanexCsvFile = True Then
                    s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "-", "/")
                    s_CSVFileReadingDate = s_lclCSVFileReadingDate
                Else
                    s_CSVFileReadingDate = s_lclCSVFileReadingDate
                End If
                If s_CSVFileReadingDate.Contains("-") = True Then
                    s_CSVFileReadingDate = Convert.ToDateTime(s_CSVFileReadingDate)
                End If
                s_CSVFileReadingDate = Format(CDate(s_CSVFileReadingDate), "MM/dd/yyyy")
            Else
                ' Replacing "." with ":" makes the stored time use colons even where the formatted
                ' time separator is a dot.
                s_CSVFileReadingTime = VB6.Format(TimeOfDay, "HH:MM:SS AM/PM")
                s_CSVFileReadingTime = Replace(s_CSVFileReadingTime, ".", ":")
                Dim time As DateTime = Now
                s_CSVFileReadingDate = time.Date
                b_lclDumpReading = True
            End If
            ' d_lclReadingDate is the parsed date used later for SQL dates outside the common-file
            ' path, so a date string that cannot be parsed raises an error here and nothing is
            ' stored.
            d_lclReadingDate = Convert.ToDateTime(s_CSVFileReadingDate)
        ElseIf g_MirabexPFocus = True Then
            ' This path takes date and time from the CSV fields without checking automatic mode,
            ' and always marks the reading for storing.
            s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "-", "/")
            s_CSVFileReadingDate = s_lclCSVFileReadingDate
            s_CSVFileReadingTime = VB6.Format(s_lclCSVFileReadingTime, "HH:MM:SS AM/PM")
            s_CSVFileReadingTime = Replace(s_CSVFileReadingTime, ".", ":")
            d_lclReadingDate = Convert.ToDateTime(s_CSVFileReadingDate)
            s_lclReadingTime = s_CSVFileReadingTime
            b_lclDumpReading = True
        ElseIf g_MirabexMySQL = True Or g_Telrevex = True Or g_OPCServer = True Then
            ' The date is first brought to year-month-day order and then given slashes, so
            ' Convert.ToDateTime parses an unambiguous yyyy/mm/dd string.
            s_lclCSVFileReadingDate = VB6.Format(s_lclCSVFileReadingDate, "yyyy-mm-dd")
            s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "-", "/")
            s_CSVFileReadingDate = s_lclCSVFileReadingDate
            s_CSVFileReadingTime = VB6.Format(s_lclCSVFileReadingTime, "HH:MM:SS AM/PM")
            d_lclReadingDate = Convert.ToDateTime(s_CSVFileReadingDate)
            s_lclReadingTime = s_CSVFileReadingTime
        Else
            ' With no interface flag set, the reading time already held in s_lclReadingTime is
            ' reused with its dots turned into colons.
            s_CSVFileReadingTime = s_lclReadingTime
            s_CSVFileReadingTime = Replace(s_lclReadingTime, ".", ":")
        End If

        'No need to check frequency for these interfaces.
        If j_lclJobs(0).JobPrameters(0).S_InterFaceCode <> "ESYA" And j_lclJobs(0).JobPrameters(0).S_InterFaceCode <> "TATACSV" Then
            ' The interface code is read from the first job's first parameter, not from
            ' JobInd/ParaInd. Because And binds tighter than Or, the test means (serial number
            ' above 1 and not g_Omron) or b_IsProtoControl. When ElapseSampleFreq returns False,
            ' the reading is validated and shown but not numbered or stored.
            If Val(j_lclJobs(JobInd).JobPrameters(ParaInd).S_SerialNo) > 1 And g_Omron = False Or b_IsProtoControl = True Then
                GraphSampleSize = ElapseSampleFreq(JobInd, ParaInd)
            End If
        End If

        ' A rejected reading puts the last accepted value, or 0 if none was kept, back into the
        ' grid cell and leaves before any numbering, database write or chart update.
        If ValidateIndividualReading(m_lclAckChannelNo, i_lclGridRow) = False Then

            If j_lclJobs(JobInd).JobPrameters(ParaInd).d_LastReading <> "" Then
                d_lclReading = j_lclJobs(JobInd).JobPrameters(ParaInd).d_LastReading
            Else
                d_lclReading = 0
            End If
            grdReadings.CellValue(i_lclGridRow, "Reading") = d_lclReading
            Exit Sub
        Else

            ' Only readings that pass validation become the fallback value for the next rejection.
            j_lclJobs(JobInd).JobPrameters(ParaInd).d_LastReading = d_lclReading
            'Reason : Should not insert duplicate record where readingno=0 / Setting reading no by getting reading No from grid instead of Class.

            ReadingNo = grdReadings.CellValue(i_lclGridRow, "ReadingNo")
            ' The grid's ReadingNo cell must hold "serial/size", for example "3/5", which splits
            ' into subcode "3" and sample code "5". Text without a slash makes Mid receive a
            ' negative length and raises an error, which goes to the handler.
            s_lclsubcode = Mid(ReadingNo, 1, ((InStr(1, ReadingNo, "/")) - 1))
            s_lclsampleCode = Mid(ReadingNo, InStr(1, ReadingNo, "/") + 1)

            If b_lclAutomatic = False Then
                b_lclDumpReading = True
            End If
            If GraphSampleSize = True Then
                ' The serial restarts at 1 when the grid shows none, zero, or a full sample; with
                ' "5/5" the next reading is 1, and with "3/5" it is 4. The serial is only
                ' reassigned when the reading is being stored; otherwise the value loaded from the
                ' parameter record stays.
                If Trim(s_lclsubcode) = "" OrElse Trim(s_lclsubcode) = "0" OrElse CShort(s_lclsubcode) >= CShort(s_lclsampleCode) Then
                    If b_lclDumpReading = True Then
                        i_lclReadingSrNo = 1
                    End If
                Else
                    If b_lclDumpReading = True Then
                        i_lclReadingSrNo = CShort(s_lclsubcode) + 1
                    End If
                End If
                j_lclJobs(JobInd).JobPrameters(ParaInd).i_ReadingNumber = i_lclReadingSrNo
                ' The new label is built from the configured sample size, not from the size parsed
                ' from the grid text.
                ReadingNo = CStr(i_lclReadingSrNo) & "/" & CStr(i_lclSampleSize)

                InRangeflag = False
                ' Readings within the specification limits, bounds included, skip the
                ' corrective-action block entirely.
                If d_lclReading <= d_lclUSL And d_lclReading >= d_lclLSL Then
                Else
                    ' ******** Storing Time For reading wich are not in range *****
                    TimeString = VB6.Format(TimeOfDay, "HH:MM:SS AM/PM")
                    TimeString = Replace(TimeString, ".", ":")
                    ' *************************************************************
                    SampleExistFlag = CheckSampleNoExist(l_lclJobSerialNumber, s_lclParameterCode, l_lclSampleNo, 0)
                    If SampleExistFlag = False Then

                        ' The job header values are copied again into the shared fields here
                        ' because the INSERT below reads them and not j_lclJobs directly.
                        s_lclWorkOrderNumber = j_lclJobs(JobInd).s_WorkOrderNumber
                        s_lclJobStartdate = j_lclJobs(JobInd).S_JobStartDate
                        s_lclWorkOrderDate = j_lclJobs(JobInd).s_WorkOrderDate
                        s_lclPartcode = j_lclJobs(JobInd).s_PartCode
                        s_lclProcessCode = j_lclJobs(JobInd).s_ProcessCode
                        l_lclJobSerialNumber = j_lclJobs(JobInd).l_JobSerialNumber
                        s_lclBatchNo = j_lclJobs(JobInd).s_Batchno
                        s_lclMachineNo = j_lclJobs(JobInd).S_MachineNo
                        s_lclJobStartTime = j_lclJobs(JobInd).S_JobStartTime
                        ' The three INSERT builders differ only in the Manned value: 'N' for
                        ' unmanned SQL Server stations, 'Y' for manned ones, and a computed N/Y
                        ' for other back ends. Levels is always '2' and Trend always 0. Any column
                        ' change must be made in all three.
                        If gblBackEnd = "SQLSERVER" Then
                            If b_lclMannedStation = False Then
                                If b_lclDumpReading = True And Not s_lclCurrentChart = "PCT" Then
                                    s_DBVariable = "Insert into CorrectiveAction(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned)"
                                    s_DBVariable = s_DBVariable & " values ('" & Replace(Trim$(s_lclWorkOrderNumber), "'", "''") & "'," & ChangeDateFormat(s_lclJobStartdate) & ",'" & gblLocalHostName & "',"
                                    s_DBVariable = s_DBVariable & "" & ChangeDateFormat(s_lclWorkOrderDate) & ",'" & Replace(Trim$(s_lclPartcode), "'", "''") & "','" & Replace(Trim$(s_lclProcessCode), "'", "''") & "'," & Trim$(l_lclJobSerialNumber) & ","
                                    s_DBVariable = s_DBVariable & "'" & Replace(Trim$(s_lclBatchNo), "'", "''") & "','" & Replace(Trim$(s_lclMachineNo), "'", "''") & "','" & Replace(Trim$(s_lclParameterCode), "'", "''") & "','" & Replace(Trim(s_lclJobStartTime), "'", "''") & "',"

                                    s_DBVariable = s_DBVariable & "'" & 2 & "'," & 0 & "," & l_lclSampleNo & ","
                                    s_DBVariable = s_DBVariable & ""
                                    ' For common-file interfaces without heat treatment, the
                                    ' sample date falls back to today when the CSV date is empty,
                                    ' and the time falls back to the moment the out-of-range
                                    ' reading was seen. Other interfaces use the parsed reading
                                    ' date and time.
                                    s_DBVariable = s_DBVariable & IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, IIf(s_CSVFileReadingDate = "", ChangeDateFormat(Now.Date), ChangeDateFormat(s_CSVFileReadingDate)), ChangeDateFormat(d_lclReadingDate)) & ","
                                    s_DBVariable = s_DBVariable & "'" & Replace(CStr(IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, IIf(s_CSVFileReadingTime = "", TimeString, s_CSVFileReadingTime), s_CSVFileReadingTime)), "'", "''") & "',"
                                    s_DBVariable = s_DBVariable & "'N')"
                                End If
                            Else
                                If b_lclDumpReading = True And Not s_lclCurrentChart = "PCT" Then
                                    s_DBVariable = "Insert into CorrectiveAction(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned)"
                                    s_DBVariable = s_DBVariable & " values ('" & Replace(Trim$(s_lclWorkOrderNumber), "'", "''") & "'," & ChangeDateFormat(s_lclJobStartdate) & ",'" & gblLocalHostName & "', "
                                    s_DBVariable = s_DBVariable & "" & ChangeDateFormat(s_lclWorkOrderDate) & ",'" & Replace(Trim$(s_lclPartcode), "'", "''") & "','" & Replace(Trim$(s_lclProcessCode), "'", "''") & "'," & Trim$(l_lclJobSerialNumber) & ","
                                    s_DBVariable = s_DBVariable & "'" & Replace(Trim$(s_lclBatchNo), "'", "''") & "','" & Replace(Trim$(s_lclMachineNo), "'", "''") & "','" & Replace(Trim$(s_lclParameterCode), "'", "''") & "','" & Replace(Trim(s_lclJobStartTime), "'", "''") & "',"

                                    s_DBVariable = s_DBVariable & "'" & 2 & "'," & 0 & "," & l_lclSampleNo & ","
                                    s_DBVariable = s_DBVariable & " "
                                    s_DBVariable = s_DBVariable & IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, IIf(s_CSVFileReadingDate = "", ChangeDateFormat(Now.Date), ChangeDateFormat(s_CSVFileReadingDate)), ChangeDateFormat(d_lclReadingDate)) & ","
                                    s_DBVariable = s_DBVariable & "'" & Replace(CStr(IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, IIf(s_CSVFileReadingTime = "", TimeString, s_CSVFileReadingTime), s_CSVFileReadingTime)), "'", "''") & "',"
                                    s_DBVariable = s_DBVariable & "'Y')"
                                End If
                            End If
                        Else
                            If b_lclDumpReading = True And Not s_lclCurrentChart = "PCT" Then
                                s_DBVariable = "Insert into CorrectiveAction(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned)"
                                s_DBVariable = s_DBVariable & " values ('" & Replace(Trim$(s_lclWorkOrderNumber), "'", "''") & "'," & ChangeDateFormat(s_lclJobStartdate) & ",'" & gblLocalHostName & "',"
                                s_DBVariable = s_DBVariable & "" & ChangeDateFormat(s_lclWorkOrderDate) & ",'" & Replace(Trim$(s_lclPartcode), "'", "''") & "','" & Replace(Trim$(s_lclProcessCode), "'", "''") & "'," & Trim$(l_lclJobSerialNumber) & ","
                                s_DBVariable = s_DBVariable & "'" & Replace(Trim$(s_lclBatchNo), "'", "''") & "','" & Replace(Trim$(s_lclMachineNo), "'", "''") & "','" & Replace(Trim$(s_lclParameterCode), "'", "''") & "','" & Replace(Trim(s_lclJobStartTime), "'", "''") & "',"

                                s_DBVariable = s_DBVariable & "'" & 2 & "'," & 0 & "," & l_lclSampleNo & ","

                                s_DBVariable = s_DBVariable & IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, IIf(s_CSVFileReadingDate = "", ChangeDateFormat(Now.Date), ChangeDateFormat(s_CSVFileReadingDate)), ChangeDateFormat(d_lclReadingDate)) & ","

                                s_DBVariable = s_DBVariable & "'" & Replace(CStr(IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, IIf(s_CSVFileReadingTime = "", TimeString, s_CSVFileReadingTime), s_CSVFileReadingTime)), "'", "''") & "',"

                                s_DBVariable = s_DBVariable & "'" & IIf(b_lclMannedStation = False, "N", "Y") & "')"
                            End If
                        End If
                        ' This guard matches the one around each builder, so the statement runs
                        ' only when one of them has filled s_DBVariable.
                        If b_lclDumpReading = True And Not s_lclCurrentChart = "PCT" Then
                            ExecuteNonQueryForDML(s_DBVariable)
                        End If
                    End If
                End If
                If b_lclDumpReading = True Then
                    If grdReadings.CurRow <> 0 Then
                        ' For one-sided lower parameters under pre-control, a reading above the
                        ' best sample asks two questions through RaiseErrorsMultiLang. Any answer
                        ' other than 6 to either question ends the method before the reading is
                        ' stored or shown. Accepting both makes this reading the new best sample
                        ' and saves it.
                        If s_lclOneSidedIndicator = "L" And CheckForPreControl(grdReadings.CurRow) Then
                            cGeneral.DisplaySignal = True
                            d_lclBestSample = BestSample()
                            If d_lclReading > d_lclBestSample Then
                                bestCase_Msg = RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgBeyondLimits)
                                If bestCase_Msg <> CStr(6) Then
                                    Exit Sub
                                Else
                                    bestCase_res = RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgUpdateBestSample)
                                    If bestCase_res <> CStr(6) Then
                                        Exit Sub
                                    Else
                                        d_lclBestSample = d_lclReading
                                        UpdateBestSample(j_lclJobs(JobInd).s_WorkOrderNumber, j_lclJobs(JobInd).s_WorkOrderDate, j_lclJobs(JobInd).s_PartCode, j_lclJobs(JobInd).s_ProcessCode)
                                    End If
                                End If
                            End If
                        ElseIf CheckForPreControl(grdReadings.CurRow) Then
                            cGeneral.DisplaySignal = True
                            If Not b_lclAutomatic And grdReadings.CellValue(grdReadings.CurRow, 6) >= 4 Then
                            End If
                        End If
                    End If
                    ' The two JobReading builders differ only in the Variation column, which is
                    ' added when g_Ofm is set. Its value comes from the Variation call, which
                    ' fills d_lclVariation first. Either way the column list and the value list
                    ' are built under identical conditions, so both must be changed together or
                    ' the column count breaks.
                    If g_Ofm = False Then
                        If g_SellanexCommonFile = True Or g_MirabexPFocus = True Or g_MirabexMySQL = True Or g_Telrevex = True Or g_OPCServer = True Then
                            s_DBVariable = " Insert into JobReading (Reading, SampleNo, JobSerialNo, PartParaCode, "
                            s_DBVariable = s_DBVariable & "  JobStartDate, JobStartTime, ReadingSerialNo, ReadingDate, ReadingTime,HomogenizationInd"
                            ' BatchNo is left out for heat treatment, the TXTWABC instrument type
                            ' and OPC server input; when included, the CSV batch number is cut to
                            ' its first 20 characters.
                            If g_HeatTreatment = False And s_lclInstrumentType <> "TXTWABC" And g_OPCServer = False Then
                                s_DBVariable = s_DBVariable & ",BatchNo"
                            End If
                            If g_ExcelScl = True Then
                                s_DBVariable = s_DBVariable & ",RollNo,Operator,ReadingMode)"
                            Else
                                s_DBVariable = s_DBVariable & ",Operator,ReadingMode)"
                            End If
                            ' ReplaceCommaByDecimal is applied to the reading so the SQL number
                            ' uses a decimal point regardless of regional settings.
                            s_DBVariable = s_DBVariable & " values (" & ReplaceCommaByDecimal(d_lclReading) & ", " & l_lclSampleNo & ","
                            s_DBVariable = s_DBVariable & "" & CStr(l_lclJobSerialNumber) & ", '" & Replace(s_lclParameterCode, "'", "''") & "'," & ChangeDateFormat(s_lclJobStartdate) & ","
                            s_DBVariable = s_DBVariable & "'" & Replace(s_lclJobStartTime, "'", "''") & "'," & i_lclReadingSrNo & ","
                            s_DBVariable = s_DBVariable & _
                            IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, ChangeDateFormat(s_CSVFileReadingDate), ChangeDateFormat(d_lclReadingDate)) & ","
                            s_DBVariable = s_DBVariable & "'" & Replace(s_CSVFileReadingTime, "'", "''") & "'" & "," & "'N'"
                            If g_HeatTreatment = False And s_lclInstrumentType <> "TXTWABC" And g_OPCServer = False Then
                                s_DBVariable = s_DBVariable & ",'" & Replace(Mid(s_lclCSVBatchNo, 1, 20), "'", "''") & "'"
                            End If
                            If g_ExcelScl Then
                                s_DBVariable = s_DBVariable & ",'" & Replace(s_lclRollNo, "'", "''") & "','" & "ADMIN" & "','A')"
                            Else
                                s_DBVariable = s_DBVariable & ",'" & "ADMIN" & "','A')"
                            End If
                            ExecuteNonQueryForDML(s_DBVariable)
                        End If
                        s_lclTimeTest = s_CSVFileReadingTime

                        Dim Logintime As DateTime = Now
                        Dim Logindate As Date
                        Logindate = Logintime.Date
                        Dim LoginTime_temp As String
                        LoginTime_temp = s_CSVFileReadingTime

                        'Reason : for inserting reading on Userchoice
                        InsertEventRemarkForMachineEvent(l_lclJobSerialNumber, s_lclParameterCode, i_lclReadingSrNo, l_lclSampleNo, ReplaceCommaByDecimal(d_lclReading), Now.Date, s_CSVFileReadingTime, gblLoggedInUser, Logindate, LoginTime_temp)
                    Else
                        Call Variation(d_lclReading, d_lclLSL, d_lclUSL, i_lclGridRow)

                        If g_SellanexCommonFile = True Or g_MirabexPFocus = True Or g_MirabexMySQL = True Or g_Telrevex = True Or g_OPCServer = True Then
                            s_DBVariable = " Insert into JobReading (Reading, SampleNo, JobSerialNo, PartParaCode,  JobStartDate, JobStartTime, ReadingSerialNo, ReadingDate, ReadingTime,HomogenizationInd,Variation"
                            If g_HeatTreatment = False And s_lclInstrumentType <> "TXTWABC" And g_OPCServer = False Then
                                s_DBVariable = s_DBVariable & ",BatchNo"
                            End If
                            If g_ExcelScl = True Then
                                s_DBVariable = s_DBVariable & ",RollNo,Operator,ReadingMode)"
                            Else
                                s_DBVariable = s_DBVariable & ",Operator,ReadingMode)"
                            End If
                            s_DBVariable = s_DBVariable & " values (" & ReplaceCommaByDecimal(d_lclReading) & ", " & l_lclSampleNo & ","
                            s_DBVariable = s_DBVariable & "  " & CStr(l_lclJobSerialNumber) & ", '" & Replace(s_lclParameterCode, "'", "''") & "'," & ChangeDateFormat(s_lclJobStartdate) & ","
                            s_DBVariable = s_DBVariable & "'" & Replace(s_lclJobStartTime, "'", "''") & "'," & i_lclReadingSrNo & ","
                            s_DBVariable = s_DBVariable & _
                            IIf(g_SellanexCommonFile = True And g_HeatTreatment = False, "" & ChangeDateFormat(s_CSVFileReadingDate), ChangeDateFormat(d_lclReadingDate)) & ","
                            s_DBVariable = s_DBVariable & "'" & Replace(s_CSVFileReadingTime, "'", "''") & "'" & "," & "'N'," & ReplaceCommaByDecimal(d_lclVariation)
                            If g_HeatTreatment = False And s_lclInstrumentType <> "TXTWABC" And g_OPCServer = False Then
                                s_DBVariable = s_DBVariable & ",'" & Replace(Mid(s_lclCSVBatchNo, 1, 20), "'", "''") & "'"
                            End If
                            If g_ExcelScl Then
                                s_DBVariable = s_DBVariable & ",'" & Replace(s_lclRollNo, "'", "''") & "','" & "ADMIN" & "','A')"
                            Else
                                s_DBVariable = s_DBVariable & ",'" & "ADMIN" & "','A')"
                            End If
                            ExecuteNonQueryForDML(s_DBVariable)
                        End If


                        Dim Logintime_1 As DateTime = Now
                        Dim Logindate_1 As Date
                        Logindate_1 = Logintime_1.Date
                        Dim LoginTime_temp1 As String
                        LoginTime_temp1 = s_CSVFileReadingTime
                        InsertEventRemarkForMachineEvent(l_lclJobSerialNumber, s_lclParameterCode, i_lclReadingSrNo, l_lclSampleNo, ReplaceCommaByDecimal(d_lclReading), Now.Date, s_CSVFileReadingTime, gblLoggedInUser, Now.Date, s_CSVFileReadingTime)
                    End If

                    ' In heat-treatment mode, any non-blank text about data left out is kept as an
                    ' EventRemarks row tied to this reading. Its remark date and time are the
                    ' reading's own, and the user is ADMIN.
                    If g_HeatTreatment = True And Not Trim(s_NotConsideredData) = "" Then
                        s_DBVariable = "Insert Into EventRemarks(JobSerialno,ReadingSerialNo,PartParaCode,SampleNo,Remarks,Reading, "
                        s_DBVariable = s_DBVariable & " ReadingDate,ReadingTime,USERCODE,RemarksDate,RemarksTime,MachineEvent,SrNo) "
                        s_DBVariable = s_DBVariable & " values(" & l_lclJobSerialNumber & "," & CStr(i_lclReadingSrNo) & ",'" & Replace(s_lclParameterCode, "'", "''") & "',"
                        s_DBVariable = s_DBVariable & " " & l_lclSampleNo & ", '" & Replace(s_NotConsideredData, "'", "''") & "',"
                        s_DBVariable = s_DBVariable & " " & ReplaceCommaByDecimal(d_lclReading) & "," & ChangeDateFormat(d_lclReadingDate) & ","
                        s_DBVariable = s_DBVariable & " '" & Replace(s_CSVFileReadingTime, "'", "''") & "','" & "ADMIN" & "'," & ChangeDateFormat(d_lclReadingDate) & ", "
                        s_DBVariable = s_DBVariable & " '" & Replace(s_CSVFileReadingTime, "'", "''") & "','N',0)"
                        ExecuteNonQueryForDML(s_DBVariable)
                    End If

                    ' Records when this reading was stored for the parameter, after all inserts
                    ' have succeeded.
                    j_lclJobs(JobInd).JobPrameters(ParaInd).v_lclStartTime = Now
                End If
            End If
        End If
        If g_MirabexTrend Then
            ' The history holds at most 8 entries: once it has more than 7, the oldest is dropped
            ' before the new one is added. Each entry is "reading|date|time|sampleNo", so index 1
            ' is the date, 2 the time and 3 the sample number.
            If j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList.Count > 7 Then
                j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList.RemoveAt(0)
            End If
            j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList.Add(d_lclReading & "|" & s_CSVFileReadingDate & "|" & _
                   s_CSVFileReadingTime & "|" & l_lclSampleNo)
            ' Pass Array Of Previous Reading to Trend Function and get Result If Trend Returns Value 2/5 Then 
            ' Keep Going In Loop To Check Same Trend For Next Signal.
            ' If Returns Value Inreasing/Decreasing Trend Chart On Signal 6/7 Then
            i_lclSignalNo = 0
            Arr_MirabexSignals = ""

            Arr_MirabexSignals = RaiseMirabexTrend(JobInd, ParaInd)

            ' A result of "0" means no trend signal. Otherwise the fifth field selects the signal:
            ' 2 gives 31 and 5 gives 32, and any other value records nothing.
            If Arr_MirabexSignals <> "0" Then
                Arr_TrendData = Split(Arr_MirabexSignals, "|")
                If Arr_TrendData(4) = 2 Then
                    i_lclSignalNo = 31
                ElseIf Arr_TrendData(4) = 5 Then
                    i_lclSignalNo = 32
                End If

                If i_lclSignalNo > 0 Then
                    TrendForMirabex(JobInd, ParaInd, i_lclSignalNo, Arr_TrendData(3), j_lclJobs(JobInd).S_JobStartDate, j_lclJobs(JobInd).S_JobStartTime, j_lclJobs(JobInd).s_WorkOrderDate, j_lclJobs(JobInd).s_PartCode, j_lclJobs(JobInd).s_WorkOrderNumber, j_lclJobs(JobInd).s_ProcessCode, Arr_TrendData(1), Arr_TrendData(2), j_lclJobs(JobInd).S_MachineNo, gblLocalHostName, IIf(s_lclBatchNo = "", 0, s_lclBatchNo), 1, IIf(b_lclMannedStation = True, "Y", "N"))
                End If

            End If
            ' Rising and falling trends are checked independently of the signal above, so one
            ' reading can record several trend signals. Both use the newest history entry for
            ' sample, date and time.
            If IncreasingMirabexTrend(JobInd, ParaInd) Then
                i_lclSignalNo = 33
                Arr_TrendData = Split(j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList(j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList.Count - 1), "|")
                TrendForMirabex(JobInd, ParaInd, i_lclSignalNo, Arr_TrendData(3), j_lclJobs(JobInd).S_JobStartDate, j_lclJobs(JobInd).S_JobStartTime, j_lclJobs(JobInd).s_WorkOrderDate, j_lclJobs(JobInd).s_PartCode, j_lclJobs(JobInd).s_WorkOrderNumber, j_lclJobs(JobInd).s_ProcessCode, Arr_TrendData(1), Arr_TrendData(2), j_lclJobs(JobInd).S_MachineNo, gblLocalHostName, IIf(s_lclBatchNo = "", 0, s_lclBatchNo), 1, IIf(b_lclMannedStation = True, "Y", "N"))
            End If
            If DecreasingMirabexTrend(JobInd, ParaInd) Then
                Arr_TrendData = Split(Arr_MirabexSignals, "|")
                i_lclSignalNo = 34
                Arr_TrendData = Split(j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList(j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList.Count - 1), "|")
                TrendForMirabex(JobInd, ParaInd, i_lclSignalNo, Arr_TrendData(3), j_lclJobs(JobInd).S_JobStartDate, j_lclJobs(JobInd).S_JobStartTime, j_lclJobs(JobInd).s_WorkOrderDate, j_lclJobs(JobInd).s_PartCode, j_lclJobs(JobInd).s_WorkOrderNumber, j_lclJobs(JobInd).s_ProcessCode, Arr_TrendData(1), Arr_TrendData(2), j_lclJobs(JobInd).S_MachineNo, gblLocalHostName, IIf(s_lclBatchNo = "", 0, s_lclBatchNo), 1, IIf(b_lclMannedStation = True, "Y", "N"))
            End If
        End If
        ' The grid shows DispReading when given; otherwise it shows the stored value, converted to
        ' degrees text for unit ANG.
        If DispReading <> "" Then
            grdReadings.CellValue(i_lclGridRow, "Reading") = DispReading
        Else
            If j_lclJobs(JobInd).JobPrameters(ParaInd).S_UOM = "ANG" Then
                ConvertDecToAngle(d_lclReading)
                grdReadings.CellValue(i_lclGridRow, "Reading") = S_ConvertDegree
            Else
                grdReadings.CellValue(i_lclGridRow, "Reading") = d_lclReading
            End If
        End If

        If GraphSampleSize = True Then
            grdReadings.CellValue(i_lclGridRow, "ReadingNo") = ReadingNo
        End If

        ' The SampleNo cell shows the parameter's stored l_SampleNumber, which this method does
        ' not update, rather than l_lclSampleNo.
        grdReadings.CellValue(i_lclGridRow, "SampleNo") = j_lclJobs(JobInd).JobPrameters(ParaInd).l_SampleNumber

        ' The colour checks run in order and later ones overwrite earlier ones. With LSL 10, LCL
        ' 11, UCL 14 and USL 15: 12 stays lime, 14.5 turns yellow and 15.2 turns red. In the last
        ' two cases the buzzer sounds if its checkbox is ticked.
        If d_lclReading >= d_lclLCL And d_lclReading <= d_lclUCL Then
            grdReadings.CellBackColor(i_lclGridRow, "Reading") = CUInt(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Lime))
        End If

        ' Reading between the control limit and the specification limit.
        If (d_lclReading <= d_lclUSL And d_lclReading > d_lclUCL) Or (d_lclReading >= d_lclLSL And d_lclReading < d_lclLCL) Then
            ' Pre-control charts do not get the yellow warning colour, but the buzzer still sounds
            ' for them.
            If s_lclCurrentChart <> "PCT" Then
                grdReadings.CellBackColor(i_lclGridRow, "Reading") = CUInt(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Yellow))
            End If
            ' Temp code to allow buzzer to continuously ring untill user stops it.
            If ChkBuzzer.Checked = True Then
                Call BuzzerSound(True)
            End If
        End If

        If d_lclReading > d_lclUSL Or d_lclReading < d_lclLSL Then
            grdReadings.CellBackColor(i_lclGridRow, "Reading") = CUInt(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red))
            ' Temp code to allow buzzer to continuously ring untill user stops it.
            If ChkBuzzer.Checked = True Then
                Call BuzzerSound(True)
            End If
        End If
        ' Chart and sample updates happen only for readings that passed the frequency check and
        ' were marked for storing.
        If GraphSampleSize = False Then Exit Sub
        If b_lclDumpReading = False Then
            Exit Sub
        Else
            ' For PCT charts b_lclSignalPassed is held True, and the current row is set, only
            ' while UpdateOnlineChart runs, then cleared.
            If j_lclJobs(JobInd).JobPrameters(ParaInd).S_OnlineChart = "XMR" Or j_lclJobs(JobInd).JobPrameters(ParaInd).S_OnlineChart = "XCHT" Or j_lclJobs(JobInd).JobPrameters(ParaInd).S_OnlineChart = "PCT" Then
                If j_lclJobs(JobInd).JobPrameters(ParaInd).S_OnlineChart = "PCT" Then
                    b_lclSignalPassed = True
                    cGeneral.CurrentRow = i_lclGridRow
                End If
                Call UpdateOnlineChart()
            End If
            If j_lclJobs(JobInd).JobPrameters(ParaInd).S_OnlineChart = "PCT" Then
                b_lclSignalPassed = False
            End If

            ' Reaching the sample size, for example serial 5 of 5, closes the sample. The next
            ' reading then restarts at serial 1 and goes to the following sample number.
            If i_lclReadingSrNo = i_lclSampleSize Then
                Call UpdateSample()
            End If
        End If
        ' This exit keeps a successful run from falling into the error handler below.
        Exit Sub
ReadingError:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub
End Class
