' Builds the readings grid on the reading-data form and fills it with one row per job parameter,
' reading job and parameter data from the form's j_lclJobs array. PopulateReadings lays out the
' columns once, guarded by b_lclInitGrid, and hides the bookkeeping columns on every call. It then
' walks each job and its parameters, writing each grid row number back into its parameter record.
' When Cp/Cpk display is on, RetrieveParameter recovers the parameter code from the cell text, and
' DisplayCpCpk and DisplayPpPpk return their results through form-level string fields that the
' caller copies straight away. SetStationType and ConfigurePercentage load station and
' reject-percentage settings into form fields, and every routine here sends runtime errors to
' DisplayError and exits.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports iGrid210_75B4A91C

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

    ''' <summary>
    ''' Adds the column layout the first time it runs, hides the helper columns, then adds one row
    ''' per parameter of each job from index 0 to i_lcljobCount - 1. Column keys, not positions, are
    ''' used for every later cell access, so a key added here must match the key used when rows are
    ''' filled.
    ''' </summary>
    Private Sub PopulateReadings()

        Dim i_lclGridColumnCount As Integer

        On Error GoTo ErrHandler

        ' These counters are Short, so job, parameter and row numbers above 32767 overflow and
        ' jump to ErrHandler.
        Dim i, j, k, i_lclGridrow As Short
        Dim s_lclJobnoheading As String
        i_lclGridColumnCount = 0

        'Adding the headers
        If UCase(g_WoJobCombine) = "Y" Then
            s_lclJobnoheading = "Job No." 'Description is changed based on pop value
        Else
            s_lclJobnoheading = "Work Order No."
        End If

        With grdReadings
            ' For these data sources the grid is cleared before it is filled again; otherwise this
            ' routine does not remove rows left from an earlier call.
            If g_SELLANEXLorrevel Or g_MirabexMySQL Or g_Telrevex Or g_OPCServer Then .Clear()
            .HeaderFlat = True
            ' The flag is cleared at once so the columns are created only on the first call; later
            ' calls reuse them. If the flag is False and the columns were never built, the
            ' set_ColVisible calls below fail and go to ErrHandler.
            If b_lclInitGrid = True Then
                b_lclInitGrid = False
                    .AddCol()
                    i_lclGridColumnCount += 1
                    ' The counter is raised before each set_ColKey, so it holds the index of the
                    ' column just added: JobNo is column 1 and Machine or Process is column 2.
                    .set_ColKey(i_lclGridColumnCount, "JobNo")
                    .set_ColHeaderText("JobNo", s_lclJobnoheading)
                    .set_ColHeaderTextAlign("JobNo", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("JobNo", 175)
                    .Editable = False

                    .AddCol()

                    i_lclGridColumnCount += 1
                    ' Mirabex and Telrevex use a Process column in place of Machine. The same test
                    ' is repeated when rows are filled and coloured, so both places must change
                    ' together or set_CellValue will target a key that does not exist.
                    If g_MirabexMySQL = True Or g_Telrevex = True Then
                        .set_ColKey(i_lclGridColumnCount, "Process")
                        .set_ColHeaderText("Process", "Process")
                        .set_ColHeaderTextAlign("Process", EHdrTextAlignFlags.alignLeft)
                        .set_ColWidth("Process", 140)
                    Else
                        .set_ColKey(i_lclGridColumnCount, "Machine")
                        .set_ColHeaderText("Machine", "Machine")
                        .set_ColHeaderTextAlign("Machine", EHdrTextAlignFlags.alignLeft)
                        .set_ColWidth("Machine", 140)
                    End If


                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Part")
                    .set_ColHeaderText("Part", "Part")
                    .set_ColHeaderTextAlign("Part", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Part", 140)

                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Parameter")
                    .set_ColHeaderText("Parameter", "Parameter")
                    .set_ColHeaderTextAlign("Parameter", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Parameter", 250)

                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Reading")
                    .set_ColHeaderText("Reading", "Reading")
                    .set_ColHeaderTextAlign("Reading", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Reading", 95)

                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "SampleNo")
                    .set_ColHeaderText("SampleNo", "Sample No")
                    .set_ColHeaderTextAlign("SampleNo", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("SampleNo", 80)

                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "ReadingNo")
                    .set_ColHeaderText("ReadingNo", "Reading No")
                    .set_ColHeaderTextAlign("ReadingNo", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("ReadingNo", 95)

                ' The Ofm variant shows the signed distance past the specification limit after them.
                If g_Ofm = True Then
                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Variation")
                    .set_ColHeaderText("Variation", "Variation")
                    .set_ColHeaderTextAlign("Variation", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Variation", 95)
                End If

                ' JobIndex and ParaIndex hold the loop positions i and k for each row, so a row
                ' can be traced back to j_lclJobs(i).JobPrameters(k). They and the columns after
                ' them are hidden below.
                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "JobIndex")
                .set_ColHeaderText("JobIndex", "")
                .set_ColHeaderTextAlign("JobIndex", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("JobIndex", 47)

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "ParaIndex")
                .set_ColHeaderText("ParaIndex", "")
                .set_ColHeaderTextAlign("ParaIndex", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("ParaIndex", 47)

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "JobserialNos")
                .set_ColHeaderText("JobserialNos", "JobserialNo.")
                .set_ColHeaderTextAlign("JobserialNos", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("JobserialNos", 40)

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "ReadingSwitch")
                .set_ColHeaderText("ReadingSwitch", "Switch Rd ")
                .set_ColHeaderTextAlign("ReadingSwitch", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("ReadingSwitch", 68)

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "PortNo")
                .set_ColHeaderText("PortNo", "Port No")
                .set_ColHeaderTextAlign("PortNo", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("PortNo", 40)

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "ChannelNo")
                .set_ColHeaderText("ChannelNo", "Channel No ")
                .set_ColHeaderTextAlign("ChannelNo", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("ChannelNo", 40)

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "ReadingTime")
                .set_ColHeaderText("ReadingTime", "Reading Time ")
                .set_ColHeaderTextAlign("ReadingTime", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("ReadingTime", 40)

                ' The four capability columns exist only when g_CpCpk is set, and their headers
                ' come from language resources 2082, 2084, 2371 and 2372. The hide step and the
                ' row-fill step test the same flag, because these keys are missing otherwise.
                If g_CpCpk = True Then
                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Cp")
                    .set_ColHeaderText("Cp", objLanguage.GetResString(2082))
                    .set_ColHeaderTextAlign("Cp", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Cp", 75)

                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Cpk")
                    .set_ColHeaderText("Cpk", objLanguage.GetResString(2084))
                    .set_ColHeaderTextAlign("Cpk", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Cpk", 75)

                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Pp")
                    .set_ColHeaderText("Pp", objLanguage.GetResString(2371))
                    .set_ColHeaderTextAlign("Pp", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Pp", 75)

                    .AddCol()
                    i_lclGridColumnCount += 1
                    .set_ColKey(i_lclGridColumnCount, "Ppk")
                    .set_ColHeaderText("Ppk", objLanguage.GetResString(2372))
                    .set_ColHeaderTextAlign("Ppk", EHdrTextAlignFlags.alignLeft)
                    .set_ColWidth("Ppk", 75)
                End If

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "LastReadingNo")
                .set_ColHeaderText("LastReadingNo", "Last ReadingNo")
                .set_ColHeaderTextAlign("LastReadingNo", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("LastReadingNo", 75)

                .AddCol()
                i_lclGridColumnCount += 1
                .set_ColKey(i_lclGridColumnCount, "SampleReadingNo")
                .set_ColHeaderText("SampleReadingNo", "Sample ReadingNo")
                .set_ColHeaderTextAlign("SampleReadingNo", EHdrTextAlignFlags.alignLeft)
                .set_ColWidth("SampleReadingNo", 75)
            End If
        End With
        ' Hiding runs on every call, not only when the columns are first built.
        grdReadings.set_ColVisible("JobIndex", False)
        grdReadings.set_ColVisible("ParaIndex", False)
        grdReadings.set_ColVisible("JobserialNos", False)
        grdReadings.set_ColVisible("ReadingSwitch", False)
        grdReadings.set_ColVisible("PortNo", False)
        grdReadings.set_ColVisible("ChannelNo", False)
        grdReadings.set_ColVisible("ReadingTime", False)
        If g_CpCpk = True Then
            grdReadings.set_ColVisible("Cp", False)
            grdReadings.set_ColVisible("Cpk", False)
            grdReadings.set_ColVisible("Pp", False)
            grdReadings.set_ColVisible("Ppk", False)
        End If

        grdReadings.set_ColVisible("LastReadingNo", False)
        grdReadings.set_ColVisible("SampleReadingNo", False)

        ' With a job count of zero, no rows are added and the grid holds only its headers.
        For i = 0 To i_lcljobCount - 1 Step 1
            ' The inner loop stops at j - 1, so it covers indices 0 to UBound - 1: an array with
            ' UBound 3 gives rows for parameters 0, 1 and 2. A UBound of 0 gives no rows for that
            ' job.
            j = UBound(j_lclJobs(i).JobPrameters, 1)
            For k = 0 To j - 1 Step 1
                With grdReadings
                    .AddRow()
                    ' The row just added is taken to be the last one, numbered RowCount, and that
                    ' number is used for every cell in this iteration.
                    i_lclGridrow = .RowCount
                    .set_CellValue(i_lclGridrow, "JobNo", j_lclJobs(i).s_WorkOrderNumber) 'Set Jobno here

                    If g_MirabexMySQL = True Or g_Telrevex = True Then
                        .set_CellValue(i_lclGridrow, "Process", j_lclJobs(i).s_ProcessCode)
                    Else
                        .set_CellValue(i_lclGridrow, "Machine", j_lclJobs(i).s_MachineNo)
                    End If

                    ' Only the first parameter row of each job is coloured, which marks where a
                    ' job starts. The JobNo colour cycles with the job index: i = 4 gives 4 Mod 3
                    ' = 1 and the purple RGB(207, 159, 255). The i = 0 branch gives the same
                    ' colour as the Mod 3 = 0 case. In Process mode the Process cell always gets
                    ' RGB(255, 138, 138).
                    If g_SellanexCommonFile = True And k = 0 Then

                        If i = 0 Then
                            .set_CellBackColor(i_lclGridrow, "JobNo", RGB(255, 196, 225))
                            If g_MirabexMySQL = True Or g_Telrevex = True Then
                                .set_CellBackColor(i_lclGridrow, "Process", RGB(255, 138, 138))
                            Else
                                .set_CellBackColor(i_lclGridrow, "Machine", RGB(255, 196, 225))
                            End If

                        ElseIf (i Mod 3 = 0) Then
                            .set_CellBackColor(i_lclGridrow, "JobNo", RGB(255, 196, 225))
                            If g_MirabexMySQL = True Or g_Telrevex = True Then
                                .set_CellBackColor(i_lclGridrow, "Process", RGB(255, 138, 138))
                            Else
                                .set_CellBackColor(i_lclGridrow, "Machine", RGB(255, 196, 225))
                            End If

                        ElseIf (i Mod 3 = 1) Then
                            .set_CellBackColor(i_lclGridrow, "JobNo", RGB(207, 159, 255))
                            If g_MirabexMySQL = True Or g_Telrevex = True Then
                                .set_CellBackColor(i_lclGridrow, "Process", RGB(255, 138, 138))
                            Else
                                .set_CellBackColor(i_lclGridrow, "Machine", RGB(207, 159, 255))
                            End If

                        ElseIf (i Mod 3 = 2) Then
                            .set_CellBackColor(i_lclGridrow, "JobNo", RGB(255, 138, 138))
                            If g_MirabexMySQL = True Or g_Telrevex = True Then
                                .set_CellBackColor(i_lclGridrow, "Process", RGB(255, 138, 138))
                            Else
                                .set_CellBackColor(i_lclGridrow, "Machine", RGB(255, 138, 138))
                            End If

                        End If

                    End If

                    .set_CellValue(i_lclGridrow, "Part", j_lclJobs(i).s_PartCode)
                    ' The cell text is "code || description". RetrieveParameter splits on "||" to
                    ' get the code back, so changing this separator breaks the Cp and Pp lookups.
                    .set_CellValue(i_lclGridrow, "Parameter", j_lclJobs(i).JobPrameters(k).s_Code & " || " & j_lclJobs(i).JobPrameters(k).s_ParameterDesc)

                    .set_CellValue(i_lclGridrow, "JobserialNos", j_lclJobs(i).l_JobSerialNumber)
                    ' Stores the grid row in the parameter record so other code can reach this row
                    ' directly from the job array.
                    j_lclJobs(i).JobPrameters(k).i_GridRow = i_lclGridrow

                    .set_CellValue(i_lclGridrow, "JobIndex", i)
                    .set_CellValue(i_lclGridrow, "ParaIndex", k)

                    If g_CpCpk = True Then

                        ' The serial number and parameter code are read back from the grid cells
                        ' just written. DisplayCpCpk blanks its output fields before querying, so
                        ' a failed or empty lookup leaves the Cp and Cpk cells blank rather than
                        ' showing the previous row's values.
                        DisplayCpCpk(grdReadings.get_CellValue(i_lclGridrow, "JobserialNos"), RetrieveParameter(grdReadings.get_CellValue(i_lclGridrow, "Parameter")))
                        .set_CellValue(i_lclGridrow, "Cp", s_lclGrdReadingsCp)
                        .set_CellValue(i_lclGridrow, "Cpk", s_lclGrdReadingsCpk)


                        DisplayPpPpk(grdReadings.get_CellValue(i_lclGridrow, "JobserialNos"), RetrieveParameter(grdReadings.get_CellValue(i_lclGridrow, "Parameter")))
                        .set_CellValue(i_lclGridrow, "Pp", s_lclGrdReadingsPp)
                        .set_CellValue(i_lclGridrow, "Ppk", s_lclGrdReadingsPpk)
                    End If

                End With
            Next k
        Next i
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Looks up the JobParameter row for one job serial number and parameter code. It puts the
    ''' LastCp and LastCpk values into s_lclGrdReadingsCp and s_lclGrdReadingsCpk, formatted to at
    ''' most four decimals, so 1.333333 becomes 1.3333. When no row matches, both fields stay empty.
    ''' </summary>
    Private Sub DisplayCpCpk(ByRef i_JobSerialNo As Integer, ByRef s_ParameterName As String)
        Dim s_lclSql As String
        Dim Rs_lclJobParameter As DataSet
        On Error GoTo ErrHandler
        s_lclSql = ""
        s_lclGrdReadingsCp = ""
        s_lclGrdReadingsCpk = ""
        ' Single quotes in the code are doubled so that it stays inside the SQL string literal.
        s_lclSql = "Select Cp,Cpk,LastCp,LastCpk from JobParameter where jobserialno=" & i_JobSerialNo & " and PartParaCode='" & Replace(s_ParameterName, "'", "''") & "'"
        Rs_lclJobParameter = DataSetReturn((s_lclSql))
        With Rs_lclJobParameter
            If .Tables(0).Rows.Count > 0 Then
                s_lclGrdReadingsCp = VB6.Format(Rs_lclJobParameter.Tables(0).Rows(0).Item("LastCp").ToString, "###0.####")
                s_lclGrdReadingsCpk = VB6.Format(Rs_lclJobParameter.Tables(0).Rows(0).Item("LastCpk").ToString, "###0.####")
            End If
        End With

        Rs_lclJobParameter.Dispose()
        s_lclSql = ""
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub

    ''' <summary>
    ''' Works the same way as DisplayCpCpk, but puts LastPp and LastPpk into s_lclGrdReadingsPp and
    ''' s_lclGrdReadingsPpk. Both fields are reset first, so they are empty when there is no match.
    ''' </summary>
    Private Sub DisplayPpPpk(ByRef i_JobSerialNo As Integer, ByRef s_ParameterName As String)
        Dim s_lclSql As String
        Dim Rs_lclJobParameter As DataSet
        On Error GoTo ErrHandler
        s_lclSql = ""
        s_lclGrdReadingsPp = ""
        s_lclGrdReadingsPpk = ""
        s_lclSql = "Select Pp,Ppk,LastPp,LastPpk from JobParameter where jobserialno=" & i_JobSerialNo & " and PartParaCode='" & Replace(s_ParameterName, "'", "''") & "'"
        Rs_lclJobParameter = DataSetReturn((s_lclSql))
        With Rs_lclJobParameter
            If .Tables(0).Rows.Count > 0 Then
                s_lclGrdReadingsPp = VB6.Format(Rs_lclJobParameter.Tables(0).Rows(0).Item("LastPp").ToString, "###0.####")
                s_lclGrdReadingsPpk = VB6.Format(Rs_lclJobParameter.Tables(0).Rows(0).Item("LastPpk").ToString, "###0.####")
            End If
        End With

        Rs_lclJobParameter.Dispose()
        s_lclSql = ""
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub

    ''' <summary>
    ''' Returns the trimmed text before the first "||". For "P01 || Diameter", InStr gives 5, Mid
    ''' takes 4 characters, "P01 ", and Trim returns "P01".
    ''' </summary>
    Private Function RetrieveParameter(ByRef s_ParaCodeNDescription As String) As String
        Dim s_ParaCode As String
        On Error GoTo ErrHandler
        s_ParaCode = ""

        ' If the text has no "||", InStr returns 0 and Mid gets a length of -1. That raises an
        ' error, which jumps to ErrHandler, and the function then returns the empty s_ParaCode.
        s_ParaCode = Mid(s_ParaCodeNDescription, 1, InStr(1, s_ParaCodeNDescription, "||") - 1)
        Return Trim(s_ParaCode)
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
        Return s_ParaCode
    End Function

    ''' <summary>
    ''' Reads the LocalMachine row whose StationNo equals this host's name. It sets
    ''' s_lclAckParallelPort when ParallelPort is not null, and b_lclMannedStation from the Manned
    ''' column. With no matching row, the station is treated as unmanned and the port value is left
    ''' as it was.
    ''' </summary>
    Private Sub SetStationType()
        Dim Rs_lclLocalMachine As DataSet
        Dim s_lclSql As String
        On Error GoTo ErrHandler
        s_lclSql = " "
        s_lclSql = "Select ParallelPort,Manned from LocalMachine where  StationNo = '" & Replace(gblLocalHostName, "'", "''") & "'"
        Rs_lclLocalMachine = DataSetReturn((s_lclSql))

        With Rs_lclLocalMachine
            If .Tables(0).Rows.Count > 0 Then
                If IsDBNull(Rs_lclLocalMachine.Tables(0).Rows(0).Item("ParallelPort")) = False Then
                    s_lclAckParallelPort = Rs_lclLocalMachine.Tables(0).Rows(0).Item("ParallelPort").ToString
                End If
                If IsDBNull(Rs_lclLocalMachine.Tables(0).Rows(0).Item("Manned")) = False Then
                    ' Only an exact "Y" counts as manned; "y", "N" or any other text gives False.
                    b_lclMannedStation = Rs_lclLocalMachine.Tables(0).Rows(0).Item("Manned").ToString = "Y"
                Else
                    ' A null Manned value turns into an empty string, so this comparison with "N"
                    ' is False and the station is marked unmanned.
                    b_lclMannedStation = Rs_lclLocalMachine.Tables(0).Rows(0).Item("Manned").ToString = "N"
                End If
            Else
                b_lclMannedStation = False
            End If
        End With

        Rs_lclLocalMachine.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Reads only the first row of ConfigurableParameter. RejectReadingPercentage is converted
    ''' implicitly into i_lclPercent, which Option Strict Off allows. A null value or an empty table
    ''' leaves i_lclPercent unchanged, and text that cannot be converted goes to ErrHandler.
    ''' </summary>
    Private Sub ConfigurePercentage()
        Dim Rs_lclConfigurePara As DataSet
        Dim s_lclSql As String

        On Error GoTo ErrHandler
        s_lclSql = ""
        s_lclSql = "Select * from ConfigurableParameter"
        Rs_lclConfigurePara = DataSetReturn((s_lclSql))
        With Rs_lclConfigurePara
            If .Tables(0).Rows.Count > 0 Then
                If IsDBNull(Rs_lclConfigurePara.Tables(0).Rows(0).Item("RejectReadingPercentage")) = False Then
                    i_lclPercent = Rs_lclConfigurePara.Tables(0).Rows(0).Item("RejectReadingPercentage").ToString
                End If
            End If
        End With
        Rs_lclConfigurePara.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

End Class
