' Runs the reading-data form's lifecycle and its two buttons. Load chooses a layout and a folder
' name from the global mode flags. Activated sizes the frames to the primary screen's working area
' and decides whether the grid-fill timer starts. Scan starts the sampling timer and, in
' heat-treatment mode, logs the display hours and archive path to a per-day text file. The
' handlers share form-level flags: b_lclLoad, set in Load, lets Activated enable Scan and Close,
' while b_lclScanClick, set by Scan, stops later activations from doing so. Runtime errors go to
' DisplayError instead of propagating.
Option Strict Off
Option Explicit On

#Region "Imports"
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports VB = Microsoft.VisualBasic
#End Region

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that handlers in other parts of the class can attach to the grid with
    ''' Handles grdReadings.
    ''' </summary>
    Public WithEvents grdReadings As AxiGrid210_75B4A91C.AxiGrid

    'for heat treatment

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        On Error GoTo ErrHand
        Me.Close()
        Exit Sub
ErrHand:
        DisplayError(Err.Number, Err.Description)
    End Sub

    Private Sub cmdScan_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdScan.Click
        On Error GoTo ErrHand
        Dim lclObjectCreation As Object, FileName As String

        FileName = ""
        ' Frmreadingdata_Activated reads this flag and stops re-enabling Scan and Close on later
        ' activations once a scan has begun.
        b_lclScanClick = True

        ' The sampling timer starts here. Disabling Scan blocks a second start, and in
        ' heat-treatment mode Activated reads this timer's state to decide whether Scan comes
        ' back.
        tmrSFrequency.Enabled = True
        cmdScan.Enabled = False

        ' Clearing b_lclLoad in these modes is a second guard that keeps Activated from turning
        ' Scan and Close back on.
        If g_SELLANEXSanand Or g_MirabexPFocus Then
            b_lclLoad = False
        End If

        If g_HeatTreatment Then
            txtDisplayHr.Enabled = False
            txtArchPath.Enabled = False

            ' A blank box is written as 0, so the log never records an empty value for either
            ' setting.
            If txtDisplayHr.Text = "" Then
                txtDisplayHr.Text = 0
            End If

            If txtArchPath.Text = "" Then
                txtArchPath.Text = 0
            End If

            lclObjectCreation = CreateObject("Scripting.FileSystemObject")

            ' Day, month and year are joined without zero padding, so day 5 of month 3 gives a
            ' name that begins with 53.
            FileName = DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt"

            ' This runs before the two writes below, which use the same file name.
            CreateLogFileFolderFile(FileName)

            WriteLogFileForPHT(lclObjectCreation, FileName, objLanguage.GetResString(4035) & " - " & txtDisplayHr.Text)
            WriteLogFileForPHT(lclObjectCreation, FileName, objLanguage.GetResString(4057) & " - " & txtArchPath.Text)
        End If
        btnStopBuzzer.Focus()
        Exit Sub
ErrHand:
        DisplayError(Err.Number, Err.Description)
    End Sub

    Private Sub frmReadingData_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        On Error GoTo ErrHand

        ' All widths come from the primary screen's working area, with 18-pixel insets for the
        ' inner controls. The legend sits 25 pixels above the bottom edge, and the grid frame
        ' takes the height left after the legend plus 80.
        FraScan.Width = (Screen.PrimaryScreen.WorkingArea.Width) - 18
        FraGrid.Width = FraScan.Width
        grdReadings.Width = FraGrid.Width - 18
        fraLegend.Width = FraScan.Width
        SSTFileStatus.Width = FraScan.Width - 18

        fraLegend.Top = (Screen.PrimaryScreen.WorkingArea.Height) - (fraLegend.Height) - 25
        FraGrid.Height = (Screen.PrimaryScreen.WorkingArea.Height) - ((fraLegend.Height) + 80)

        ' In plain mode, the grid-fill timer starts on each activation until b_lclTmrForGrid is
        ' set. Heat-treatment mode also needs b_lclCancel to be clear. The other listed flags
        ' start it whenever this branch is reached.
        If Not b_lclTmrForGrid And Not g_HeatTreatment And Not g_MirabexMySQL And Not g_Telrevex And Not g_OPCServer Then
            tmrToFillGrid.Enabled = True
        Else
            If Not b_lclTmrForGrid And g_HeatTreatment Then
                If Not b_lclCancel Then
                    tmrToFillGrid.Enabled = True
                End If
            Else
                If g_SELLANEXSanand Or g_MirabexMySQL Or g_Telrevex Or g_OPCServer Then
                    tmrToFillGrid.Enabled = True
                End If

            End If
        End If

        If g_SellanexCommonFile And Not g_ExcelSCL Then
            ' The 500-unit margin is taken in twips and converted back to pixels.
            grdReadings.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraGrid.Height) - 500)
        Else
            ' Each outer array and its inner array are cut to a single element, so element 0
            ' exists for later code.
            ReDim Preserve s_AllFstArrayFile(0)
            ReDim Preserve s_ScanFstArrayFile(0)
            ReDim Preserve s_UnscanFstArrayFile(0)

            ReDim Preserve s_AllFstArrayFile(0).s_AllTwoArrayFile(0)
            ReDim Preserve s_ScanFstArrayFile(0).s_ScanTwoArrayFile(0)
            ReDim Preserve s_UnscanFstArrayFile(0).s_UnscanTwoArrayFile(0)
        End If
        ' Both buttons start disabled on every activation, and the blocks below turn them back on
        ' only in specific states.
        cmdScan.Enabled = False
        cmdClose.Enabled = False

        If g_HeatTreatment And b_lclCancel Then
            ' After a cancel in heat-treatment mode, Scan returns only when the furnace button
            ' shows resource string 4062 and the sampling timer is stopped. Close comes back in
            ' either case.
            If (cmdFurnaceStop.Text = objLanguage.GetResString(4062)) And tmrSFrequency.Enabled = True Then
                cmdScan.Enabled = False
            ElseIf (cmdFurnaceStop.Text = objLanguage.GetResString(4062)) And tmrSFrequency.Enabled = False Then
                cmdScan.Enabled = True
            End If
            cmdClose.Enabled = True
        End If

        If g_ExcelSCL Then
            ShareFolderPathArray()
            PopulateGridOnLoadForADay()
            ' The frame height is split into 35% for the file-status tabs and 60% for the grid,
            ' with the tabs placed directly under the grid. For a 1000-pixel frame that gives 350
            ' and 600.
            SSTFileStatus.Height = (FraGrid.Height / 100) * 35
            grdReadings.Height = (FraGrid.Height / 100) * 60
            SSTFileStatus.Top = grdReadings.Top + grdReadings.Height
        Else
            If g_HeatTreatment Then
                ReDim s_lclServerDetails(4)
                ' This assignment replaces the array sized just above with a copy of
                ' ServerDetails.
                s_lclServerDetails = CType(VB6.CopyArray(ServerDetails), String())
                i_lclRequestTime = RequestTime()
                ' The display hours are shown as twice the request time, so a request time of 30
                ' displays 60.
                txtDisplayHr.Text = i_lclRequestTime * 2
            End If
        End If

        If (g_SELLANEXSanand Or g_MirabexPFocus Or g_MirabexMySQL Or g_Telrevex Or g_OPCServer Or g_WhirlPool) And b_lclLoad And Not b_lclScanClick Then
            cmdScan.Enabled = True
            cmdClose.Enabled = True
        End If
        If g_MirabexPFocus Then
            grdReadings.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraGrid.Height) - 500)
        End If

        Exit Sub
ErrHand:
        DisplayError(Err.Number, Err.Description)
    End Sub

    Private Sub frmReadingData_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing this form ends the whole application, not just the window.
        Application.Exit()
    End Sub

    Private Sub frmReadingData_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Call DisplayHelp(1098, Me)
    End Sub
    Private Sub frmReadingData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHand
        Me.Top = 0
        Me.Left = 0
        GetLabels()

        i_lclSSTabIndex = 0
        FLstCSV.Visible = False
        b_lclAutomatic = True
        b_lclInitGrid = True
        tmrSFrequency.Enabled = False
        l_lclLastSReadingsForPpk = 30
        l_lclLastSSamplesForCpk = 25

        ' A second running copy reports the error, and End then stops the process at once without
        ' raising closing events.
        If PrevInstance() Then
            RaiseErrorsMultiLang(ModCommon.PROQMSErrorsMultiLang.ErrPrevInstanceMessage)
            End
        End If

        Call GetCompanyInfo()
        ' Access delimits date literals with #, while the other back ends use a single quote.
        If gblBackEnd = "ACCESS" Then
            gblDatePreSuffix = "#"
        Else
            gblDatePreSuffix = "'"
        End If

        ' Only the first matching branch runs. It sets the layout, the label visibility and
        ' s_lclAppFolderName for the active mode.
        If g_SellanexCommonFile And Not g_ExcelSCL And Not g_HeatTreatment And Not g_WhirlPool Then

            SSTFileStatus.Visible = False
            Call GetDataInArray()

            If Not g_SELLANEXSanand And Not g_MirabexMySQL And Not g_Telrevex And Not g_OPCServer And Not g_WhirlPool Then
                s_lclAppFolderName = "\SellanexCsvFiles"
            Else
                s_lclAppFolderName = ""
            End If
            VisibleLabelTextBox(False)
        ElseIf g_SellanexCommonFile And Not g_ExcelSCL And g_HeatTreatment Then
            b_lclFormLoad = True
            SSTFileStatus.Visible = False
            Call GetDataInArray()
            s_lclAppFolderName = "\HeatTreatment"
            VisibleLabelTextBox(True)
            CheckFurnaceStatus()

        ElseIf g_SellanexCommonFile And g_ExcelSCL Then
            ' ReDim(3) makes four slots, but only slot 0 is created and placed on the first tab
            ' page.
            ReDim DgvFileStatus(3)
            DgvFileStatus(0) = New DataGridView

            DgvFileStatus(0).Visible = True
            DgvFileStatus(0).Left = VB6.TwipsToPixelsX(180) - 6
            DgvFileStatus(0).Top = 10
            DgvFileStatus(0).Width = SSTFileStatus.Width
            DgvFileStatus(0).ReadOnly = True

            SSTFileStatus.TabPages(0).Controls.Add(DgvFileStatus(0))

            Call ColAssign(DgvFileStatus(0))
            s_lclAppFolderName = "\SCLExcelFiles"
            VisibleLabelTextBox(False)
        ElseIf g_MirabexPFocus Then
            SSTFileStatus.Visible = False
            Call ExcelSCLGridRelated()
            VisibleLabelTextBox(False)
        ElseIf g_MirabexMySQL Or g_Telrevex Or g_OPCServer Or g_WhirlPool Then
            SSTFileStatus.Visible = False
            ' Grid setup here depends on the part-sequence value being 0, except under the last
            ' listed flag, which always runs it.
            If gblMirabexMySQLPartSeq = 0 Or g_WhirlPool Then
                Call ExcelSCLGridRelated()
            End If
            grdReadings.Height = FraGrid.Height - 30
            VisibleLabelTextBox(False)
            s_lclAppFolderName = ""
        End If

        If g_SELLANEXSanand Or g_MirabexMySQL Or g_Telrevex Or g_OPCServer Then
            If g_SELLANEXSanand Then
                Me.Text = objLanguage.GetResString(4377)
            ElseIf g_MirabexMySQL Then
                Me.Text = objLanguage.GetResString(4434)
            ElseIf g_Telrevex Then
                Me.Text = objLanguage.GetResString(4690)
            ElseIf g_OPCServer Then
                Me.Text = objLanguage.GetResString(4691)
            End If
            cmdScan.Text = objLanguage.GetResString(4378)
        End If

        If g_SELLANEXSanand Or g_MirabexPFocus Or g_MirabexMySQL Or g_Telrevex Or g_OPCServer Or g_WhirlPool Then
            b_lclLoad = True
        End If

        ' b_lclLoad is set just above for these same flags, so this test always passes for them
        ' and both buttons start enabled.
        If (g_SELLANEXSanand Or g_MirabexPFocus Or g_MirabexMySQL Or g_Telrevex Or g_OPCServer Or g_WhirlPool) And b_lclLoad Then
            cmdScan.Enabled = True
            cmdClose.Enabled = True
        End If

        If g_MirabexCompressorAssembly Then
            FillParaListForABS()
        End If

        ' If b_FormClose is set by this point, the form closes from inside Load, and FormClosed
        ' then exits the application.
        If b_FormClose Then
            Me.Close()
        End If

        Exit Sub

ErrHand:
        DisplayError(Err.Number, Err.Description)
    End Sub


End Class
