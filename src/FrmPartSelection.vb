' Lets the operator tick parts, shared CMM folders or jobs in one grid before the reading screen
' opens. The load handler uses global mode flags to decide which list is shown, if any.
' PopulatePart or PopulateJob query the database and pass the rows to a grid builder, which adds
' the columns and one unticked checkbox per row. The select-all box handler and the grid's commit
' handler both rebuild the selection and decide whether OK is enabled: part and folder modes build
' a comma list in the global g_PartCode, and job modes fill the s_lclJobSerialNo array. Private
' flags stop the two handlers from undoing each other when one changes the other's control, and OK
' checks the job limit and passes the job array to frmReadingData before showing it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports Microsoft.VisualBasic.Compatibility

Friend Class frmPartSelection
    Inherits System.Windows.Forms.Form
    '=======================================================================================
    'Variables to be used in this form only.
    '=======================================================================================
    Dim b_lclChkSelectAll As Boolean
    ''' <summary>
    ''' ShowTickCount sets this just before it unticks the select-all box for a partial selection.
    ''' The box handler sees it, clears it and returns, so the re-raised change event does not
    ''' untick the rows the user chose.
    ''' </summary>
    Dim b_lclChkRemSelectAll As Boolean
    ''' <summary>
    ''' Set when select-all in folder mode finds a path whose last segment is not CMM1, CMM2 or
    ''' CMM3. It lets the change event raised by unticking the box exit once without touching rows,
    ''' and is cleared there.
    ''' </summary>
    Dim b_lclOtherNameExist As Boolean
    ''' <summary>
    ''' One slot per grid row, with row n at index n - 1, holding the JobSerialNo of each ticked
    ''' row. Unticked rows stay Nothing. Both selection handlers rebuild it and cmdOk_Click reads
    ''' it.
    ''' </summary>
    Dim s_lclJobSerialNo() As String
    ''' <summary>
    ''' Largest number of jobs OK accepts in job modes. The check is skipped when g_WhirlPool is
    ''' set.
    ''' </summary>
    Dim i_lclJobLimit As Integer = 2

#Region "[VB 6.0 Support] Event Argument Classes and Event Handlers converted by VBUC"
    ''' <summary>
    ''' Applies the box state to every row and rebuilds the selection for the current mode.
    ''' lcl_i_Count counts the rows left unticked, and the end of the method uses it to decide
    ''' whether OK is enabled.
    ''' </summary>
    Private Sub chkSelectAllPart_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectAllPart.CheckStateChanged
        Err.Clear()
        On Error GoTo ErrHandler
        Dim lcl_i_Count, lcl_i_Count1 As Short
        Dim lcl_s_PartCode, lcl_FolderName As String
        Dim b_lclG2Folder As Boolean

        lcl_i_Count = 0
        lcl_i_Count1 = 0
        lcl_s_PartCode = ""
        lcl_FolderName = ""
        b_lclG2Folder = False

        ' This is the re-entry caused by ShowTickCount unticking the box. The user's partial ticks
        ' must not be cleared, so the handler only resets the flag.
        If b_lclChkRemSelectAll Then
            b_lclChkRemSelectAll = False
            Exit Sub
        End If

        ' This is the re-entry caused by this handler unticking the box after it rejected folders.
        ' It consumes the flag so the valid folders stay ticked.
        If b_lclOtherNameExist And g_ExcelSCL Then
            b_lclOtherNameExist = False
            Exit Sub
        End If

        ' While this is true, grdPart_AfterCommitEdit skips its Select-column recount, so the two
        ' handlers never rebuild the list at the same time.
        b_lclChkSelectAll = True

        If g_SellanexEngineCSVFile Then
            For lcl_i_Count1 = 1 To grdPart.RowCount
                If chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Checked Then
                    grdPart.set_CellValue((lcl_i_Count1), "Select", True)
                    ' Part cells read "PartNo || PartName". Only the text before "||" is kept,
                    ' trimmed and wrapped in single quotes, so "P100 || Bracket" and "P200 ||
                    ' Cover" give 'P100','P200'. A first row without "||" is kept whole and
                    ' unquoted, and later rows without it are left out of the list.
                    If lcl_s_PartCode = "" Then
                        lcl_s_PartCode = grdPart.get_CellValue((lcl_i_Count1), "Part")
                        If InStr(1, lcl_s_PartCode, "||") > 0 Then
                            lcl_s_PartCode = Trim(Mid(lcl_s_PartCode, 1, InStr(1, lcl_s_PartCode, "||") - 1))
                            lcl_s_PartCode = "'" & lcl_s_PartCode & "'"
                        End If
                    Else
                        If InStr(1, grdPart.get_CellValue((lcl_i_Count1), "Part"), "||") > 0 Then
                            lcl_s_PartCode = lcl_s_PartCode & ",'" & Trim(Mid(grdPart.get_CellValue((lcl_i_Count1), "Part"), 1, InStr(1, grdPart.get_CellValue((lcl_i_Count1), "Part"), "||") - 1)) & "'"
                        End If
                    End If
                Else
                    grdPart.set_CellValue((lcl_i_Count1), "Select", False)
                    lcl_i_Count = lcl_i_Count + 1
                End If
            Next lcl_i_Count1
        ElseIf g_ExcelSCL Then
            For lcl_i_Count1 = 1 To grdPart.RowCount
                If chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Checked Then
                    grdPart.set_CellValue((lcl_i_Count1), "Select", True)
                    lcl_FolderName = Trim(grdPart.get_CellValue((lcl_i_Count1), "Part"))
                    ' The folder name is the text after the first backslash found from position 3.
                    ' For "\\PC01\CMM2" that backslash is at 7, so the name is "CMM2".
                    ' "\\PC01\share\CMM1" gives "share\CMM1" and is rejected. A path with no such
                    ' backslash is used whole.
                    lcl_FolderName = Trim(Mid(lcl_FolderName, InStr(3, lcl_FolderName, "\") + 1, Len(lcl_FolderName)))
                    b_lclG2Folder = True
                    ' A folder named CMM1, CMM2 or CMM3 (any case) stays ticked and joins the
                    ' list. Any other name is unticked, counted as unticked, flagged and reported,
                    ' with one message per bad row.
                    If UCase(lcl_FolderName) <> "CMM1" Then
                        If UCase(lcl_FolderName) <> "CMM2" Then
                            If UCase(lcl_FolderName) <> "CMM3" Then
                                b_lclG2Folder = False
                                grdPart.set_CellValue((lcl_i_Count1), "Select", False)
                                lcl_i_Count = lcl_i_Count + 1
                                b_lclOtherNameExist = True
                                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShareFolderNameShdBeCmm1Cmm2, "", "", 0, 0, "", "")
                            End If
                        End If
                    End If
                    ' The empty strings around the value add nothing, so folder mode joins full
                    ' paths with plain commas, e.g. \\PC01\CMM1,\\PC01\CMM2.
                    If lcl_s_PartCode = "" And b_lclG2Folder Then
                        lcl_s_PartCode = Trim(grdPart.get_CellValue((lcl_i_Count1), "Part"))
                        lcl_s_PartCode = "" & lcl_s_PartCode & ""
                    ElseIf b_lclG2Folder Then
                        lcl_s_PartCode = lcl_s_PartCode & "," & Trim(grdPart.get_CellValue((lcl_i_Count1), "Part")) & ""
                    End If
                Else
                    grdPart.set_CellValue((lcl_i_Count1), "Select", False)
                    lcl_i_Count = lcl_i_Count + 1
                End If
            Next lcl_i_Count1
        ElseIf g_MirabexPFocus Or g_OPCServer Or g_Telrevex Or g_WhirlPool Then
            ' The array is resized to the row count on every toggle, so unticking all rows leaves
            ' every slot Nothing and cmdOk_Click counts zero jobs.
            ReDim s_lclJobSerialNo(grdPart.RowCount - 1)
            For lcl_i_Count1 = 1 To grdPart.RowCount
                If chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Checked Then
                    grdPart.set_CellValue((lcl_i_Count1), "Select", True)
                    s_lclJobSerialNo(lcl_i_Count1 - 1) = grdPart.get_CellValue((lcl_i_Count1), "JobSerialNo")
                Else
                    grdPart.set_CellValue((lcl_i_Count1), "Select", False)
                    lcl_i_Count = lcl_i_Count + 1
                End If
            Next lcl_i_Count1
        End If

        ' Example with 5 rows: no rows left unticked enables OK. If 2 folders were rejected, 2 < 5
        ' enables OK and unticks the box, and the re-raised event is stopped by
        ' b_lclOtherNameExist. If all 5 are unticked, OK is disabled.
        If lcl_i_Count = 0 Then
            cmdOk.Enabled = True
        ElseIf lcl_i_Count < grdPart.RowCount Then
            cmdOk.Enabled = True
            If g_ExcelSCL Then
                chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
        Else
            cmdOk.Enabled = False
        End If

        ' Published through the global g_PartCode. In job modes it is always empty here.
        g_PartCode = lcl_s_PartCode
        b_lclChkSelectAll = False
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Runs after a grid cell edit is committed. For a Select change it recounts every ticked row
    ''' instead of applying only the edited cell, then ShowTickCount sets the box and OK from that
    ''' count.
    ''' </summary>
    Private Sub grdPart_AfterCommitEdit(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_AfterCommitEditEvent) Handles grdPart.AfterCommitEdit
        Err.Clear()
        On Error GoTo AfterCommitEdit_Err
        Dim lcl_i_Count As Short
        Dim L_i_Count As Short
        Dim lcl_s_PartCode As String
        Dim b_lclG2Folder As Boolean
        Dim lcl_s_FolderName As String

        lcl_i_Count = 0
        L_i_Count = 0
        lcl_s_PartCode = ""
        lcl_s_FolderName = ""
        b_lclG2Folder = False

        ' Column 2 is Select in the part grid. The recount is skipped while the select-all handler
        ' is writing rows.
        If eventArgs.lCol = 2 And Not b_lclChkSelectAll Then
            If g_SellanexEngineCSVFile Then
                For L_i_Count = 1 To grdPart.RowCount
                    ' Builds the same quoted part list as the select-all handler. Every ticked row
                    ' is counted, even one whose text has no "||" and so adds nothing to the list.
                    If grdPart.get_CellValue((L_i_Count), "Select") = True Then
                        If lcl_s_PartCode = "" Then
                            lcl_s_PartCode = grdPart.get_CellValue((L_i_Count), "Part")
                            If InStr(1, lcl_s_PartCode, "||") > 0 Then
                                lcl_s_PartCode = Trim(Mid(lcl_s_PartCode, 1, InStr(1, lcl_s_PartCode, "||") - 1))
                                lcl_s_PartCode = "'" & lcl_s_PartCode & "'"
                            End If
                        Else
                            If InStr(1, grdPart.get_CellValue((L_i_Count), "Part"), "||") > 0 Then
                                lcl_s_PartCode = lcl_s_PartCode & ",'" & Trim(Mid(grdPart.get_CellValue((L_i_Count), "Part"), 1, InStr(1, grdPart.get_CellValue((L_i_Count), "Part"), "||") - 1)) & "'"
                            End If
                        End If
                        lcl_i_Count = lcl_i_Count + 1
                    End If
                Next L_i_Count
            ElseIf g_ExcelSCL Then
                For L_i_Count = 1 To grdPart.RowCount
                    If grdPart.get_CellValue((L_i_Count), "Select") = True Then
                        lcl_s_FolderName = Trim(grdPart.get_CellValue((L_i_Count), "Part"))
                        lcl_s_FolderName = Trim(Mid(lcl_s_FolderName, InStr(3, lcl_s_FolderName, "\") + 1, Len(lcl_s_FolderName)))

                        b_lclG2Folder = True
                        ' A ticked folder with any other name is reported, unticked again and not
                        ' counted, so ShowTickCount sees only valid folders.
                        If UCase(lcl_s_FolderName) <> "CMM1" Then
                            If UCase(lcl_s_FolderName) <> "CMM2" Then
                                If UCase(lcl_s_FolderName) <> "CMM3" Then
                                    b_lclG2Folder = False
                                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShareFolderNameShdBeCmm1Cmm2, "", "", 0, 0, "", "")
                                    grdPart.set_CellValue((L_i_Count), "Select", False)
                                End If
                            End If
                        End If

                        If lcl_s_PartCode = "" And b_lclG2Folder Then
                            lcl_s_PartCode = Trim(grdPart.get_CellValue((L_i_Count), "Part"))
                            lcl_s_PartCode = "" & lcl_s_PartCode & ""
                            lcl_i_Count = lcl_i_Count + 1
                        ElseIf b_lclG2Folder Then
                            lcl_s_PartCode = lcl_s_PartCode & "," & Trim(grdPart.get_CellValue((L_i_Count), "Part")) & ""
                            lcl_i_Count = lcl_i_Count + 1
                        End If
                    End If
                Next L_i_Count
            End If

            ShowTickCount(lcl_i_Count)
        ElseIf (g_MirabexPFocus Or g_Telrevex Or g_OPCServer Or g_WhirlPool) And eventArgs.lCol = 7 Then
            ' Rebuilt from scratch on each commit, with index row - 1, which is the layout
            ' cmdOk_Click counts.
            ReDim s_lclJobSerialNo(grdPart.RowCount - 1)
            For L_i_Count = 1 To grdPart.RowCount
                If grdPart.get_CellValue((L_i_Count), "Select") = True Then
                    s_lclJobSerialNo(L_i_Count - 1) = grdPart.get_CellValue((L_i_Count), "JobSerialNo")
                    lcl_i_Count = lcl_i_Count + 1
                End If
            Next L_i_Count
            ShowTickCount(lcl_i_Count)
        End If
        ' Overwritten after every commit on any column. It is empty unless a part or folder list
        ' was built above.
        g_PartCode = lcl_s_PartCode

        Exit Sub

AfterCommitEdit_Err:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' The same rule for the part grid and the job grid: nothing ticked disables OK, all ticked
    ''' ticks the select-all box, and some ticked unticks it without letting its handler clear
    ''' those rows.
    ''' </summary>
    Private Sub ShowTickCount(ByVal lcl_i_Count As Short)
        ' With 4 rows: 0 ticked disables OK, 4 ticked ticks the box, and 1 to 3 ticked unticks the
        ' box with OK enabled.
        If lcl_i_Count = 0 Then
            chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Unchecked
            cmdOk.Enabled = False
        ElseIf lcl_i_Count = grdPart.RowCount Then
            chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Checked
            cmdOk.Enabled = True
        ElseIf lcl_i_Count < grdPart.RowCount Then
            ' The flag is set only when the box will actually change. Setting an already unticked
            ' CheckBox raises no change event, so a flag set then would linger and swallow the
            ' user's next click on the box.
            If chkSelectAllPart.CheckState <> System.Windows.Forms.CheckState.Unchecked Then b_lclChkRemSelectAll = True
            chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Unchecked
            cmdOk.Enabled = True
        End If
    End Sub


    Private Sub grdPart_RequestEditEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_RequestEditEvent) Handles grdPart.RequestEditEvent
        Err.Clear()
        On Error GoTo RequestEditEvent_Err

        ' Column 1 holds the part or folder text, or WONo in the job grid, and is never edited in
        ' place.
        If eventArgs.lCol = 1 Then
            eventArgs.bCancel = True
        End If
        If g_MirabexPFocus Then
            ' The job grid has 8 columns with hidden JobSerialNo last, so ColCount - 1 is Select
            ' (7). Under g_MirabexPFocus it is the only editable column.
            If eventArgs.lCol = (grdPart.ColCount - 1) Then
                eventArgs.bCancel = False
            Else
                eventArgs.bCancel = True
            End If
        End If

        Exit Sub
RequestEditEvent_Err:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub grdPart_ColDividerDblClick(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_ColDividerDblClickEvent) Handles grdPart.ColDividerDblClick
        Err.Clear()
        On Error GoTo ColDividerDblClick_Err

        ' Turns off the grid's default divider double-click action on every column, so widths stay
        ' as the builder set them.
        eventArgs.bDoDefault = False

        Exit Sub

ColDividerDblClick_Err:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub grdPart_ColHeaderBeginDrag(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_ColHeaderBeginDragEvent) Handles grdPart.ColHeaderBeginDrag
        Err.Clear()
        On Error GoTo ColHeaderBeginDrag_Err
        ' Header dragging is cancelled for every column, keeping the columns in the order the
        ' handlers index by number.
        eventArgs.bCancel = True
        Exit Sub
ColHeaderBeginDrag_Err:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub grdPart_ColHeaderClick(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_ColHeaderClickEvent) Handles grdPart.ColHeaderClick
        Err.Clear()
        On Error GoTo ColHeaderClick_Err

        ' Default header-click handling is turned off only for the first two columns.
        If eventArgs.lCol = 1 Or eventArgs.lCol = 2 Then
            eventArgs.bDoDefault = False
        End If

        Exit Sub
ColHeaderClick_Err:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub grdPart_StartColWidthChange(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_StartColWidthChangeEvent) Handles grdPart.StartColWidthChange
        Err.Clear()
        On Error GoTo StartColWidthChange_Err
        ' Users cannot resize the first two columns.
        If eventArgs.lCol = 1 Or eventArgs.lCol = 2 Then
            eventArgs.bCancel = True
        End If

        Exit Sub
StartColWidthChange_Err:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
#End Region
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Err.Clear()
        On Error GoTo ErrHandler
        ' Closes this form without opening the reading screen.
        Close()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    ''' <summary>
    ''' Enforces the job limit, then hands over to frmReadingData. Part and folder modes skip the
    ''' job check because the array was never created.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Err.Clear()
        On Error GoTo ErrHandler

        Dim L_i_Count As Integer
        Dim L_i_Count1 As Integer
        L_i_Count = 0
        L_i_Count1 = 0


        If s_lclJobSerialNo IsNot Nothing Then
            For L_i_Count = 0 To s_lclJobSerialNo.Length - 1
                ' VB compares a String with Nothing as an empty string, so unset and empty slots
                ' are both skipped. Example: three ticked jobs give 3 > 2, the message is shown
                ' and the form stays open, unless g_WhirlPool is set.
                If s_lclJobSerialNo(L_i_Count) <> Nothing Then
                    L_i_Count1 = L_i_Count1 + 1
                End If
            Next
            If L_i_Count1 > i_lclJobLimit And Not g_WhirlPool Then
                System.Windows.Forms.MessageBox.Show("User can select only 2 jobs")
                Exit Sub
            End If
        End If


        ' The form is hidden rather than closed, so it stays alive while frmReadingData is shown
        ' modelessly.
        Me.Hide()
        ' Only the job-grid modes hand the serial-number array to the reading form.
        If g_MirabexPFocus Or (g_Telrevex And gblMirabexMySQLPartSeq = 0 And gblMirabexMySQLProcessSeq = 0) Or g_OPCServer Or g_WhirlPool Then
            frmReadingData.s_lclJobSerialNo = s_lclJobSerialNo
        End If
        frmReadingData.Show()
        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub frmPartSelection_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub
    Private Sub frmPartSelection_InputLanguageChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.InputLanguageChangedEventArgs) Handles Me.InputLanguageChanged
    End Sub


    ''' <summary>
    ''' Mode detection and language setup run before any message or caption is produced. Next come
    ''' the single-instance check, captions, connection settings and database connections. Any
    ''' failed check stops the whole application with End before a list is built.
    ''' </summary>
    Private Sub frmPartSelection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Err.Clear()
        On Error GoTo ErrHandler

        GetMultiSingleMode1()
        Language()
        If PrevInstance() Then
            RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrPrevInstanceMessage, "", "", 0, 0, "", "")
            End
        End If
        GetLabels()
        CheckConnectionSetting()

        If Not DBADONetConnection() Then
            End
        End If
        If g_SELLANEXSanand Or g_MirabexMySQL Or g_Telrevex Then
            ' These modes need a second connection as well, and failing it also ends the
            ' application.
            If Not DBADONetSELLANEXSanandConnection() Then
                End
            End If
        End If
        LocalHostName(Me.Handle.ToInt32)
        '-- Check Zip For Previous Month
        If g_SellanexCsvFile Then
            ' CSV-file mode has no list. It checks the previous month's zip record, shows the
            ' reading screen modally and hides this form after that dialog returns.
            CheckForZip()
            frmReadingData.ShowDialog()
            Me.Visible = False
        ElseIf g_SellanexEngineCSVFile Then
            PopulatePart()
        ElseIf g_ExcelSCL Then
            PopulatePart()
        ElseIf g_HeatTreatment Then
            ' Heat-treatment mode skips selection entirely.
            frmReadingData.Show()
            Me.Close()
        ElseIf g_Jalrozo Then
            PopulatePart()
        ElseIf g_SELLANEXSanand Or g_MirabexMySQL Or (g_Telrevex And Val(gblMirabexMySQLPartSeq) <> 0 And Val(gblMirabexMySQLProcessSeq) <> 0) Then
            frmReadingData.ShowDialog()
            Me.Visible = False
        ElseIf g_MirabexPFocus Or (g_Telrevex And Val(gblMirabexMySQLPartSeq) = 0 And Val(gblMirabexMySQLProcessSeq) = 0) Or g_OPCServer Or g_WhirlPool Then
            ' Job-grid modes retitle the form and list jobs for this station.
            Me.Text = objLanguage.GetResString(1070)
            PopulateJob()
        End If
        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub PopulatePart()
        Dim dsPartDetail As New DataSet
        Dim strQuery As String
        Err.Clear()
        On Error GoTo ErrHandler
        strQuery = ""
        ' Selects distinct part numbers and names of jobs for this station and server. The station
        ' is the Windows user's station when g_WindowsUser is set, else the local host name. Jobs
        ' whose start date and time match a JobParameter row with a fixture code are excluded.
        ' Single quotes in the values are doubled so they stay inside the SQL literals.
        If g_SellanexEngineCSVFile Then
            strQuery = " SELECT distinct Job.Partno,Part.PartName from job,Part Where" & _
                " Job.jobserialno not in (select jobserialno from JobParameter jp  where jp.jobserialno = jobserialno and jp.fixtureCode IS NOT NULL and jp.jobstartdate = job.jobstartdate and  jp.jobstarttime = job.jobstarttime ) and" & _
                " Part.PartNo=Job.PartNo and Job.stationno =  '" & Replace(CStr(IIf(g_WindowsUser, g_StationplusUser, gblLocalHostName)), "'", "''") & "'"
            ' Imported jobs are left out, and a null ImportedJob counts as not imported.
            strQuery = strQuery + " and (Job.ImportedJob<>'Y' or Job.ImportedJob is null)"
            strQuery = strQuery & " and Job.serverid =  '" & Replace(gblServer, "'", "''") & "'"
            dsPartDetail = DataSetReturn(strQuery)
        ElseIf g_ExcelSCL Then
            ' Folder mode lists every configured PCS folder path, with no station filter.
            strQuery = "Select PCSFolderpath from ConfigureFolderPath"
            dsPartDetail = DataSetReturn(strQuery)
        End If
        ' The grid builder disposes the DataSet too, so the Dispose that follows runs a second
        ' time on it.
        PopulatePartGrid(dsPartDetail)
        dsPartDetail.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    ''' <summary>
    ''' During the first five days of a month, checks that a zip record for the previous month
    ''' exists for this station and warns when none is found.
    ''' </summary>
    Private Sub CheckForZip()
        Dim strQuery As String
        Dim strZipMonth, strZipDay, strZipYear, strZipfullDate As String
        Dim dsData As DataSet
        strQuery = ""
        Err.Clear()
        On Error GoTo ErrHandler
        strZipMonth = ""
        strZipDay = ""
        strZipYear = ""
        strZipfullDate = ""
        strZipDay = DateAndTime.Day(Today)
        ' Example: on 3 March the previous month is 2, giving "Feb" and the same year. On 2
        ' January it is 12, giving "Dec" and the year before.
        If strZipDay = 1 Or strZipDay = 2 Or strZipDay = 3 Or strZipDay = 4 Or strZipDay = 5 Then
            strZipMonth = Month(DateAdd(DateInterval.Month, -1, Today))
            strZipYear = Year(DateAdd(DateInterval.Month, -1, Today))
            Select Case (strZipMonth)
                Case 1
                    strZipfullDate = "Jan"
                Case 2
                    strZipfullDate = "Feb"
                Case 3
                    strZipfullDate = "Mar"
                Case 4
                    strZipfullDate = "Api"
                Case 5
                    strZipfullDate = "May"
                Case 6
                    strZipfullDate = "Jun"
                Case 7
                    strZipfullDate = "Jul"
                Case 8
                    strZipfullDate = "Aug"
                Case 9
                    strZipfullDate = "Sep"
                Case 10
                    strZipfullDate = "Oct"
                Case 11
                    strZipfullDate = "Nov"
                Case 12
                    strZipfullDate = "Dec"
            End Select
            ' Common-file mode only shows the share reminder and never queries ZipDetail.
            If g_SellanexCommonFile Then
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgPlEnsureFolderIsShare, "", "", 0, 0, "", "")
                Exit Sub
            Else
                ' The month abbreviation, year and station must all match a ZipDetail row for the
                ' check to pass.
                strQuery = "Select * from ZipDetail where ZipMonth = '" & strZipfullDate & "' and ZipYear='" & strZipYear & "' and StationNo='" & Replace(gblLocalHostName, "'", "''") & "'"
                dsData = DataSetReturn(strQuery)
                If dsData.Tables(0).Rows.Count = 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgZipForPreviousMonth, "", "(" & Trim(strZipfullDate) & ") ", PROQMSErrorsMultiLang.ErrZipped, 0, "", "")
                End If
            End If
        End If
        ' dsData is still Nothing after day 5 or in common-file mode, hence the check before
        ' Dispose.
        If dsData IsNot Nothing Then dsData.Dispose()
        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub PopulatePartGrid(ByVal DsPart As DataSet)
        Dim snoAxiReports As Short
        Dim intCount As Integer
        Err.Clear()
        On Error GoTo ErrHandler
        snoAxiReports = 0
        With grdPart
            ' Row height is 240 twips turned into pixels plus 1.5. At 15 twips per pixel this is
            ' 16 + 1.5 = 17.5.
            .DefaultRowHeight = (1.5 + (240 / VB6.TwipsPerPixelY()))
            .HeaderFlat = True
            If g_SellanexEngineCSVFile Then
                .AddCol()
                .set_ColKey(1, "Part")
                .set_ColHeaderText("Part", objLanguage.GetResString(3210))
                .set_ColHeaderTextAlign("Part", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
                .set_ColWidth("Part", 300)
            ElseIf g_ExcelSCL Then
                .AddCol()
                .set_ColKey(1, "Part")
                .set_ColHeaderText("Part", objLanguage.GetResString(3346))
                .set_ColHeaderTextAlign("Part", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
                .set_ColWidth("Part", 300)
            End If

            ' The checkbox column is always key Select at index 2, the index the commit and header
            ' handlers test.
            .AddCol()
            .set_ColKey(2, "Select")
            .set_ColHeaderText("Select", objLanguage.GetResString(3346))
            .set_ColHeaderTextAlign("Select", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("Select", 75)
        End With
        For intCount = 0 To DsPart.Tables(0).Rows.Count - 1
            grdPart.AddRow()
            ' RowCount read right after AddRow is the 1-based index of the new row, which the cell
            ' setters use.
            snoAxiReports = CShort(grdPart.RowCount)
            If g_SellanexEngineCSVFile Then
                ' The " || " separator written here is what the selection handlers split on to
                ' recover the part number.
                grdPart.set_CellValue((snoAxiReports), "Part", DsPart.Tables(0).Rows(intCount).Item("PartNo").ToString() & " || " & DsPart.Tables(0).Rows(intCount).Item("PartName").ToString())
            ElseIf g_ExcelSCL Then
                grdPart.set_CellValue((snoAxiReports), "Part", DsPart.Tables(0).Rows(intCount).Item("PCSFolderpath").ToString())
            End If

            grdPart.set_CellType((snoAxiReports), "Select", iGrid210_75B4A91C.ECellTypes.iCTCheckBox)
            grdPart.set_CellValue((snoAxiReports), "Select", False)
        Next intCount
        ' With no rows, select-all is disabled, and folder mode also reports that no folder is
        ' mapped.
        If grdPart.RowCount = 0 Then
            If g_ExcelSCL Then
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgFolderIsNotMappedInShareScreen, "", "", 0, 0, "", "")
            End If
            chkSelectAllPart.Enabled = False
        End If
        DsPart.Dispose()
        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub


    Private Sub GetLabels()
        ' The window title depends on the mode, and every caption comes from the language resource
        ' object.
        If g_SellanexCommonFile And Not g_ExcelSCL Then
            Me.Text = objLanguage.GetResString(3973)
        Else
            Me.Text = objLanguage.GetResString(3977)
        End If
        cmdCancel.Text = objLanguage.GetResString(2652)
        cmdOk.Text = objLanguage.GetResString(2675)
        chkSelectAllPart.Text = objLanguage.GetResString(2625)
    End Sub
    '-------------------------------------------------------------------------------------------------------------------------
    Private Sub PopulateJob()
        Dim dsJobDetail As DataSet
        Dim strQuery As String
        Const THISPROC As String = "MiraBexConfg"
        strQuery = ""
        Try
            ' Lists each job row that has parameters linked to an instrument type and its
            ' interface, for this station, with the station chosen as in PopulatePart.
            strQuery = "select distinct job.* "
            strQuery = strQuery & " From job , jobparameter,instrumenttype,instrumentinterface"
            strQuery = strQuery & " Where jobparameter.instrumenttype = instrumenttype.instrumenttype"
            strQuery = strQuery & " and job.JobSerialNo = jobparameter.JobSerialNo "
            strQuery = strQuery & " And instrumentinterface.interfacecode = instrumenttype.interfacecode"
            If g_MirabexPFocus Then
                ' PFocus mode keeps only jobs whose instruments use one of three interface codes.
                strQuery = strQuery & " And (instrumentinterface.interfacecode = 'PFOCUS' Or instrumentinterface.interfacecode = 'TXTWABC'  Or instrumentinterface.interfacecode = 'PFCMAC'  )"
            End If
            strQuery = strQuery & " And job.Stationno =  '" & Replace(CStr(IIf(g_WindowsUser, g_StationplusUser, gblLocalHostName)), "'", "''") & "'"
            ' Newest jobs come first, ordered by JobSerialNo descending.
            strQuery = strQuery & " Order by job.JobSerialNo desc"
            dsJobDetail = DataSetReturn(strQuery)
            PopulateJobGrid(dsJobDetail)
            dsJobDetail.Dispose()
        Catch ex As Exception
            ' Errors from the query or grid build are shown as a message tagged with the procedure
            ' label, and the form stays open.
            System.Windows.Forms.MessageBox.Show(ex.Message + " " + THISPROC + "()")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the eight-column job grid and sizes the grid, frames and form from the visible column
    ''' widths, then adds one unticked row per job.
    ''' </summary>
    Private Sub PopulateJobGrid(ByVal DsPart As DataSet)
        Dim snoAxiReports As Short
        Dim intCount As Integer
        Dim dblWidth As Integer = 0
        Err.Clear()
        On Error GoTo ErrHandler
        snoAxiReports = 0

        With grdPart
            .DefaultRowHeight = (1.5 + (240 / VB6.TwipsPerPixelY()))
            .HeaderFlat = True
            .AddCol()
            .set_ColKey(1, "WONo")
            .set_ColHeaderText("WONo", objLanguage.GetResString(2210))
            .set_ColHeaderTextAlign("WONo", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("WONo", 164)
            dblWidth = dblWidth + 164
            .AddCol()
            .set_ColKey(2, "JobNo")
            .set_ColHeaderText("JobNo", objLanguage.GetResString(2210))
            .set_ColHeaderTextAlign("JobNo", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            ' JobNo gets zero width and so adds nothing to the total width.
            .set_ColWidth("JobNo", 0)
            dblWidth = dblWidth + 0
            .AddCol()
            .set_ColKey(3, "Part")
            .set_ColHeaderText("Part", objLanguage.GetResString(2349))
            .set_ColHeaderTextAlign("Part", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("Part", 140)
            dblWidth = dblWidth + 140
            .AddCol()
            .set_ColKey(4, "Process")
            .set_ColHeaderText("Process", objLanguage.GetResString(2348))
            .set_ColHeaderTextAlign("Process", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("Process", 100)
            dblWidth = dblWidth + 100
            .AddCol()
            .set_ColKey(5, "Machine")
            .set_ColHeaderText("Machine", objLanguage.GetResString(2778))
            .set_ColHeaderTextAlign("Machine", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("Machine", 150)
            dblWidth = dblWidth + 150
            .AddCol()
            .set_ColKey(6, "StationNo")
            .set_ColHeaderText("StationNo", objLanguage.GetResString(2788))
            .set_ColHeaderTextAlign("StationNo", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("StationNo", 200)
            dblWidth = dblWidth + 200
            .AddCol()
            .set_ColKey(7, "Select")
            .set_ColHeaderText("Select", objLanguage.GetResString(2786))
            .set_ColHeaderTextAlign("Select", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("Select", 50)
            dblWidth = dblWidth + 50
            .AddCol()
            .set_ColKey(8, "JobSerialNo")
            .set_ColHeaderText("JobSerialNo", objLanguage.GetResString(3636))
            .set_ColHeaderTextAlign("JobSerialNo", iGrid210_75B4A91C.EHdrTextAlignFlags.iTxtAlignLeft)
            .set_ColWidth("JobSerialNo", 70)
            ' JobSerialNo is hidden and not added to dblWidth. It still carries the value the
            ' selection handlers copy into s_lclJobSerialNo.
            .set_ColVisible("JobSerialNo", False)
        End With
        ' Visible widths sum to 164+0+140+100+150+200+50 = 804. The frames become 819 wide and the
        ' form 834.
        grdPart.Width = dblWidth
        FraPartNo.Left = 5
        FraOKCancel.Left = 5
        chkSelectAllPart.AutoSize = True
        chkSelectAllPart.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        FraOKCancel.Width = (dblWidth + 15)
        FraPartNo.Width = (dblWidth + 15)
        Me.Width = (FraPartNo.Width + 15)
        ' The select-all box sits 10 pixels in from the frame's right edge, and its label is
        ' hidden because the box shows its own text.
        chkSelectAllPart.Left = FraPartNo.Width - chkSelectAllPart.Width - 10
        lblSelectAllPart.Visible = False
        For intCount = 0 To DsPart.Tables(0).Rows.Count - 1
            grdPart.AddRow()
            snoAxiReports = CShort(grdPart.RowCount)
            grdPart.set_CellValue((snoAxiReports), "WONo", DsPart.Tables(0).Rows(intCount).Item("WorkOrderNo").ToString())
            grdPart.set_CellValue((snoAxiReports), "Part", DsPart.Tables(0).Rows(intCount).Item("PartNo").ToString())
            grdPart.set_CellValue((snoAxiReports), "Process", DsPart.Tables(0).Rows(intCount).Item("ProcessCode").ToString())
            grdPart.set_CellValue((snoAxiReports), "Machine", DsPart.Tables(0).Rows(intCount).Item("MachineNo").ToString())
            grdPart.set_CellValue((snoAxiReports), "StationNo", DsPart.Tables(0).Rows(intCount).Item("StationNo").ToString())
            ' The column name is read as "JobSerialno" here. DataRow lookup by column name ignores
            ' case, so it matches the JobSerialNo field.
            grdPart.set_CellValue((snoAxiReports), "JobSerialNo", DsPart.Tables(0).Rows(intCount).Item("JobSerialno").ToString())
            grdPart.set_CellType((snoAxiReports), "Select", iGrid210_75B4A91C.ECellTypes.iCTCheckBox)
            grdPart.set_CellValue((snoAxiReports), "Select", False)
        Next intCount
        ' With no jobs, the user is told there are none to monitor and select-all is disabled.
        If grdPart.RowCount = 0 Then
            RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgNoJobsForMonitoring, "", "", 0, 0, "", "")
            chkSelectAllPart.Enabled = False
        End If
        DsPart.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
End Class
