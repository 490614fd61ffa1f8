' Runs one reading pass of the form over every entry of s_lclShareFolderPath, with the global mode
' flags choosing where data comes from. In file modes, files in ProcessFiles are listed into the
' CSVFileDate table and read back oldest-modified first. In table modes, one row of ScanTableData
' stands for each source table. For each file or row, the part and machine codes are set in form
' fields, ExcelSCLGridRelated is called, and i_lcljobCount then decides whether the data goes to
' ProcessCSVFileData or SaveReadingForSellanexSanand or is logged as unscanned. Because the
' helpers share form-level fields such as s_lclExcelPartCode, s_lclFolderName, i_lcljobCount,
' j_lclJobs and b_M10, the order of the calls matters. Every failure jumps to a single handler
' that hides the progress controls.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Scripting
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Reads readings for every share folder in s_lclShareFolderPath. The source depends on the
    ''' mode flags: CSV or XLS files in ProcessFiles, the tables listed in ScanTableData for
    ''' SELLANEXSanand, MirabexMySQL and Telrevex, or SaveMirabexData and SaveWhirlPoolData for their
    ''' modes. Each file or row is matched to jobs and its readings are saved. Files are moved into
    ''' history folders, and start and end times go to a per-day ProcessTime file.
    ''' </summary>
    Private Sub ReadSellanexCSVFile()
        Dim SearchDirectory As String = ""
        Dim ProcessedFileName As String
        Dim EndTime As Date
        Dim i As Integer = 0
        Dim iScanRow As Integer = 0
        Dim ScanData As DataSet
        Dim FileXLSScanData As Boolean
        Dim ReadingTime As String
        Dim ReadingTimeCheck As Date
        Dim AllFile As New Scripting.FileSystemObject
        Dim ColCheckCount As Integer
        Dim CheckPresent As Boolean
        ' Running total of files listed across the share folders handled so far, used as the
        ' denominator of the file progress bar. Each folder adds its CSVFileDate row count.
        Dim FilesCount1 As Short
        ' One row per source table: column 0 is the table name, 1 the last scan time, 2 the
        ' one-based engine-number field and 3 the one-based date-time field. The field numbers are
        ' strings, and they are reduced by one before they index a row.
        Dim ArrayFileData(,) As String
        Dim ArrayCSVColData() As String
        Dim FileNameArray As String
        Dim m_Tmp As Short
        Dim FilesCount As Short
        ' Distinct mapped column sequence numbers wanted from the current file, collected over all
        ' matched jobs. The same array goes to CSVColumnData and to each ProcessCSVFileData call,
        ' so the columns are read once per file.
        Dim ArrayGetFileTmpName() As Short
        Dim Temp As Short
        Dim FileMonth As String
        Dim FileDate As String
        Dim strDateDB As String
        Dim FileLastModifiedDate As Date
        Dim CSVFileds As DataSet
        Dim PartNoChk As Boolean
        Dim PartNoChk1 As Boolean
        Dim PartNoDs As DataSet
        Dim FldrNameDate As String
        Dim FileHaveSample As String
        ' Index into j_lclJobs of the last job that matched the file. Its part code later chooses
        ' the history folder the file is moved to.
        Dim FStFileSHaveTwo As Short
        Dim L_lclXLSFilesInDir As Short
        Dim s As Integer
        Dim ts As TextStream
        Dim lclSQL As String
        Dim lclArgDataTimeFromCSVFile As String
        Dim lclArgShiftFromCSVFile As String

        ' Set once a row of the current table has been saved. Only then is the table's last scan
        ' time updated in ScanTableData.
        Dim DtTableChk As Boolean
        Dim NoDataChk As Boolean
        Dim CalTime As Double
        ' Zero-based field indexes into the fetched rows. In the SELLANEXSanand branch they come
        ' from ArrayFileData, and in the MirabexMySQL and Telrevex branch from the gblMirabexMySQL
        ' sequence settings.
        Dim EngineNofieldno As Integer
        Dim DatetimeFieldno As Integer
        Dim dv As System.Data.DataView

        Dim lclMirabexLogData As String = ""
        ' Clears any earlier error state, so that the handler below sees only Err values raised by
        ' this method.
        Err.Clear()
        On Error GoTo ErrHandler

        FilesCount = 0
        Temp = 0
        m_Tmp = 0
        ColCheckCount = 0
        L_lclXLSFilesInDir = 0
        s = 0
        FileNameArray = ""
        ProcessedFileName = ""
        lclSQL = ""
        FileDate = ""
        strDateDB = ""
        FldrNameDate = ""
        FileMonth = ""
        FileHaveSample = ""
        ' These form-level fields are refilled from the list file for each matching job in
        ' SellanexCSVFile mode. Clearing them here keeps text from an earlier call out of the
        ' comparison.
        s_ModeRead = ""
        s_SelectedString = ""
        PartNoChk = False
        FileXLSScanData = False
        CheckPresent = False
        PartNoChk1 = False
        lblNoCSVFile.Text = ""

        ' The wait cursor stays on while files and tables are read. The normal end of the method,
        ' the WhirlPool exit and the error handler set it back to the arrow.
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Files are always searched under the application folder, not under the share path itself.
        ' The trailing backslash lets a bare file name be appended directly, as in SearchDirectory
        ' & ProcessedFileName.
        SearchDirectory = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles\"

        '********Add code to create process time file*******************"
        Dim objProcessTimefs As Object
        Dim TS_ProcessTimeFile As Scripting.TextStream
        Dim S_ProcessTimeFileName As String = ""
        Dim s_StartProcessText As String = ""
        Dim s_EndProcessText As String = ""
        Dim dt_CurrentTime As DateTime
        Dim CurrdateTime As String = ""

        ' A late-bound FileSystemObject keeps the process-time log. The typed AllFile object
        ' handles the data files.
        objProcessTimefs = CreateObject("Scripting.FileSystemObject")
        ' The application folder, its ProcessTime subfolder and today's log file are created when
        ' missing. CreateFolder does not make parents, so the application folder comes first. The
        ' file name is day, month and year run together with no padding, so day 5 of month 3 gives
        ' a name starting with 53, followed by the four-digit year and .txt.
        If objProcessTimefs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName) = False Then
            objProcessTimefs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName)
            objProcessTimefs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime")
            objProcessTimefs.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime" & "\" & CStr(DateAndTime.Day(Now.Date)) & CStr(Month(Now.Date)) & (CStr(Year(Now.Date)) & ".txt")).Close()
        Else
            If objProcessTimefs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime") = False Then
                objProcessTimefs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime")
                objProcessTimefs.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime" & "\" & CStr(DateAndTime.Day(Now.Date)) & CStr(Month(Now.Date)) & (CStr(Year(Now.Date)) & ".txt")).Close()
            End If
        End If

        ' Covers the case where both folders exist but today's file does not yet, such as the
        ' first run after midnight.
        If objProcessTimefs.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime" & "\" & CStr(DateAndTime.Day(Now.Date)) & CStr(Month(Now.Date)) & (CStr(Year(Now.Date)) & ".txt")) = False Then
            objProcessTimefs.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime" & "\" & CStr(DateAndTime.Day(Now.Date)) & CStr(Month(Now.Date)) & (CStr(Year(Now.Date)) & ".txt")).Close()
        End If
        ' Only the bare name is kept. Each later write rebuilds the folder path and opens the file
        ' for appending.
        S_ProcessTimeFileName = (CStr(DateAndTime.Day(Now.Date)) & CStr(Month(Now.Date)) & (CStr(Year(Now.Date)) & ".txt"))
        '********Add code to create process time file*******************"

        If g_ExcelSCL = False And g_SELLANEXSanand = False And g_MirabexMySQL = False And g_Telrevex = False And g_OPCServer = False Then
            s_lclShareFolderPath(0) = s_lclCSVFolderPath
        End If

        ' One pass per share folder. The index also picks the tab and the per-folder status arrays
        ' in ExcelSCL mode.
        For iLclLoopCount As Short = 0 To UBound(s_lclShareFolderPath)
            ' The log is opened for appending and closed right after the start line is written, so
            ' it is not held open while the folder is processed.
            TS_ProcessTimeFile = objProcessTimefs.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime" & "\" & S_ProcessTimeFileName, IOMode.ForAppending)
            dt_CurrentTime = Now
            ' Takes the text after the first backslash found at or after position 3, which skips a
            ' leading double backslash. For "\\srv\CMM1" (length 10) the backslash is at 6, so
            ' Right(10 - 6) gives "CMM1". The CMM checks below rely on this name.
            s_lclFolderName = VB.Right(s_lclShareFolderPath(iLclLoopCount), Len(s_lclShareFolderPath(iLclLoopCount)) - InStr(3, s_lclShareFolderPath(iLclLoopCount), "\"))
            ' Writes a localized label and the start time. In file modes the end time and the
            ' total seconds are appended after the folder is done.
            TS_ProcessTimeFile.WriteLine(objLanguage.Getresstring(4249) & dt_CurrentTime)
            TS_ProcessTimeFile.Close()

            ' File modes, including ExcelSCL, first call GetSellanexCSVFile with the folder index.
            ' In plain CSV mode, b_lclCSVFileDumped is tested right after this call.
            If g_SELLANEXSanand = False And g_MirabexPFocus = False And g_MirabexMySQL = False And g_Telrevex = False And g_OPCServer = False And g_WhirlPool = False Then
                GetSellanexCSVFile(iLclLoopCount)
            End If

            'Add code to create Tabs
            If g_ExcelSCL Then
                L_lclXLSFilesInDir = iLclLoopCount + 1
                SSTFileStatus.SelectedIndex = iLclLoopCount
                i_lclSSTabIndex = iLclLoopCount
                If iLclLoopCount > 0 Then
                    ' When the DgvFileStatus array has fewer entries than this folder needs, the
                    ' three per-folder arrays are grown so that index iLclLoopCount exists. ReDim
                    ' Preserve keeps the earlier folders' entries.
                    If DgvFileStatus.Length < (iLclLoopCount + 1) Then
                        ReDim Preserve s_AllFstArrayFile(iLclLoopCount)
                        ReDim Preserve s_ScanFstArrayFile(iLclLoopCount)
                        ReDim Preserve s_UnscanFstArrayFile(iLclLoopCount)

                        ' Each new outer element gets a one-slot inner array, so later code can
                        ' index slot 0 without a bounds error.
                        ReDim Preserve s_AllFstArrayFile(iLclLoopCount).s_AllTwoArrayFile(0)
                        ReDim Preserve s_ScanFstArrayFile(iLclLoopCount).s_ScanTwoArrayFile(0)
                        ReDim Preserve s_UnscanFstArrayFile(iLclLoopCount).s_UnscanTwoArrayFile(0)
                    End If

                End If
            End If
            ' In plain CSV mode nothing is read unless b_lclCSVFileDumped is True. When it is
            ' False the whole method returns here, before the end time is logged and before the
            ' progress controls are reset.
            If g_ExcelSCL = False And g_SELLANEXSanand = False And g_MirabexPFocus = False And g_MirabexMySQL = False And g_Telrevex = False And g_WhirlPool = False Then
                If b_lclCSVFileDumped = False Then
                    Exit Sub
                End If
            End If

            ' File modes list ProcessFiles through the FLstCSV file list, filtered to csv files,
            ' or to xls files for ExcelSCL.
            If g_SELLANEXSanand = False And g_MirabexPFocus = False And g_MirabexMySQL = False And g_Telrevex = False And g_WhirlPool = False Then
                FLstCSV.Path = SearchDirectory
                If g_ExcelSCL = False Then
                    FLstCSV.Pattern = "*.csv"
                Else
                    FLstCSV.Pattern = "*.xls"
                End If
                ' Refresh rereads the directory, so files moved away in an earlier folder pass are
                ' no longer listed.
                FLstCSV.Refresh()
                ' CSVFileDate is emptied first, so it holds only this listing. Reading it back
                ' ordered by FileDate processes the least recently modified file first.
                lclSQL = "delete from CSVFileDate"
                ExecuteNonQueryForDML(lclSQL)
                For iRowCount As Short = 0 To FLstCSV.Items.Count - 1
                    ProcessedFileName = FLstCSV.Path & "\" & (FLstCSV.Items(iRowCount))
                    Dim CSVFileItem As Scripting.File
                    CSVFileItem = AllFile.GetFile(ProcessedFileName)
                    FileLastModifiedDate = FileSystem.FileDateTime(CSVFileItem.Path)
                    ' Single quotes in the file name are doubled for the SQL literal. The modified
                    ' date is inserted as text in its default string form.
                    lclSQL = "Insert into CSVFileDate values ('" & Replace(FLstCSV.Items(iRowCount), "'", "''") & "','" & FileLastModifiedDate & "')"
                    ExecuteNonQueryForDML(lclSQL)
                Next iRowCount
                lclSQL = "select * from CSVFileDate order by FileDate"
                CSVFileds = DataSetReturn(lclSQL)  'Getting File date in ascending order for whole directory
                ' Temp is this folder's file count. It gates the processing loop and is added to
                ' FilesCount1 for the progress bar.
                Temp = CSVFileds.Tables(0).Rows.Count
                FilesCount1 = Temp + FilesCount1
            Else
                If g_SELLANEXSanand Then
                    ' ScanTableData is read twice. ScanData fills ArrayFileData and is disposed,
                    ' while CSVFileds is kept so that the row loop below runs once per table.
                    lclSQL = "Select * From ScanTableData"
                    ScanData = DataSetReturn(lclSQL)
                    CSVFileds = DataSetReturn(lclSQL)
                    If ScanData.Tables(0).Rows.Count > 0 Then
                        ' Sized to rows × 4 so that indexes 0 to 3 hold name, last scan time and
                        ' the two field numbers. For example, 3 tables give ArrayFileData(2, 3).
                        ReDim ArrayFileData(ScanData.Tables(0).Rows.Count - 1, 3)
                        For iScanRow = 0 To ScanData.Tables(0).Rows.Count - 1
                            ArrayFileData(iScanRow, 0) = ScanData.Tables(0).Rows(iScanRow).Item("TableNames").ToString
                            ArrayFileData(iScanRow, 1) = ScanData.Tables(0).Rows(iScanRow).Item("LastScantime").ToString
                            ArrayFileData(iScanRow, 2) = ScanData.Tables(0).Rows(iScanRow).Item("EngineNoFieldlNo").ToString
                            ArrayFileData(iScanRow, 3) = ScanData.Tables(0).Rows(iScanRow).Item("DateTimesFieldlNo").ToString
                        Next
                    End If
                    ' The table count is the denominator of the SELLANEXSanand progress bar.
                    Temp = ScanData.Tables(0).Rows.Count
                    ScanData.Dispose()
                ElseIf g_MirabexPFocus Then
                    SaveMirabexData()
                    ' SaveMirabexData has read the files: no rows for the file loop below.
                    CSVFileds = New DataSet : CSVFileds.Tables.Add()
                    ' Temp = 1 lets the guard below pass, but CSVFileds has no rows, so the loop
                    ' body never runs. The folder-wide CSV sweep and the end-time lines skip
                    ' MirabexPFocus as well.
                    Temp = 1
                ElseIf g_MirabexMySQL = True Or g_Telrevex = True Then
                    ' The same double read of ScanTableData as in the SELLANEXSanand branch.
                    ' CSVFileds supplies the loop count, and ScanData fills the array.
                    lclSQL = "Select * From ScanTableData"
                    ScanData = DataSetReturn(lclSQL)
                    CSVFileds = DataSetReturn(lclSQL)
                    ' Only row 0 of ArrayFileData is used by the MirabexMySQL and Telrevex branch
                    ' below, which reads ArrayFileData(0, 0) and ArrayFileData(0, 1).
                    ReDim ArrayFileData(0, 1)
                    If ScanData.Tables(0).Rows.Count > 0 Then
                        For iScanRow = 0 To ScanData.Tables(0).Rows.Count - 1
                            ArrayFileData(iScanRow, 0) = ScanData.Tables(0).Rows(iScanRow).Item("TableNames").ToString
                            ArrayFileData(iScanRow, 1) = ScanData.Tables(0).Rows(iScanRow).Item("LastScantime").ToString
                        Next
                    Else
                        ' When ScanTableData is empty, the configured table name is registered so
                        ' that later scans can update its row. The name is stored in
                        ' ArrayFileData, its last scan time stays unset, and an empty row is added
                        ' to CSVFileds so the loop below runs once for it.
                        lclSQL = "Insert into ScanTableData (TableNames) Values ('" & Replace(gblMirabexMySQLTablName, "'", "''") & "')"
                        ExecuteNonQueryForDML(lclSQL)
                        ArrayFileData(iScanRow, 0) = gblMirabexMySQLTablName
                        CSVFileds.Tables(0).Rows.Add()
                    End If
                    ' Temp only needs to be positive here. The number of passes comes from the
                    ' rows of CSVFileds.
                    Temp = 1
                    ScanData.Dispose()
                ElseIf g_WhirlPool Then
                    ' SaveWhirlPoolData does all the reading in this mode. The controls are then
                    ' reset and the method returns inside the first pass, so no further share
                    ' folder is visited and no end time is logged.
                    SaveWhirlPoolData()
                    Temp = 1
                    lblFileStatus.Text = ""
                    lblFileName.Visible = False
                    lblFileName.Text = ""
                    lblFileStatus.Visible = False
                    PBarFileStatus.Value = 0
                    PBarFileStatus.Visible = False
                    Windows.Forms.Cursor.Current = Cursors.Arrow
                    Exit Sub
                End If
            End If

            ' A folder with no listed files, or a mode with no source, shows the localized no-file
            ' message instead.
            If Temp > 0 Then
                For iRowCount As Integer = 0 To CSVFileds.Tables(0).Rows.Count - 1
                    ' File names exist only in CSVFileDate rows. In table modes ProcessedFileName
                    ' stays empty, so the extension test after the mode branches fails and no file
                    ' is moved.
                    If (g_SELLANEXSanand = False And g_MirabexMySQL = False And g_Telrevex = False) Then
                        FileNameArray = CSVFileds.Tables(0).Rows(iRowCount).Item("FName").ToString
                        ProcessedFileName = CSVFileds.Tables(0).Rows(iRowCount).Item("FName").ToString
                    End If

                    If g_ExcelSCL = True Then
                        ' ExcelSCL files go to the all-files and scanned-count status routines
                        ' before their header cells are read.
                        AllScannedFile(ProcessedFileName, Temp)
                        ScannedFileCount()

                        s_lclFolderName = VB.Right(s_lclShareFolderPath(iLclLoopCount), Len(s_lclShareFolderPath(iLclLoopCount)) - InStr(3, s_lclShareFolderPath(iLclLoopCount), "\"))
                        grdReadings.Clear(False)

                        ' The cell argument pairs differ by folder. CMM1 and CMM2 read the part
                        ' code at (8, 2) and the machine at (10, 6), while CMM3 uses (6, 2) and
                        ' (1, 9). Other folder names set neither field, so both keep the values
                        ' they already held.
                        If VB.UCase(s_lclFolderName) = "CMM1" Then
                            s_lclExcelPartCode = ExcelPartMachineCode(8, 2, SearchDirectory & ProcessedFileName)
                            s_lclExcelMachineNo = ExcelPartMachineCode(10, 6, SearchDirectory & ProcessedFileName)
                        ElseIf VB.UCase(s_lclFolderName) = "CMM2" Then
                            s_lclExcelPartCode = ExcelPartMachineCode(8, 2, SearchDirectory & ProcessedFileName)
                            s_lclExcelMachineNo = ExcelPartMachineCode(10, 6, SearchDirectory & ProcessedFileName)
                        ElseIf VB.UCase(s_lclFolderName) = "CMM3" Then
                            s_lclExcelPartCode = ExcelPartMachineCode(6, 2, SearchDirectory & ProcessedFileName)
                            s_lclExcelMachineNo = ExcelPartMachineCode(1, 9, SearchDirectory & ProcessedFileName)
                        End If
                        ' A blank part or machine cell makes the file unscanned. The job count is
                        ' forced to 0, so the xls reading stage further down, which needs jobs, is
                        ' skipped for this file.
                        If s_lclExcelPartCode = "" Or s_lclExcelMachineNo = "" Then
                            i_lcljobCount = 0
                            ' The month folder name is the abbreviated month name followed by the
                            ' four-digit year, such as Jan and then the year.
                            FileMonth = VB6.Format(Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
                            If s_lclExcelPartCode = "" Then
                                ' When both cells are blank, two log entries are written, one for
                                ' each cell.
                                WriteLogFile("Part cell is blank for file name " & ProcessedFileName, UCase(s_lclFolderName), "", ProcessedFileName, "", True, False)
                                If s_lclExcelMachineNo = "" Then
                                    WriteLogFile("Machine cell is blank for file name " & ProcessedFileName, UCase(s_lclFolderName), "", ProcessedFileName, "", False, True)
                                End If
                            ElseIf s_lclExcelMachineNo = "" Then
                                WriteLogFile("Machine cell is blank for file name " & ProcessedFileName, UCase(s_lclFolderName), "", ProcessedFileName, "", False, True)
                            End If
                            ' The file is moved into Unscanned\<FOLDER>\<month>\ when no file of
                            ' that name is already there. A target ending in a backslash keeps the
                            ' original file name.
                            If Not AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth & "\" & ProcessedFileName) Then
                                AllFile.MoveFile(SearchDirectory & ProcessedFileName, My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth & "\")
                            Else
                                ' On a name clash, a timestamped subfolder is used. Its name is
                                ' day, month abbreviation, year, two-digit hour, unpadded minute
                                ' and two-digit seconds, so 09:05:07 adds "09507" after the date
                                ' part.
                                If AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth & "\" & ProcessedFileName) Then
                                    ReadingTimeCheck = Now()
                                    FileDate = ""
                                    FileDate = VB6.Format(ReadingTimeCheck, "dd") & VB6.Format(ReadingTimeCheck, "mmm") & VB6.Format(ReadingTimeCheck, "yyyy")
                                    FileDate = FileDate & VB6.Format(ReadingTimeCheck, "hh") & Minute(ReadingTimeCheck) & VB6.Format(ReadingTimeCheck, "ss")
                                    FldrNameDate = ""
                                    FldrNameDate = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth
                                    FldrNameDate = FldrNameDate & "\" & FileDate
                                    If AllFile.FolderExists(FldrNameDate) = False Then
                                        AllFile.CreateFolder(FldrNameDate)
                                        AllFile.MoveFile(SearchDirectory & ProcessedFileName, FldrNameDate & "\")
                                    Else
                                        ' A copy already in the same-second folder is renamed with
                                        ' a "Ren" prefix so the names do not collide.
                                        If AllFile.FileExists(FldrNameDate & "\" & ProcessedFileName) Then
                                            Rename(FldrNameDate & "\" & ProcessedFileName, FldrNameDate & "\" & "Ren" & ProcessedFileName)
                                        End If
                                    End If
                                End If
                            End If


                            ' The unscanned xls file is recorded in ScanUnscanFile with its name
                            ' in AllFile and UnscanFile and an empty ScanFile. The date is quoted
                            ' only for SQL Server, and the time is stored as hh:mm:ss with AM/PM.
                            If Microsoft.VisualBasic.Right(ProcessedFileName, 4) = ".xls" And g_ExcelSCL = True Then
                                If gblBackEnd = "SQLSERVER" Then
                                    lclArgDataTimeFromCSVFile = "'" & Replace(ChangeDateFormat(Now.Date()), "'", "") & "'"
                                Else
                                    lclArgDataTimeFromCSVFile = Replace(ChangeDateFormat(Now.Date()), "'", "")
                                End If
                                lclArgShiftFromCSVFile = "'" & Replace(VB6.Format(TimeOfDay, "hh:mm:ss AM/PM"), "'", "") & "'"
                                lclSQL = "Insert into ScanUnscanFile (ShareFolderName,FileDate,FileTime,StationNo,AllFile, ScanFile,UnscanFile) "
                                lclSQL = lclSQL + " values(" & "'" & Replace(s_lclFolderName, "'", "''") & "'" & "," & lclArgDataTimeFromCSVFile & "," & lclArgShiftFromCSVFile & ","
                                ' StationNo records the Windows user when g_WindowsUser is set,
                                ' otherwise the local host name.
                                lclSQL = lclSQL + " '" & Replace(IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName), "'", "''") & "',"
                                lclSQL = lclSQL + " '" & Replace(ProcessedFileName, "'", "''") & "'," & "'','" & Replace(ProcessedFileName, "'", "''") & "')"
                                ExecuteNonQueryForDML(lclSQL)
                                UnScannedFile(ProcessedFileName)
                            End If

                        Else
                            ' Both codes are wrapped in single quotes before ExcelSCLGridRelated
                            ' runs. i_lcljobCount is read right after it to choose between scanned
                            ' and unscanned.
                            s_lclExcelPartCode = "'" & s_lclExcelPartCode & "'"
                            s_lclExcelMachineNo = "'" & s_lclExcelMachineNo & "'"
                            ExcelSCLGridRelated()

                            If Microsoft.VisualBasic.Right(ProcessedFileName, 4) = ".xls" And g_ExcelSCL = True Then
                                ' With jobs found, the file is recorded as scanned: ScanFile holds
                                ' the name and UnscanFile is empty. The reading itself happens in
                                ' the file stage further down.
                                If i_lcljobCount > 0 Then
                                    If gblBackEnd = "SQLSERVER" Then
                                        lclArgDataTimeFromCSVFile = "'" & Replace(ChangeDateFormat(Now.Date()), "'", "") & "'"
                                    Else
                                        lclArgDataTimeFromCSVFile = Replace(ChangeDateFormat(Now.Date()), "'", "")
                                    End If
                                    lclArgShiftFromCSVFile = "'" & Replace(VB6.Format(TimeOfDay, "hh:mm:ss AM/PM"), "'", "") & "'"
                                    lclSQL = "Insert into ScanUnscanFile (ShareFolderName,FileDate,FileTime,StationNo,AllFile, ScanFile,UnscanFile)"
                                    lclSQL = lclSQL + "  values(" & "'" & Replace(s_lclFolderName, "'", "''") & "'" & "," & lclArgDataTimeFromCSVFile & "," & lclArgShiftFromCSVFile & ", "
                                    lclSQL = lclSQL + " '" & Replace(IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName), "'", "''") & "',"
                                    lclSQL = lclSQL + " '" & Replace(ProcessedFileName, "'", "''") & "','" & Replace(ProcessedFileName, "'", "''") & "',''" & ")"
                                    ExecuteNonQueryForDML(lclSQL)
                                Else
                                    ' With no jobs, the file is recorded as unscanned, logged once
                                    ' for the part and once for the machine, and moved to the
                                    ' Unscanned month folder.
                                    If gblBackEnd = "SQLSERVER" Then
                                        lclArgDataTimeFromCSVFile = "'" & Replace(ChangeDateFormat(Now.Date()), "'", "") & "'"
                                    Else
                                        lclArgDataTimeFromCSVFile = Replace(ChangeDateFormat(Now.Date()), "'", "")
                                    End If
                                    lclArgShiftFromCSVFile = "'" & Replace(VB6.Format(TimeOfDay, "hh:mm:ss AM/PM"), "'", "") & "'"
                                    lclSQL = "Insert into ScanUnscanFile (ShareFolderName,FileDate,FileTime,StationNo,AllFile, ScanFile,UnscanFile) "
                                    lclSQL = lclSQL + " values(" & "'" & Replace(s_lclFolderName, "'", "''") & "'" & "," & lclArgDataTimeFromCSVFile & "," & lclArgShiftFromCSVFile & ","
                                    lclSQL = lclSQL + " '" & Replace(IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName), "'", "''") & "',"
                                    lclSQL = lclSQL + " '" & Replace(ProcessedFileName, "'", "''") & "','','" & Replace(ProcessedFileName, "'", "''") & "')"
                                    ExecuteNonQueryForDML(lclSQL)
                                    UnScannedFile(ProcessedFileName)

                                    WriteLogFile("No jobs available for selected part no ", VB.UCase(s_lclFolderName), s_lclExcelPartCode, ProcessedFileName, "", True, False)
                                    WriteLogFile("No jobs available for selected machine no ", VB.UCase(s_lclFolderName), "", ProcessedFileName, s_lclExcelMachineNo, False, True)
                                    FileMonth = VB6.Format(Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
                                    If Not AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth & "\" & ProcessedFileName) Then
                                        ' This path creates the month folder when it is missing
                                        ' before moving the file into it.
                                        If AllFile.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth) = False Then
                                            AllFile.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth)
                                            AllFile.MoveFile(SearchDirectory & ProcessedFileName, My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth & "\")
                                        Else

                                            AllFile.MoveFile(SearchDirectory & ProcessedFileName, My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth & "\")
                                        End If
                                    Else
                                        ' Same timestamped-subfolder handling of a name clash as
                                        ' in the blank-cell case.
                                        If AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth & "\" & ProcessedFileName) Then
                                            ReadingTimeCheck = Now()
                                            FileDate = ""
                                            FileDate = VB6.Format(ReadingTimeCheck, "dd") & VB6.Format(ReadingTimeCheck, "mmm") & VB6.Format(ReadingTimeCheck, "yyyy")
                                            FileDate = FileDate & VB6.Format(ReadingTimeCheck, "hh") & Minute(ReadingTimeCheck) & VB6.Format(ReadingTimeCheck, "ss")
                                            FldrNameDate = ""
                                            FldrNameDate = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned\" & UCase(s_lclFolderName) & "\" & FileMonth
                                            FldrNameDate = FldrNameDate & "\" & FileDate
                                            If AllFile.FolderExists(FldrNameDate) = False Then
                                                AllFile.CreateFolder(FldrNameDate)
                                                AllFile.MoveFile(SearchDirectory & ProcessedFileName, FldrNameDate & "\")
                                            Else
                                                If AllFile.FileExists(FldrNameDate & "\" & ProcessedFileName) Then
                                                    Rename(FldrNameDate & "\" & ProcessedFileName, FldrNameDate & "\" & "Ren" & ProcessedFileName)
                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If

                    ElseIf g_SELLANEXSanand Then
                        ' In SELLANEXSanand each pass of the loop handles one source table, named
                        ' in ArrayFileData(iRowCount, 0).
                        NoDataChk = False
                        PBarFileStatus.Visible = True 'Add code for  progerssbar 29/04/2011
                        lblFileName.Visible = True
                        lblFileStatus.Visible = True
                        lblFileStatus.Text = ((iRowCount + 1) & " / " & Temp & " ") & objLanguage.GetResString(2382)
                        ' The bar shows the share of tables done: 3 of 6 tables gives Value 50.
                        PBarFileStatus.Value = CInt((iRowCount + 1) / Temp * PBarFileStatus.Maximum)
                        lblFileName.Text = ArrayFileData(iRowCount, 0)
                        lblFileName.Refresh() 'Add code for  progerssbar 29/04/2011
                        lblFileStatus.Refresh() 'Add code for  progerssbar 29/04/2011
                        ' WritrProcessTime appends a separator line to the ProcessTime log, so
                        ' each table's entries stand apart.
                        WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", "----------------------------------------------------------------------")

                        ' Called with the table name, its last scan time and the zero-based
                        ' date-time field. The string "3" minus 1 converts to 2, so CInt gives
                        ' field index 2. The fetched rows are read from DsSetSellanexSanand.
                        GetDataFromTableSellanexSanandDb(ArrayFileData(iRowCount, 0), ArrayFileData(iRowCount, 1), CInt(ArrayFileData(iRowCount, 3) - 1))
                        s_lclExcelPartCode = ""
                        If DsSetSellanexSanand.Tables(0).DefaultView.Count > 0 Then
                            dv = New System.Data.DataView
                            EngineNofieldno = 0
                            DatetimeFieldno = 0

                            ' For example, EngineNoFieldlNo "1" gives index 0, the first field of
                            ' each row.
                            EngineNofieldno = CInt(ArrayFileData(iRowCount, 2) - 1)
                            DatetimeFieldno = CInt(ArrayFileData(iRowCount, 3) - 1)

                            dv.Table = DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Table

                            For i = 0 To DsSetSellanexSanand.Tables(0).DefaultView.Count - 1
                                ' An engine value shorter than 12 characters, or one that parses
                                ' as a date, is only logged. The row is still handled.
                                If Len(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(EngineNofieldno).ToString()) < 12 Then
                                    WritrProcessTime(Application.StartupPath.ToString(), "LogFiles", objLanguage.GetResString(4371) & ArrayFileData(iRowCount, 0) & objLanguage.Getresstring(3231) & s_lclExcelPartCode)
                                End If

                                If IsDate(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(EngineNofieldno).ToString()) Then

                                    WritrProcessTime(Application.StartupPath.ToString(), "LogFiles", objLanguage.GetResString(4371) & ArrayFileData(iRowCount, 0) & objLanguage.Getresstring(3231) & s_lclExcelPartCode)
                                End If

                                ' A date-time field that does not parse as a date is also only
                                ' logged.
                                If IsDate(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(DatetimeFieldno).ToString()) = False Then

                                    WritrProcessTime(Application.StartupPath.ToString(), "LogFiles", objLanguage.GetResString(4372) & ArrayFileData(iRowCount, 0) & objLanguage.Getresstring(3231) & s_lclExcelPartCode)
                                End If
                                ' The part code is the first 12 characters of the engine value. A
                                ' 15-character value is cut to 12, and a shorter one is kept
                                ' whole.
                                s_lclExcelPartCode = Microsoft.VisualBasic.Left(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(EngineNofieldno).ToString(), 12)
                                ' The table name is set in a form field before the job lookup and
                                ' the save, which work on these shared fields.
                                s_lclTableName = ArrayFileData(iRowCount, 0)
                                ExcelSCLGridRelated()
                                ' Rows with jobs are saved through the shared DataView by row
                                ' index i. ReadingTime is set in both branches, so it ends as the
                                ' time of the last row in the view.
                                If i_lcljobCount > 0 Then
                                    SaveReadingForSellanexSanand(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView, i)
                                    DtTableChk = True
                                    ReadingTime = DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(DatetimeFieldno).ToString()
                                Else
                                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.Getresstring(4375) & s_lclExcelPartCode & objLanguage.Getresstring(3231) & DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(DatetimeFieldno).ToString() & objLanguage.Getresstring(3231) & ArrayFileData(iRowCount, 0))
                                    ReadingTime = DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(DatetimeFieldno).ToString()
                                End If

                            Next
                            ' The scan time is advanced only when at least one row of this table
                            ' was saved. The flags are cleared for the next table.
                            If NoDataChk = False And DtTableChk = True Then
                                NoDataChk = False
                                DtTableChk = False
                                UpdateScanDataTable(ArrayFileData(iRowCount, 0), ReadingTime)
                                WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", ArrayFileData(iRowCount, 0) & objLanguage.Getresstring(4374) & objLanguage.Getresstring(3231) & s_lclExcelPartCode & objLanguage.Getresstring(3231) & VB6.Format(ReadingTime, "dd-mmm-yyyy hh:mm:ss"))
                            End If
                        Else
                            ' A table with no new rows logs the no-data message with the table
                            ' name and the current time.
                            WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.Getresstring(4356) & objLanguage.Getresstring(3231) & ArrayFileData(iRowCount, 0) & objLanguage.Getresstring(3231) & VB6.Format(Date.Now, "dd-mmm-yyyy hh:mm:ss"))
                        End If


                    ElseIf g_MirabexMySQL = True Or g_Telrevex = True Then
                        NoDataChk = False
                        PBarFileStatus.Visible = True 'Add code for  progerssbar 29/04/2011
                        lblFileName.Visible = True
                        lblFileStatus.Visible = True
                        ' Here the bar tracks rows, not tables. Maximum is the row count and Step
                        ' is Maximum divided by Count, which is 1, so 40 rows fill it in 40 steps.
                        PBarFileStatus.Value = 0
                        lblFileName.Text = ArrayFileData(0, 0)
                        lblFileName.Refresh() 'Add code for  progerssbar 29/04/2011
                        lblFileStatus.Refresh() 'Add code for  progerssbar 29/04/2011
                        WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", "----------------------------------------------------------------------")
                        ' The fetch fills DsSetSellanexLorrevel, which is assigned to
                        ' DsSetSellanexSanand so that the shared save routine and the code below
                        ' read the same rows.
                        GetDataFromTableMirabexMySQLDb(ArrayFileData(0, 0), ArrayFileData(0, 1), gblMirabexMySQLDateSeq, gblMirabexMySQLTimeSeq)
                        DsSetSellanexSanand = DsSetSellanexLorrevel
                        s_lclExcelPartCode = ""

                        If DsSetSellanexSanand.Tables(0).DefaultView.Count > 0 Then
                            dv = New System.Data.DataView
                            CalTime = 0
                            EngineNofieldno = 0
                            DatetimeFieldno = 0

                            ' The part and process column numbers are one-based settings, and 0
                            ' means not configured. A part setting of 2 reads row index 1.
                            EngineNofieldno = gblMirabexMySQLPartSeq
                            DatetimeFieldno = gblMirabexMySQLProcessSeq

                            dv.Table = DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Table
                            PBarFileStatus.Maximum = DsSetSellanexSanand.Tables(0).DefaultView.Count
                            PBarFileStatus.Step = PBarFileStatus.Maximum / DsSetSellanexSanand.Tables(0).DefaultView.Count

                            For i = 0 To DsSetSellanexSanand.Tables(0).DefaultView.Count - 1
                                lblFileStatus.Text = ((i + 1) & " / " & DsSetSellanexSanand.Tables(0).DefaultView.Count & " ") + objLanguage.GetResString(2382)
                                PBarFileStatus.Value = PBarFileStatus.Value + PBarFileStatus.Step

                                s_lclExcelPartCode = ""
                                s_lclMirabexMySQLProcess = ""
                                If EngineNofieldno > 0 Then
                                    s_lclExcelPartCode = DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(EngineNofieldno - 1).ToString()
                                End If
                                If DatetimeFieldno > 0 Then
                                    s_lclMirabexMySQLProcess = DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(DatetimeFieldno - 1).ToString()
                                End If
                                s_lclTableName = ArrayFileData(0, 0)
                                lblFileStatus.Refresh()

                                ' VB Or and And evaluate every operand, so the date column
                                ' gblMirabexMySQLDateSeq - 1 is read for every row and the setting
                                ' must be at least 1. A row with a blank part, process or date is
                                ' only logged, and only when both part and process columns are
                                ' configured.
                                If (s_lclExcelPartCode.Trim = "" Or s_lclMirabexMySQLProcess.Trim = "" Or DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(gblMirabexMySQLDateSeq - 1).ToString.Trim = "") And EngineNofieldno <> 0 And DatetimeFieldno <> 0 Then
                                    lclMirabexLogData = ""
                                    ' The log text starts with a separator and gets a label and
                                    ' separator for each blank field, so one line names all the
                                    ' missing values of the row.
                                    lclMirabexLogData = lclMirabexLogData & (objLanguage.Getresstring(3231))
                                    If s_lclExcelPartCode.Trim = "" Then
                                        lclMirabexLogData = lclMirabexLogData & (objLanguage.Getresstring(4375))
                                        lclMirabexLogData = lclMirabexLogData & s_lclExcelPartCode
                                        lclMirabexLogData = lclMirabexLogData & (objLanguage.Getresstring(3231))
                                    End If
                                    If s_lclMirabexMySQLProcess.Trim = "" Then
                                        lclMirabexLogData = lclMirabexLogData & (objLanguage.Getresstring(1111))
                                        lclMirabexLogData = lclMirabexLogData & s_lclMirabexMySQLProcess
                                        lclMirabexLogData = lclMirabexLogData & (objLanguage.Getresstring(3231))
                                    End If
                                    If DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(gblMirabexMySQLDateSeq - 1).ToString.Trim = "" Then
                                        lclMirabexLogData = lclMirabexLogData & (objLanguage.Getresstring(62))
                                        lclMirabexLogData = lclMirabexLogData & (objLanguage.Getresstring(3231))
                                    End If

                                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", lclMirabexLogData & DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(gblMirabexMySQLDateSeq - 1).ToString() & objLanguage.Getresstring(3231) & ArrayFileData(iRowCount, 0))
                                Else
                                    ' The job lookup runs only when both columns are configured.
                                    ' When neither is configured, every row is saved without one.
                                    If EngineNofieldno <> 0 And DatetimeFieldno <> 0 Then
                                        ExcelSCLGridRelated()
                                    End If
                                    If i_lcljobCount > 0 Or (EngineNofieldno = 0 And DatetimeFieldno = 0) Then
                                        SaveReadingForSellanexSanand(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView, i)
                                        DtTableChk = True
                                        ' ReadingTime joins the date formatted yyyy-mm-dd with the
                                        ' time column after its dots become colons. A time of
                                        ' 14.30 becomes 14:30, so it is parsed as a time before
                                        ' formatting.
                                        ReadingTime = VB6.Format(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(gblMirabexMySQLDateSeq - 1).ToString(), "yyyy-mm-dd")
                                        ReadingTime = ReadingTime & " " & VB6.Format(Replace(DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(gblMirabexMySQLTimeSeq - 1).ToString(), ".", ":"), "hh:mm AMPM")
                                    Else
                                        WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.Getresstring(4375) & s_lclExcelPartCode & objLanguage.Getresstring(3231) & "-" & objLanguage.Getresstring(1111) & objLanguage.Getresstring(3231) & DsSetSellanexSanand.Tables(0).DefaultView.Item(0).DataView.Item(i).Row(gblMirabexMySQLProcessSeq - 1).ToString() & "-" & objLanguage.Getresstring(3231) & ArrayFileData(iRowCount, 0))
                                    End If
                                End If
                            Next
                            If NoDataChk = False And DtTableChk = True Then
                                NoDataChk = False
                                DtTableChk = False
                                ' The stored scan time is the last row's time. Only rows that were
                                ' saved set ReadingTime in this branch.
                                UpdateScanDataTable(ArrayFileData(0, 0), ReadingTime)
                                WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", ArrayFileData(iRowCount, 0) & objLanguage.Getresstring(4374) & objLanguage.Getresstring(3231) & s_lclExcelPartCode & objLanguage.Getresstring(3231) & VB6.Format(ReadingTime, "dd-mmm-yyyy hh:mm:ss"))
                            End If
                        Else
                            ' With no new rows, the no-data message is logged with the previous
                            ' scan time and also shown on the form.
                            WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.Getresstring(4356) & objLanguage.Getresstring(3231) & ArrayFileData(iRowCount, 0) & objLanguage.Getresstring(3231) & VB6.Format(ArrayFileData(0, 1), "dd-mmm-yyyy hh:mm:ss"))
                            lblNoCSVFile.Text = objLanguage.Getresstring(4356)
                        End If
                    End If

                    ' The file stage runs for csv files outside ExcelSCL, and for xls files in
                    ' ExcelSCL only when jobs were found. The test is against the file's
                    ' extension.
                    If (Microsoft.VisualBasic.Right(ProcessedFileName, 4) = ".csv" And g_ExcelSCL = False) Or (Microsoft.VisualBasic.Right(ProcessedFileName, 4) = ".xls" And g_ExcelSCL = True And i_lcljobCount > 0) Then

                        FileXLSScanData = False
                        ' FilesCount counts processed files across all share folders. The label
                        ' shows "n / total", and the bar value is the share done: 3 of 12 files
                        ' gives a quarter of Maximum.
                        If (FilesCount = 0 Or Temp = FilesCount) Then
                            lblFileStatus.Visible = True  'Add code for  progerssbar 29/04/2011
                            PBarFileStatus.Visible = True
                        End If
                        FilesCount = FilesCount + 1
                        lblFileStatus.Text = (FilesCount & " / " & FilesCount1 & " ") & objLanguage.GetResString(2382) 'Add code for  progerssbar 29/04/2011
                        PBarFileStatus.Value = CInt(FilesCount / FilesCount1 * PBarFileStatus.Maximum)
                        lblFileName.Text = "" 'Add code for  progerssbar 29/04/2011
                        lblFileName.Visible = True 'Add code for  progerssbar 29/04/2011
                        lblFileName.Text = ProcessedFileName 'Add code for  progerssbar 29/04/2011


                        ' The column list is reset to one slot for each file. ColCheckCount is the
                        ' next free slot across all matched jobs.
                        ReDim ArrayGetFileTmpName(0)
                        ColCheckCount = 0
                        ' First pass: gather the mapped columns of every matching job. This pass
                        ' does not apply the process-code filter, so columns of all matching jobs
                        ' are collected.
                        For h As Short = 0 To i_lcljobCount - 1
                            CheckPresent = False
                            If g_SellanexCSVFile = True Then
                                ' Matching rule per mode: SellanexCSVFile compares only the first
                                ' character of the part code and the file name.
                                ' SellanexEngineCSVFile needs the whole part code anywhere in the
                                ' file name. ExcelSCL takes every job found for the sheet.
                                If Microsoft.VisualBasic.Left(j_lclJobs(h).s_PartCode, 1) = Microsoft.VisualBasic.Left(ProcessedFileName, 1) Then
                                    CheckPresent = True
                                End If
                            ElseIf (g_SellanexEngineCSVFile = True) Then
                                'Read any part no from the file.
                                If InStr(1, ProcessedFileName, j_lclJobs(h).s_PartCode) > 0 Then
                                    CheckPresent = True
                                End If
                            ElseIf g_ExcelSCL = True Then
                                CheckPresent = True
                            End If
                            If CheckPresent = True Then
                                FileXLSScanData = True
                                ' UBound of JobPrameters is used as the parameter count, so
                                ' indexes 0 to m_Tmp - 1 are scanned.
                                m_Tmp = UBound(j_lclJobs(h).JobPrameters)
                                ' The first match sizes the list to m_Tmp slots, and later matches
                                ' grow it by m_Tmp. A duplicate column is not written, but its
                                ' slot is still used. Jobs mapping 3, 5 and then 5, 7 give [3, 5,
                                ' 0, 7].
                                If (Microsoft.VisualBasic.UBound(ArrayGetFileTmpName)) >= 0 And ColCheckCount <> 0 Then
                                    ReDim Preserve ArrayGetFileTmpName(Microsoft.VisualBasic.UBound(ArrayGetFileTmpName) + m_Tmp)
                                Else
                                    ReDim ArrayGetFileTmpName(m_Tmp - 1)
                                End If

                                For ic As Short = 0 To m_Tmp - 1
                                    For IChk As Short = 0 To Microsoft.VisualBasic.UBound(ArrayGetFileTmpName)
                                        If ArrayGetFileTmpName(IChk) = j_lclJobs(h).JobPrameters(ic).i_MappedSeqNo Then
                                            PartNoChk = True
                                            Exit For
                                        End If
                                    Next IChk
                                    If PartNoChk = False Then
                                        ArrayGetFileTmpName(ColCheckCount) = j_lclJobs(h).JobPrameters(ic).i_MappedSeqNo
                                    End If
                                    PartNoChk = False
                                    ColCheckCount = ColCheckCount + 1
                                Next
                                FStFileSHaveTwo = h
                            End If
                        Next h
                        If FileXLSScanData = True Then
                            ' The file's needed columns are read once here, and the result is
                            ' handed to every matching job below.
                            ArrayCSVColData = CSVColumnData(ArrayGetFileTmpName, SearchDirectory & ProcessedFileName, Nothing, 0, "")
                        End If
                        ' Second pass: repeat the match and run ProcessCSVFileData for each
                        ' matching job that the process-code filter allows.
                        For h As Short = 0 To i_lcljobCount - 1
                            CheckPresent = False
                            If g_SellanexCSVFile = True Then
                                If Microsoft.VisualBasic.Left(j_lclJobs(h).s_PartCode, 1) = Microsoft.VisualBasic.Left(ProcessedFileName, 1) Then
                                    CheckPresent = True
                                    s_ModeRead = ""
                                    s_SelectedString = ""
                                    ' Reads up to 100 characters of 211M10.txt from the
                                    ' application folder and compares 4-character entries at
                                    ' positions 1, 6, 11 and so on with the first four characters
                                    ' of the file name. b_M10 becomes True on a match. File number
                                    ' 1 is closed after each read.
                                    FileOpen(1, My.Application.Info.DirectoryPath + "\211M10.txt", OpenMode.Binary)
                                    s_ModeRead = FileSystem.InputString(1, 100)
                                    b_M10 = False
                                    s = 1
                                    While s <= Len(s_ModeRead)
                                        s_SelectedString = s_SelectedString & Mid(s_ModeRead, s, 4)
                                        If Microsoft.VisualBasic.Left(ProcessedFileName, 4) = s_SelectedString Then
                                            b_M10 = True
                                            Exit While
                                        End If
                                        s = s + 5
                                        s_SelectedString = ""
                                    End While
                                    FileClose(1)
                                End If
                            ElseIf (g_SellanexEngineCSVFile = True) Then
                                'Read any part no from the file.
                                If InStr(1, ProcessedFileName, j_lclJobs(h).s_PartCode) > 0 Then
                                    CheckPresent = True
                                End If
                            ElseIf g_ExcelSCL = True Then
                                CheckPresent = True
                            End If
                            If CheckPresent = True Then
                                ' The list decides between the two process codes. A listed name
                                ' skips jobs with process code 260AFT, an unlisted one skips jobs
                                ' with 260, and other codes are always processed.
                                If b_M10 = False And UCase(j_lclJobs(h).s_ProcessCode) = "260" Then
                                    Continue For
                                ElseIf b_M10 = True And UCase(j_lclJobs(h).s_ProcessCode) = "260AFT" Then
                                    Continue For
                                End If
                                m_Tmp = UBound(j_lclJobs(h).JobPrameters)
                                ProcessCSVFileData(h, m_Tmp, SearchDirectory & ProcessedFileName, ArrayGetFileTmpName, ProcessedFileName, ArrayCSVColData)
                            End If
                        Next h

                        ' When the batch number equals the text of resource 3985 after
                        ' ProcessCSVFileData, the file is logged as having a blank component
                        ' number.
                        If g_ExcelSCL = True And Trim(s_lclCSVBatchNo) = (objLanguage.GetResString(3985)) Then
                            WriteLogFilesInLogFolder("Component Number is blank in the file ", ProcessedFileName)
                        End If
                        ' In engine CSV mode the batch number is cleared, so the next file does
                        ' not inherit it.
                        If g_SellanexEngineCSVFile = True Then
                            s_lclCSVBatchNo = ""
                        End If

                        FileMonth = VB6.Format(Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
                        ' Only files that matched a job are moved here. Unmatched csv files stay
                        ' in ProcessFiles for the folder-wide sweep below.
                        If FileXLSScanData = True Then
                            If g_SellanexCommonFile = True And Not g_ExcelSCL Then
                                ' The history folder is named after the first character of the
                                ' last matched job's part code. The nested checks create
                                ' HistoryFiles, that folder and the month folder in parent-first
                                ' order.
                                FileHaveSample = Microsoft.VisualBasic.Left(j_lclJobs(FStFileSHaveTwo).s_PartCode, 1)
                                If Not AllFile.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles") Then
                                    AllFile.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles")
                                    If Not AllFile.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample) Then
                                        AllFile.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample)
                                        If Not AllFile.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth) Then
                                            AllFile.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth)
                                        End If
                                    End If
                                Else
                                    If Not AllFile.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample) Then
                                        AllFile.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample)
                                        If Not AllFile.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth) Then
                                            AllFile.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth)
                                        End If
                                    End If
                                End If
                                If Microsoft.VisualBasic.Left(j_lclJobs(FStFileSHaveTwo).s_PartCode, 1) = FileHaveSample Then
                                    If Not AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth & "\" & ProcessedFileName) Then
                                        If Not AllFile.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth) = True Then
                                            AllFile.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth)
                                            AllFile.MoveFile(SearchDirectory & ProcessedFileName, My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth & "\")
                                        Else
                                            AllFile.MoveFile(SearchDirectory & ProcessedFileName, My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth & "\")
                                        End If
                                    Else
                                        ' Same clash handling as the other history moves: a
                                        ' timestamped subfolder, with a "Ren" prefix on an older
                                        ' copy that has the same name.
                                        If AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth & "\" & ProcessedFileName) Then
                                            ReadingTimeCheck = Now()
                                            FileDate = ""
                                            FileDate = VB6.Format(ReadingTimeCheck, "dd") & VB6.Format(ReadingTimeCheck, "mmm") & VB6.Format(ReadingTimeCheck, "yyyy")
                                            FileDate = FileDate & VB6.Format(ReadingTimeCheck, "hh") & Minute(ReadingTimeCheck) & VB6.Format(ReadingTimeCheck, "ss")
                                            FldrNameDate = ""
                                            FldrNameDate = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & FileHaveSample & "\" & FileMonth
                                            FldrNameDate = FldrNameDate & "\" & FileDate
                                            If AllFile.FolderExists(FldrNameDate) = False Then
                                                AllFile.CreateFolder(FldrNameDate)
                                                AllFile.MoveFile(SearchDirectory & ProcessedFileName, FldrNameDate & "\")
                                            Else
                                                If AllFile.FileExists(FldrNameDate & "\" & ProcessedFileName) Then
                                                    Rename(FldrNameDate & "\" & ProcessedFileName, FldrNameDate & "\" & "Ren" & ProcessedFileName)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf g_SellanexCommonFile = True And g_ExcelSCL Then
                                ' ExcelSCL files go under HistoryFiles\<FOLDER>\<part
                                ' code>\<month>\, with the same timestamped-subfolder handling on
                                ' a name clash.
                                CreateFolderNMoveFile(j_lclJobs(FStFileSHaveTwo).s_PartCode, FileMonth)
                                If Not AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & j_lclJobs(FStFileSHaveTwo).s_PartCode & "\" & FileMonth & "\" & ProcessedFileName) Then
                                    AllFile.MoveFile(SearchDirectory & ProcessedFileName, My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & j_lclJobs(FStFileSHaveTwo).s_PartCode & "\" & FileMonth & "\")
                                Else
                                    If AllFile.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & j_lclJobs(FStFileSHaveTwo).s_PartCode & "\" & FileMonth & "\" & ProcessedFileName) Then
                                        ReadingTimeCheck = Now()
                                        FileDate = ""
                                        FileDate = VB6.Format(ReadingTimeCheck, "dd") & VB6.Format(ReadingTimeCheck, "mmm") & VB6.Format(ReadingTimeCheck, "yyyy")
                                        FileDate = FileDate & VB6.Format(ReadingTimeCheck, "hh") & Minute(ReadingTimeCheck) & VB6.Format(ReadingTimeCheck, "ss")
                                        FldrNameDate = ""
                                        FldrNameDate = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & j_lclJobs(FStFileSHaveTwo).s_PartCode
                                        FldrNameDate = FldrNameDate & "\" & FileMonth & "\" & FileDate
                                        If AllFile.FolderExists(FldrNameDate) = False Then
                                            AllFile.CreateFolder(FldrNameDate)
                                            AllFile.MoveFile(SearchDirectory & ProcessedFileName, FldrNameDate & "\")
                                        Else
                                            If AllFile.FileExists(FldrNameDate & "\" & ProcessedFileName) Then
                                                Rename(FldrNameDate & "\" & ProcessedFileName, FldrNameDate & "\" & "Ren" & ProcessedFileName)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' The scanned-file status is updated only in ExcelSCL mode. The
                            ' readings display is refreshed after every file that matched a job.
                            If g_ExcelSCL Then
                                ScannedFile(ProcessedFileName)
                            End If
                            DisplaySampleOrReading()
                        End If
                    End If
                Next iRowCount
            Else
                lblNoCSVFile.Text = objLanguage.GetResString(871)
            End If

            ' After each ExcelSCL folder the dumped flag is set, so the plain CSV early exit is
            ' not taken in a later pass.
            If g_ExcelSCL = True Then
                b_lclCSVFileDumped = True
            End If


            ' In plain CSV mode the files still in ProcessFiles are listed again, and each name is
            ' checked against the distinct PartNo values of QAPPartParameter.
            If g_SELLANEXSanand = False And g_MirabexPFocus = False And g_MirabexMySQL = False And g_Telrevex = False And g_WhirlPool = False Then
                If g_ExcelSCL = False Then
                    FLstCSV.Path = SearchDirectory
                    If g_ExcelSCL = False Then
                        FLstCSV.Pattern = "*.csv"
                    Else
                        FLstCSV.Pattern = "*.xls"
                    End If
                    FLstCSV.Refresh()
                    lclSQL = "Delete from CSVFileDate"
                    ExecuteNonQueryForDML(lclSQL)
                    For iRowCount As Short = 0 To FLstCSV.Items.Count - 1
                        ProcessedFileName = FLstCSV.Path & "\" & (FLstCSV.Items(iRowCount))
                        Dim CSVFileItem As Scripting.File
                        CSVFileItem = AllFile.GetFile(ProcessedFileName)
                        FileLastModifiedDate = FileSystem.FileDateTime(CSVFileItem.Path)
                        lclSQL = "Insert into CSVFileDate values ('" & Replace(FLstCSV.Items(iRowCount), "'", "''") & "','" & FileLastModifiedDate & "')"
                        ExecuteNonQueryForDML(lclSQL)
                    Next iRowCount
                    lclSQL = "select * from CSVFileDate order by FileDate"

                    CSVFileds = DataSetReturn(lclSQL)  'Getting File date in ascending order for whole directory
                    Dim PartNoSelStr As String
                    Dim lclChkPartNo As String
                    Dim chkloop As Integer
                    Dim CountLoop As Integer
                    PartNoSelStr = "SELECT distinct PartNo FROM QAPPartParameter"
                    PartNoDs = DataSetReturn(PartNoSelStr)
                    ' One timestamp serves the whole sweep, so every clashing file of this sweep
                    ' lands in the same subfolder.
                    ReadingTimeCheck = Now()
                    FileDate = ""
                    strDateDB = ""
                    ' CreateFolder does not create parents, so HistoryFiles must already exist
                    ' before Unscanned and its month folder can be made.
                    strDateDB = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\Unscanned"
                    If AllFile.FolderExists(strDateDB) = False Then
                        AllFile.CreateFolder(strDateDB)
                    End If
                    strDateDB = strDateDB & "\" & FileMonth
                    If AllFile.FolderExists(strDateDB) = False Then
                        AllFile.CreateFolder(strDateDB)
                    End If
                    For CountLoop = 0 To CSVFileds.Tables(0).Rows.Count - 1
                        For chkloop = 0 To PartNoDs.Tables(0).Rows.Count - 1
                            lclChkPartNo = PartNoDs.Tables(0).Rows(chkloop).Item("PartNo").ToString
                            ' The match is a substring test. Part "AB12" matches "XAB123.csv", and
                            ' any one part number is enough to leave the file in place.
                            If InStr(1, CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString, lclChkPartNo) > 0 Then
                                PartNoChk1 = True
                            End If
                        Next chkloop
                        ' A file naming no known part is logged and moved to Unscanned\<month>.
                        ' When that folder already holds the name, the file goes into the
                        ' timestamp subfolder after any copy there is renamed with "Ren".
                        If Not PartNoChk1 Then
                            WriteUnScanInLogFile(strDateDB, CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString)
                            If AllFile.FileExists(strDateDB & "\" & CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString) Then
                                FileDate = VB6.Format(ReadingTimeCheck, "dd") & VB6.Format(ReadingTimeCheck, "mmm") & VB6.Format(ReadingTimeCheck, "yyyy")
                                FileDate = FileDate & VB6.Format(ReadingTimeCheck, "hh") & Minute(ReadingTimeCheck) & VB6.Format(ReadingTimeCheck, "ss")
                                If AllFile.FolderExists(strDateDB & "\" & FileDate) = False Then
                                    AllFile.CreateFolder(strDateDB & "\" & FileDate)
                                End If
                                If AllFile.FileExists(strDateDB & "\" & FileDate & "\" & CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString) Then
                                    Rename(strDateDB & "\" & FileDate & "\" & CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString, strDateDB & "\" & FileDate & "\" & "Ren" & CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString)
                                End If
                                AllFile.MoveFile(SearchDirectory & CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString, strDateDB & "\" & FileDate & "\")
                            Else
                                AllFile.MoveFile(SearchDirectory & CSVFileds.Tables(0).Rows(CountLoop).Item("FName").ToString, strDateDB & "\")
                            End If
                        End If
                        ' The flag is cleared for the next file, otherwise one match would keep
                        ' every later file in place.
                        PartNoChk1 = False
                        PartNoDs.Dispose()
                    Next CountLoop
                    ' The listing table is emptied, so no stale names remain for the next folder
                    ' or call.
                    lclSQL = "Delete from CSVFileDate"
                    ExecuteNonQueryForDML(lclSQL)
                End If


                ' End time and total seconds since this folder's start are appended to today's
                ' log. These lines are written only in file modes.
                ts = objProcessTimefs.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime" & "\" & S_ProcessTimeFileName, IOMode.ForAppending)
                EndTime = Now
                ts.WriteLine("End Time : " & EndTime)
                ts.WriteLine("Total Time : " & DateDiff(DateInterval.Second, dt_CurrentTime, EndTime) & " sec")
                ts.Close()
                ts = Nothing

                If g_ExcelSCL = True Then
                    ScannedFileCount()
                End If
            End If
        Next iLclLoopCount

        ' Normal end: the status labels and progress bar are hidden and reset for the next run.
        lblFileStatus.Text = ""
        lblFileName.Visible = False
        lblFileName.Text = ""
        lblFileStatus.Visible = False
        PBarFileStatus.Value = 0
        PBarFileStatus.Visible = False
        Windows.Forms.Cursor.Current = Cursors.Arrow
        Exit Sub
ErrHandler:
        Windows.Forms.Cursor.Current = Cursors.Arrow
        lblFileStatus.Visible = False
        lblFileName.Visible = False
        PBarFileStatus.Visible = False

        ' Run-time error 70 is VB's permission-denied error. It shows the no-access-rights message
        ' and clears the dumped flag, so a following CSV pass stops early until the flag is set
        ' again. Any other error is reported with the form and method name.
        If Err.Number = 70 Then
            RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgNoAccessRights, "", "", 0, 0, "", "")
            b_lclCSVFileDumped = False
        Else
            DisplayError(Err.Number, Err.Description, Me.Name, "ReadSellanexCSVFile()")
        End If
    End Sub
End Class
