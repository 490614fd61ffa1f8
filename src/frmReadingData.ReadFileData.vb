' Reads an instrument's reading file and passes each qualifying reading to ProcessCSVFileData,
' then records the scan time and archives the file; the grid handlers keep the readings grid
' read-only and let F12 silence the buzzer. ReadFileData first finds the current job in j_lclJobs
' and builds GridIndex from its parameters' mapped sequence numbers, which CSVColumnData uses to
' pick columns. Text files are read line by line, with a layout chosen by s_lclInstrumentType.
' When g_WhirlPool is set, the file comes instead as a DataSet from Parse, filtered through a
' DataView. When any reading is processed, UpdateDateForMirabexSCanning stores the last reading
' time for the shared path and the file is moved under HistoryFiles.
Imports ADODB
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When s_Date is not empty, only readings strictly later than it are processed; when it is
    ''' empty, every reading is. s_FileName is the full path that is read and moved, and s_File is
    ''' the name the file gets in the history folder. Errors are logged to ProcessTime and leave the
    ''' file where it was, because the move is the last step.
    ''' </summary>
    Public Sub ReadFileData(ByVal s_FileName As String, ByVal s_Date As String, ByVal s_SharedPath As String, ByVal s_InstrumentNo As String, ByVal s_File As String)
        Dim objFSO As New Scripting.FileSystemObject
        Dim z As Short
        Dim CsvData() As String
        Dim GridSizeOld As Short
        Dim GridSizeNew As Short
        Dim w As Short
        Dim GridIndex() As Short
        Dim k As Short
        Dim l As Short
        Dim p As Short
        Dim i_lclSeparatorPos As Integer
        Dim sTest As Short
        Dim f As Object
        Dim m As Object
        Dim s_lclDateTimeText As String
        s_lclDateTimeText = ""
        Dim Path As String
        Dim FolderName As String
        Dim FileNameHistory As String
        Path = ""
        FolderName = ""
        FileNameHistory = ""
        Dim i_FileHistoryNoofRcd As Short
        ' strFirstTimeFlg makes the start-of-processing log entry get written once per call, for
        ' the first reading line that is parsed.
        Dim strFirstTimeFlg As Boolean
        Dim l_TotalJobParm As Short
        Dim changeRcd As Boolean
        Dim testpath As String

        Dim sFile As String
        Dim sFolder As String
        Dim YearPath As String
        YearPath = ""
        i_lclSeparatorPos = 0
        Dim FilePath As String
        ' FileNumber becomes True once any reading goes to ProcessCSVFileData. It decides whether
        ' the scan date is updated and the file archived.
        Dim FileNumber As Boolean
        Try

            'Code added on 31st July 2007
            'Purpose -Need to copy csv file to History location for the instrument...
            i_FileHistoryNoofRcd = 0
            ReDim GridIndex(0)

            Path = My.Application.Info.DirectoryPath
            FolderName = Path & "\HistoryFiles"
            FileNameHistory = FolderName & "\" & s_InstrumentNo
            Dim i_FileNumber As Short
            i_FileNumber = 0
            ' Stops at the job whose serial number is s_lclMirabexJobSrNo. From here on, z is the
            ' index used for that job's parameters.
            For z = 0 To i_lcljobCount - 1 Step 1
                If j_lclJobs(z).l_JobSerialNumber = s_lclMirabexJobSrNo Then Exit For
            Next z
            FileNumber = False

            Dim i_Size As Short
            i_Size = UBound(j_lclJobs(z).JobPrameters)
            ' i_FileNumber is still 0 here, so the Else branch runs and GridIndex gets i_Size
            ' slots, for parameter indexes 0 to i_Size - 1.
            If UBound(GridIndex) >= 0 And i_FileNumber <> 0 Then
                ReDim Preserve GridIndex(((UBound(GridIndex)) + i_Size))
            Else
                ReDim GridIndex(i_Size - 1)
            End If
            ' Fills GridIndex(l) with parameter l's mapped sequence number. The inner loop skips
            ' the write only when that slot already holds the same value, so the result is the
            ' same either way. For example, mapped numbers 4, 7 and 9 in parameters 0 to 2 give a
            ' UBound of 2, so GridIndex = {4, 7}.
            For l = 0 To i_Size - 1 Step 1
                For p = 0 To UBound(GridIndex) Step 1
                    If GridIndex(p) = j_lclJobs(z).JobPrameters(l).i_MappedSeqNo And p = l Then
                        changeRcd = True
                        Exit For
                    End If
                Next p
                If changeRcd = False Then GridIndex(i_FileNumber) = j_lclJobs(z).JobPrameters(l).i_MappedSeqNo
                changeRcd = False
                i_FileNumber = i_FileNumber + 1
            Next l
            w = z
            Dim sLine As String
            ' Sized one slot larger than the line count, so CsvData(n - 1) stays in range for each
            ' of the n lines read below.
            ReDim CsvData(System.IO.File.ReadAllLines(s_FileName).Length)
            f = CreateObject("Scripting.FileSystemObject")
            Dim Csv() As String
            If f.FileExists(s_FileName) Then
                If Not g_WhirlPool Then
                    m = f.OpenTextFile(s_FileName)
                    ' i_FileHistoryNoofRcd counts lines from 1, so i_FileHistoryNoofRcd - 1 is the
                    ' zero-based line index.
                    i_FileHistoryNoofRcd = 1
                    While Not m.AtEndOfStream
                        CsvData(i_FileHistoryNoofRcd - 1) = m.ReadLine
                        If s_lclInstrumentType = "PFOCUS" Or s_lclInstrumentType = "PFCMAC" Then
                            If Val(i_FileHistoryNoofRcd - 1) Mod 2 = 0 And CsvData(i_FileHistoryNoofRcd - 1) <> "" Then
                                Csv = CSVColumnData(GridIndex, s_FileName, , , CsvData(i_FileHistoryNoofRcd - 1).ToString)
                                If s_lclInstrumentType = "PFOCUS" Then
                                    ' PFOCUS keeps its date and time in column 176, split at the
                                    ' first colon. PFCMAC keeps them in column 337, split at the
                                    ' first space.
                                    s_lclDateTimeText = Trim(Csv(176))
                                    i_lclSeparatorPos = InStr(1, s_lclDateTimeText, ":")
                                ElseIf s_lclInstrumentType = "PFCMAC" Then
                                    s_lclDateTimeText = Trim(Csv(337))
                                    i_lclSeparatorPos = InStr(1, s_lclDateTimeText, " ")
                                End If
                                ' The date is the text before the separator and the time the text
                                ' after it, with dots turned into colons. If the separator is
                                ' missing, i_lclSeparatorPos is 0, Mid gets a length of -1 and throws,
                                ' and the Catch logs it.
                                s_lclCSVFileReadingDate = Trim(Mid(s_lclDateTimeText, 1, i_lclSeparatorPos - 1))
                                s_lclCSVFileReadingDate = s_lclCSVFileReadingDate & " " & (Replace(VB6.Format(Mid(s_lclDateTimeText, i_lclSeparatorPos + 1, Len(s_lclDateTimeText)), "hh:mm:ss AM/PM"), ".", ":"))
                                s_lclMirabexInstrumentNo = s_InstrumentNo

                                If s_Date <> "" Then
                                    If strFirstTimeFlg = False Then
                                        WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", objLanguage.getresstring(4376) & objLanguage.getresstring(3231) & s_Date)
                                        strFirstTimeFlg = True
                                    End If

                                    ' The difference is positive only when the reading is at least
                                    ' one second later than s_Date, so a reading at exactly the
                                    ' last scan time is not processed again.
                                    If DateDiff(Microsoft.VisualBasic.DateInterval.Second, Convert.ToDateTime(s_Date), Convert.ToDateTime(s_lclCSVFileReadingDate)) > 0 Then
                                        i_Size = UBound(j_lclJobs(z).JobPrameters)
                                        Me.ProcessCSVFileData(z, i_Size, "", GridIndex, "", Csv)
                                        FileNumber = True

                                    End If
                                Else
                                    If strFirstTimeFlg = False Then

                                        WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", objLanguage.getresstring(4376) & objLanguage.getresstring(3231) & Convert.ToDateTime(s_lclCSVFileReadingDate))
                                        strFirstTimeFlg = True
                                    End If

                                    i_Size = UBound(j_lclJobs(z).JobPrameters)
                                    Me.ProcessCSVFileData(z, i_Size, "", GridIndex, "", Csv)
                                    FileNumber = True
                                End If
                            End If
                        ElseIf s_lclInstrumentType = "TXTWABC" Then
                            If i_FileHistoryNoofRcd > 1 Then
                                Csv = CSVColumnData(GridIndex, s_FileName, , , CsvData(i_FileHistoryNoofRcd - 1).ToString)
                                s_lclDateTimeText = Trim(Csv(0))
                                i_lclSeparatorPos = InStr(1, s_lclDateTimeText, ":")
                                s_lclDateTimeText = Format(Replace(Trim(Csv(0)), ".", "/"), "dd/MM/yyyy")
                                ' Builds "MM/D/YYYY" from a value laid out as "D.M.YYYY", with day
                                ' and month of one or two digits. For example "12.3.2024" gives
                                ' "03/12/2024".
                                s_lclDateTimeText = Microsoft.VisualBasic.Right("0" & Split(Csv(0), ".")(1), 2) & "/" & Split(Csv(0), ".")(0) & "/" & Microsoft.VisualBasic.Left(Split(Csv(0), ".")(2), 4)
                                s_lclCSVFileReadingDate = ModCommon.ChangeDateFormat(s_lclDateTimeText)
                                ' Single quotes in ChangeDateFormat's result are removed before
                                ' the time from Csv(1) is appended.
                                s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "'", "") & " " & Trim(Csv(1))
                                s_lclMirabexInstrumentNo = s_InstrumentNo
                                If s_Date <> "" Then
                                    If strFirstTimeFlg = False Then
                                        WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", objLanguage.getresstring(4376) & objLanguage.getresstring(3231) & s_Date)
                                        strFirstTimeFlg = True
                                    End If
                                    If DateDiff(Microsoft.VisualBasic.DateInterval.Second, Convert.ToDateTime(s_Date), Convert.ToDateTime(s_lclCSVFileReadingDate)) > 0 Then
                                        i_Size = UBound(j_lclJobs(z).JobPrameters)
                                        Me.ProcessCSVFileData(z, i_Size, "", GridIndex, "", Csv)
                                        FileNumber = True

                                    End If

                                Else
                                    If strFirstTimeFlg = False Then
                                        WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", objLanguage.getresstring(4376) & objLanguage.getresstring(3231) & s_lclCSVFileReadingDate)
                                        strFirstTimeFlg = True
                                    End If
                                    i_Size = UBound(j_lclJobs(z).JobPrameters)
                                    Me.ProcessCSVFileData(z, i_Size, "", GridIndex, "", Csv)
                                    FileNumber = True
                                End If
                            End If
                        End If
                        i_FileHistoryNoofRcd = i_FileHistoryNoofRcd + 1
                    End While
                    m.Close()
                    m = Nothing
                ElseIf g_WhirlPool = True Then
                    ' Parse gives the file as a table. Its columns are copied by name into
                    ' TempCoulumnTable, which adds a typed ReadingDate column at the end so the
                    ' DataView can filter by date.
                    Dim ds As DataSet = Parse(s_FileName, "READ")
                    Dim TempCoulumnTable As DataTable = New DataTable

                    For p = 0 To ds.Tables(0).Columns.Count - 1
                        TempCoulumnTable.Columns.Add(ds.Tables(0).Columns(p).ColumnName)
                    Next

                    Dim tempColumn As New DataColumn
                    tempColumn.ColumnName = "ReadingDate"
                    tempColumn.DataType = Type.GetType("System.DateTime")
                    TempCoulumnTable.Columns.Add(tempColumn)
                    'Data is first added to tempcolumn and then date is changed column wise. to avoid wrong assignmen of date for buzzer play,
                    'the date is validated for each row and all the columns before addition of row in table loaged with selected preference(by admin)

                    Dim sTemp As String = String.Empty
                    Dim sTemp1 As String = String.Empty

                    ' Row 0 is skipped, and reading stops at the first row whose first cell is
                    ' empty.
                    For j As Integer = 1 To ds.Tables(0).Rows.Count - 1
                        If ds.Tables(0).Rows(j)(0).ToString = "" Then Exit For
                        Dim Row As DataRow = TempCoulumnTable.NewRow
                        For q As Integer = 0 To ds.Tables(0).Columns.Count - 1
                            Row(q) = ds.Tables(0).Rows(j)(q).ToString()
                        Next
                        ' The reading time is built from cells 1, 0 and 2 as month/day/20yy, plus
                        ' hour:minute:second from cells 3 to 5. For example, cells 12, 3, 24, 14,
                        ' 5, 9 give "3/12/2024 14:5:9", which CDate reads by the current culture;
                        ' under a month-first culture, Format turns it into "03/12/2024 02:05:09
                        ' PM".
                        sTemp = ds.Tables(0).Rows(j)(1).ToString()
                        sTemp = sTemp & "/" & ds.Tables(0).Rows(j)(0).ToString
                        sTemp = sTemp & "/20" & ds.Tables(0).Rows(j)(2).ToString()
                        sTemp = sTemp & " " & ds.Tables(0).Rows(j)(3).ToString()
                        sTemp = sTemp & ":" & ds.Tables(0).Rows(j)(4).ToString()
                        sTemp = sTemp & ":" & ds.Tables(0).Rows(j)(5).ToString()
                        sTemp = Format(CDate(sTemp), "MM/dd/yyyy hh:mm:ss tt")
                        ' Index Columns.Count is the ReadingDate column, the one added after the
                        ' copied columns.
                        Row(ds.Tables(0).Columns.Count) = sTemp
                        TempCoulumnTable.Rows.Add(Row)
                    Next

                    Dim dv As DataView = New DataView(TempCoulumnTable)

                    If s_Date <> "" Then
                        ' Keeps only rows strictly later than s_Date. With no s_Date, the view
                        ' holds every row.
                        dv.RowFilter = "ReadingDate> '" & CDate(s_Date) & "'"
                    End If
                    For LoopIndex As Long = 0 To dv.Count - 1
                        ' Here CSVColumnData gets the view and the row index instead of a line. A
                        ' Nothing result skips the row.
                        Csv = CSVColumnData(GridIndex, s_FileName, dv, LoopIndex)
                        If (Not Csv Is Nothing) Then

                            i_Size = UBound(j_lclJobs(z).JobPrameters)
                            Me.ProcessCSVFileData(z, i_Size, "", GridIndex, "", Csv)
                            FileNumber = True

                            ' The second-to-last Csv entry holds "date time AM/PM". Splitting at
                            ' spaces gives the date in element 0, and the time with its AM/PM
                            ' marker comes from elements 1 and 2.
                            Dim temoArray() As String = Csv(Csv.Length - 2).Split(" ")
                            d_lclReadingDate = temoArray(0).ToString
                            s_lclReadingTime = temoArray(1).ToString & " " & temoArray(2).ToString
                        End If
                    Next LoopIndex
                End If
            End If

            ' Runs only when at least one reading was processed. The last reading date and time go
            ' to the database and the log, then the file is moved to
            ' HistoryFiles\<instrument>\<MMMyyyy>. For example, an instrument 7 file in March 2024
            ' goes to HistoryFiles\7\Mar2024, with each folder level created if missing.
            If FileNumber Then
                UpdateDateForMirabexSCanning(s_SharedPath, d_lclReadingDate & " " & s_lclReadingTime)

                WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", s_InstrumentNo & objLanguage.getresstring(4374) & objLanguage.getresstring(3231) & d_lclReadingDate & " " & s_lclReadingTime)
                If My.Computer.FileSystem.DirectoryExists(FolderName) = False Then
                    My.Computer.FileSystem.CreateDirectory(FolderName)
                End If
                If My.Computer.FileSystem.DirectoryExists(FileNameHistory) = False Then
                    My.Computer.FileSystem.CreateDirectory(FileNameHistory)
                End If

                YearPath = VB6.Format(Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
                FileNameHistory = FileNameHistory & "\" & YearPath
                If My.Computer.FileSystem.DirectoryExists(FileNameHistory) = False Then
                    My.Computer.FileSystem.CreateDirectory(FileNameHistory)
                End If

                ' File.Move throws if a file with that name is already in the month folder. The
                ' Catch then logs it, and the source file stays.
                System.IO.File.Move(s_FileName, FileNameHistory & "\" & s_File)
            Else
                ' When no reading was processed, a WhirlPool file is still archived, while a text
                ' file stays in place to be read again. Either way, the log records the instrument
                ' and s_Date.
                If g_WhirlPool = True Then
                    If My.Computer.FileSystem.DirectoryExists(FolderName) = False Then
                        My.Computer.FileSystem.CreateDirectory(FolderName)
                    End If

                    If My.Computer.FileSystem.DirectoryExists(FileNameHistory) = False Then
                        My.Computer.FileSystem.CreateDirectory(FileNameHistory)
                    End If

                    YearPath = VB6.Format(Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
                    FileNameHistory = FileNameHistory & "\" & YearPath
                    If My.Computer.FileSystem.DirectoryExists(FileNameHistory) = False Then
                        My.Computer.FileSystem.CreateDirectory(FileNameHistory)
                    End If
                    System.IO.File.Move(s_FileName, FileNameHistory & "\" & s_File)
                End If
                WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", objLanguage.getresstring(4356) & objLanguage.getresstring(3231) & s_InstrumentNo & objLanguage.getresstring(3231) & objLanguage.getresstring(3231) & s_Date)
            End If
            ' Exit Sub returns before the Catch, and the Finally still runs.
            Exit Sub
        Catch ex As Exception
            WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", "ReadFileData(), " & ex.Message.ToString)
        Finally
            ' After a normal close, m is set to Nothing, so this closes only a reader left open by
            ' an exception.
            If Not m Is Nothing Then m.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Stores s_date as LastScanDateTime on the ConfigureFolderPath row whose PCSFolderpath equals
    ''' s_Path. Single quotes in both values are doubled so they stay inside the SQL literals.
    ''' Failures are logged rather than raised, so ReadFileData goes on to archive the file.
    ''' </summary>
    Private Sub UpdateDateForMirabexSCanning(ByVal s_Path As String, ByVal s_date As String)
        Dim sSQL As String
        Try
            sSQL = "Update ConfigureFolderPath Set LastScanDateTime = '" & Replace(s_date, "'", "''") & "' Where PCSFolderpath = '" & Replace(s_Path, "'", "''") & "'"
            ModCommon.ExecuteNonQueryForDML(sSQL)
        Catch ex As Exception
            WritrProcessTime(My.Application.Info.DirectoryPath, "ProcessTime", "UpdateDateForMirabexSCanning(), " & Err.Description)
        End Try

    End Sub

    Private Sub grdReadings_AfterCommitEdit(ByVal sender As Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_AfterCommitEditEvent) Handles grdReadings.AfterCommitEdit

    End Sub

    Private Sub grdReadings_KeyDownEvent(ByVal sender As Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_KeyDownEvent) Handles grdReadings.KeyDownEvent
        ' F12 silences the buzzer only while b_lclBuzzerPlay is set.
        If b_lclBuzzerPlay And e.keyCode = Keys.F12 Then BuzzerSound(False)
    End Sub

    ''' <summary>
    ''' Cancels every edit request, so cells of grdReadings cannot be edited. Any error is shown
    ''' through ModCommon.DisplayError.
    ''' </summary>
    Private Sub grdReadings_RequestEditEvent1(ByVal sender As Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_RequestEditEvent) Handles grdReadings.RequestEditEvent
        Err.Clear()
        On Error GoTo L0
        e.bCancel = True
        Exit Sub
L0:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
    End Sub

End Class
