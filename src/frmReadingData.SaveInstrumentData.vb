' Copies instrument reading files from configured share folders into the application's
' ProcessFiles folder and passes each copy to ReadFileData, for the jobs listed in s_lclJobSerNo.
' Both save routines first load every ConfigureFolderPath row into a two-column array of folder
' path and last scan time. They then pair job rows with folders by matching the job's InstrumentNo
' against the last segment of each folder path. SaveMirabexData handles PFOCUS, TXTWABC and PFCMAC
' jobs and reads the file named for today's date, while SaveWhirlPoolData handles MDLINK jobs,
' reads every .xls file and then moves each source file into a monthly history folder. Before each
' ReadFileData call they set shared form fields such as s_lclMirabexJobSrNo and
' s_lclInstrumentType. SortByAlphanumericColumn returns a copy of a table ordered newest first by
' a column read as dates.
Option Strict Off
Option Explicit On

Imports AxiGrid210_75B4A91C.AxiGrid
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.IO

Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Builds a timestamped copy of each matching instrument file and hands it to ReadFileData,
	''' updating the progress bar once per job row.
	''' </summary>
	Private Sub SaveMirabexData()
        Dim objFileSystemObject As New Scripting.FileSystemObject
        Dim objFile As Scripting.File
        Dim objTextStream As Scripting.TextStream
		Dim s_SQLString As String
		Dim s_ShareFolder As String
		Dim s_TSFileName As String
		Dim s_CurDate As String
		Dim s_CurMonth As String
		Dim s_lclFileName As String
		Dim arr_JobDetail(,) As String
		Dim s_lclPartCode As String
        Dim s_lclSearchMonth As String
        Dim s_lastMonth As String
		Dim s_ShareFolderPath As String
        s_SQLString = "" : s_lclFileName = "" : s_CurDate = "" : s_ShareFolder = ""
        s_CurMonth = "" : s_TSFileName = "" : s_lclSearchMonth = ""
        Dim i, j, k As Integer
		Dim s_lclInstrumentNo As String
		Dim s_lclPartNo As String
		Dim dtSet As System.Data.DataSet
		Dim s_lclPCSFolder As String
        i = 0 : k = 0 : j = 0
		
		Try
			Dim arr_ShareFolder(,) As String
			s_ShareFolderPath = My.Application.Info.DirectoryPath
			s_ShareFolder = "\ProcessFiles"
			PBarFileStatus.Maximum = 100
			PBarFileStatus.Value = 0
			
			s_SQLString = "Select PCSFolderpath, LastScanDateTime,ScanningFrequency From ConfigureFolderPath"
			dtSet = DataSetReturn(s_SQLString)
			' Column 0 holds the folder path and column 1 its LastScanDateTime text, one row per
			' configured folder; ReadFileData later receives both.
			ReDim arr_ShareFolder(dtSet.Tables(0).Rows.Count - 1, 1)
			' CheckShareFolderExist checks these folders in s_lclShareFolderPath for PFocus.
			ReDim s_lclShareFolderPath(dtSet.Tables(0).Rows.Count - 1)
			For i = 0 To dtSet.Tables(0).Rows.Count - 1
                arr_ShareFolder(i, 0) = dtSet.Tables(0).Rows(i)("PCSFolderpath").ToString
                arr_ShareFolder(i, 1) = dtSet.Tables(0).Rows(i)("LastScanDateTime").ToString
                s_lclShareFolderPath(i) = arr_ShareFolder(i, 0)
                i_lclDataFetchFreq = CShort(dtSet.Tables(0).Rows(0)("ScanningFrequency").ToString)
			Next 
			
			Call CheckShareFolderExist()
			dtSet.Dispose()
			
			' The job query and file copying run only while b_FormClose is False after the folder
			' check.
			If b_FormClose = False Then
				
				s_SQLString = "select Distinct jobparameter.InstrumentNo,job.PartNo, job.MachineNo, job.JobSerialNo,instrumentinterface.interfacecode "
				s_SQLString = s_SQLString & " from job , jobparameter,instrumenttype,instrumentinterface"
				s_SQLString = s_SQLString & " Where jobparameter.instrumenttype = instrumenttype.instrumenttype"
				s_SQLString = s_SQLString & " and job.JobSerialNo = jobparameter.JobSerialNo "
				s_SQLString = s_SQLString & " And instrumentinterface.interfacecode = instrumenttype.interfacecode"
				s_SQLString = s_SQLString & " And (instrumentinterface.interfacecode = 'PFOCUS' Or instrumentinterface.interfacecode = 'TXTWABC' " & " Or instrumentinterface.interfacecode = 'PFCMAC' )  "
				' s_lclJobSerNo is placed straight inside the IN list, so it must already hold
				' comma-separated serial numbers.
				s_SQLString = s_SQLString & " And job.JobSerialNo in (" & s_lclJobSerNo & ")"
				
				dtSet = DataSetReturn(s_SQLString)
				
				If dtSet.Tables(0).Rows.Count > 0 Then
					ReDim arr_JobDetail(dtSet.Tables(0).Rows.Count - 1, 3)
					
					For j = 0 To dtSet.Tables(0).Rows.Count - 1
						
						PBarFileStatus.Visible = True
						lblFileName.Visible = True
						lblFileStatus.Visible = True
						lblFileStatus.Text = j + 1 & " / " & dtSet.Tables(0).Rows.Count & " " & objLanguage.GetResString(2382)
						' The bar shows the share of job rows done: 3 of 6 rows gives Value 50.
						PBarFileStatus.Value = CInt((j + 1) / dtSet.Tables(0).Rows.Count * PBarFileStatus.Maximum)
						lblFileName.Refresh()
						lblFileStatus.Refresh()
						
						' Name pattern is ddMMyyyy_hhmmss_PartNo_MachineNo, where hh is the
						' 12-hour clock, so the copy name changes from second to second and per
						' part and machine.
						s_TSFileName = Format(VB.Now, "ddMMyyyy_hhmmss") & "_" & dtSet.Tables(0).Rows(j)("PartNo").ToString & "_" & dtSet.Tables(0).Rows(j)("MachineNo").ToString
						s_TSFileName = s_TSFileName & ".txt"
						
						' Length counts every cell of the two-column array, so halving it gives
						' the row count: 3 folders make Length 6, and 6 \ 2 = 3.
						For i = 0 To arr_ShareFolder.Length \ 2 - 1
							
							s_lclPCSFolder = arr_ShareFolder(i, 0).ToString
							' Keeps only the text after the last backslash, so a path ending in
							' \PF01 leaves PF01, which must equal the job's InstrumentNo exactly
							' for the folder to be used.
							Do While InStr(s_lclPCSFolder, "\") <> 0
								s_lclPCSFolder = Mid(s_lclPCSFolder, InStr(s_lclPCSFolder, "\") + 1)
							Loop 
							lblFileName.Text = UCase(s_lclPCSFolder)
							
							If dtSet.Tables(0).Rows(j)("InstrumentNo").ToString = UCase(s_lclPCSFolder) Then
								
								FLstCSV.Path = arr_ShareFolder(i, 0).ToString
								
								' TXTWABC folders name their daily file with dots and no padding,
								' for example 5.3.yyyy on the fifth of March, while other folders
								' use a two-digit day and unpadded month, giving 053yyyy.
								If UCase(s_lclPCSFolder) = "TXTWABC" Then
									s_CurDate = VB.Format(Date.Now.Date, "d.M.yyyy")
								Else
									s_CurDate = VB.Format(Date.Now.Date, "ddMyyyy")
								End If
								' The pattern has no wildcard, so the list holds at most the
								' single file named for today.
								FLstCSV.Pattern = s_CurDate & ".txt"
								
								For k = 0 To FLstCSV.Items.Count - 1
									
									' ProcessFiles is created under the application directory on
									' first use; CopyFile overwrites any earlier copy of the same
									' name.
									If objFileSystemObject.FolderExists(s_ShareFolderPath & s_ShareFolder) = False Then objFileSystemObject.CreateFolder(s_ShareFolderPath & s_ShareFolder)
									objFileSystemObject.CopyFile(arr_ShareFolder(i, 0).ToString & "\" & FLstCSV.Items(k).ToString, s_ShareFolderPath & s_ShareFolder & "\" & s_TSFileName, True)
									
									' These form-level fields are set before each ReadFileData
									' call.
									s_lclMirabexJobSrNo = dtSet.Tables(0).Rows(j)("JobSerialNo").ToString
                                    s_lclInstrumentType = dtSet.Tables(0).Rows(j)("interfacecode").ToString
									
									s_lclInstrumentNo = dtSet.Tables(0).Rows(j)("InstrumentNo").ToString
									s_lclPartNo = dtSet.Tables(0).Rows(j)("PartNo").ToString
									s_lclPartCode = UCase(s_lclPCSFolder)
									
                                    s_lastMonth = VB6.Format(VB.DateAndTime.Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
									
									' ReadFileData gets the copied file path, the folder's last
									' scan time, the source folder, the upper-cased folder name
									' and the copy's bare file name.
									Call ReadFileData(s_ShareFolderPath & s_ShareFolder & "\" & s_TSFileName, arr_ShareFolder(i, 1).ToString, arr_ShareFolder(i, 0).ToString, UCase(s_lclPCSFolder), s_TSFileName)
								Next 
								
							End If
						Next 
					Next 
					
				End If 
				dtSet.Dispose()
				' After all job rows are done the shared job serial field goes back to "0".
				s_lclMirabexJobSrNo = "0"
			End If
			Exit Sub
		Catch excp As Exception
			' Any exception ends the whole run and is reported through DisplayError with the VB
			' error number and description; rows not yet reached are skipped.
			DisplayError(Err.Number, Err.Description, "", "")
		End Try
	End Sub
	
	''' <summary>
	''' Processes every .xls file in each MDLINK instrument folder: copies it under a unique name,
	''' calls ReadFileData on the copy and then moves the original into a history folder.
	''' </summary>
	Private Sub SaveWhirlPoolData()
        Dim objFileSystemObject As New Scripting.FileSystemObject
        Dim objFile As Scripting.File
		Dim s_FileList() As String
        Dim objTextStream As Scripting.TextStream
		Dim s_SQLString As String
		Dim s_Instr_ShareFolder As String
		Dim s_TSFileName As String
		Dim s_CurDate As String
		Dim s_CurMonth As String
		Dim s_lclFileName As String
		Dim arr_JobDetail(,) As String
		Dim s_lclPartCode As String
        Dim s_lclSearchMonth As String
		Dim s_lclDirectoryName As String
        Dim b_FlagFileStatus As Boolean
        Dim s_lastMonth As String
		Dim s_ShareFolderPath As String
        s_SQLString = "" : s_lclFileName = "" : s_CurDate = "" : s_Instr_ShareFolder = ""
        s_CurMonth = "" : s_TSFileName = "" : s_lclSearchMonth = ""
        Dim i, j, k As Integer
		Dim s_lclInstrumentNo As String
		Dim s_lclPartNo As String
		Dim dtSet As System.Data.DataSet
		Dim s_lclPCSFolder As String
        Dim s_HistoryDirectoryName As String
        i = 0 : k = 0 : j = 0
        s_lclDirectoryName = "" : b_FlagFileStatus = False
		
		Try
			Dim arr_ShareFolder(,) As String
			s_ShareFolderPath = My.Application.Info.DirectoryPath
			s_Instr_ShareFolder = "\ProcessFiles"
			PBarFileStatus.Maximum = 100
			PBarFileStatus.Value = 0
			
			s_SQLString = "Select PCSFolderpath, LastScanDateTime,ScanningFrequency From ConfigureFolderPath"
			dtSet = DataSetReturn(s_SQLString)
			ReDim arr_ShareFolder(dtSet.Tables(0).Rows.Count - 1, 1)
			For i = 0 To dtSet.Tables(0).Rows.Count - 1
                arr_ShareFolder(i, 0) = dtSet.Tables(0).Rows(i)("PCSFolderpath").ToString
				arr_ShareFolder(i, 1) = dtSet.Tables(0).Rows(i)("LastScanDateTime").ToString
                i_lclDataFetchFreq = CShort(dtSet.Tables(0).Rows(0)("ScanningFrequency").ToString)
			Next 
			
            ' Cleared here and refilled with a message at the end when no file was handled in any
            ' folder.
            lblNoCSVFile.Text = ""
			Call CheckShareFolderExist()
			dtSet.Dispose()
			
			If b_FormClose = False Then
				
				s_SQLString = "select Distinct jobparameter.InstrumentNo,job.PartNo, job.MachineNo, job.JobSerialNo,instrumentinterface.interfacecode "
				s_SQLString = s_SQLString & " from job , jobparameter,instrumenttype,instrumentinterface"
				s_SQLString = s_SQLString & " Where jobparameter.instrumenttype = instrumenttype.instrumenttype"
				s_SQLString = s_SQLString & " and job.JobSerialNo = jobparameter.JobSerialNo "
				s_SQLString = s_SQLString & " And instrumentinterface.interfacecode = instrumenttype.interfacecode"
                ' Only MDLINK instruments are selected, unlike the three text interfaces of
                ' SaveMirabexData.
                s_SQLString = s_SQLString & " And (instrumentinterface.interfacecode = 'MDLINK' )  "

				s_SQLString = s_SQLString & " and job.Jobserialno in (" & s_lclJobSerNo & ")"
				dtSet = DataSetReturn(s_SQLString)
				
				If dtSet.Tables(0).Rows.Count > 0 Then
					
					ReDim arr_JobDetail(dtSet.Tables(0).Rows.Count - 1, 3)
					
					For j = 0 To dtSet.Tables(0).Rows.Count - 1
						
                        s_TSFileName = Format(VB.Now, "ddMMyyyy_hhmmss") & "_" & dtSet.Tables(0).Rows(j)("PartNo").ToString & "_" & dtSet.Tables(0).Rows(j)("MachineNo").ToString
                        s_TSFileName = s_TSFileName & ".xls"

						For i = 0 To arr_ShareFolder.Length \ 2 - 1
							
							s_lclPCSFolder = arr_ShareFolder(i, 0).ToString
							Do While InStr(s_lclPCSFolder, "\") <> 0
								s_lclPCSFolder = Mid(s_lclPCSFolder, InStr(s_lclPCSFolder, "\") + 1)
							Loop 
							lblFileName.Text = UCase(s_lclPCSFolder)
							If dtSet.Tables(0).Rows(j)("InstrumentNo").ToString = UCase(s_lclPCSFolder) Then
								
								FLstCSV.Path = arr_ShareFolder(i, 0).ToString
								
								' s_CurDate is never set in this method, so the pattern is just
								' *.xls.
								FLstCSV.Pattern = s_CurDate & "*.xls"
								
								' Select all xls files of the folder at a time
								
								Dim DIUsers As New IO.DirectoryInfo(arr_ShareFolder(i, 0).ToString)
								Dim FIUsers() As IO.FileInfo
								Dim FI As IO.FileInfo
								
								' Each file's name and last write time are kept at the same index
								' so they can be placed together in the DataTable below.
								FIUsers = DIUsers.GetFiles("*.xls")
                                ' With no .xls files this ReDim yields an empty array, so the file
                                ' loop below does nothing.
                                ReDim s_FileList(FIUsers.Length - 1)

                                Dim ArrListFIUsers As New ArrayList

                                Dim i_fileIndex As Integer = 0

                                For Each FI In FIUsers

                                    s_FileList(i_fileIndex) = FI.Name

                                    ArrListFIUsers.Add(FI.LastWriteTime)

                                    i_fileIndex = i_fileIndex + 1

                                Next

                                Dim Folderfilelist As DataTable
                                Folderfilelist = New DataTable

                                Folderfilelist.Columns.Add("FileName")
                                Folderfilelist.Columns.Add("FileDate", GetType(Date))
                                Dim dr As DataRow
                                For i_count As Integer = 0 To s_FileList.Length - 1
                                    dr = Folderfilelist.NewRow
                                    dr(0) = s_FileList(i_count)
                                    dr(1) = CDate(ArrListFIUsers(i_count))
                                    Folderfilelist.Rows.Add(dr)
                                Next
                                ' Without a sort the view keeps the order returned by GetFiles.
                                Dim objView As New DataView(Folderfilelist)

                                ' The view is sorted oldest first only when the folder has a
                                ' LastScanDateTime and that date is before today.
                                If arr_ShareFolder(i, 1).ToString.Trim = "" = False Then
                                    If arr_ShareFolder(i, 1).ToString = "" Or CDate(arr_ShareFolder(i, 1).ToString).Date < Date.Now.Date = True Then
                                        objView.Sort = "FileDate Asc"

                                    End If
                                End If
                                ArrListFIUsers = New ArrayList

                                ' Rewriting both lists from the view keeps names and dates paired
                                ' in the chosen order; the dates are now stored as strings.
                                For i_count As Integer = 0 To objView.Count - 1
                                    s_FileList(i_count) = objView.Item(i_count)("FileName").ToString
                                    ArrListFIUsers.Add(objView.Item(i_count)("FileDate").ToString)
                                Next

                                PBarFileStatus.Value = 0
                                PBarFileStatus.Maximum = s_FileList.Length
                                ' The guard avoids dividing by zero; with 8 files the maximum is 8
                                ' and the step 8 / 8 = 1, so each file advances the bar by one.
                                If s_FileList.Length > 0 Then
                                    PBarFileStatus.Step = PBarFileStatus.Maximum / s_FileList.Length
                                End If

                                For k = 0 To s_FileList.Length - 1
                                    b_FlagFileStatus = True
                                    PBarFileStatus.Visible = True
                                    lblFileName.Visible = True
                                    lblFileStatus.Visible = True
                                    lblFileStatus.Text = k + 1 & " / " & s_FileList.Length & " " & objLanguage.GetResString(2382)
                                    PBarFileStatus.Value = PBarFileStatus.Value + PBarFileStatus.Step
                                    lblFileName.Refresh()
                                    lblFileStatus.Refresh()

									' Create new file name every time for the processed file so that the file name will be unique
									If objFileSystemObject.FolderExists(s_ShareFolderPath & s_Instr_ShareFolder) = False Then objFileSystemObject.CreateFolder(s_ShareFolderPath & s_Instr_ShareFolder)
                                    ' The loop index k is appended because several files can be
                                    ' copied within the same second and would otherwise share a
                                    ' name.
                                    s_TSFileName = Format(VB.Now, "ddMMyyyy_hhmmss") & "_" & dtSet.Tables(0).Rows(j)("PartNo").ToString & "_" & dtSet.Tables(0).Rows(j)("MachineNo").ToString
									s_TSFileName = s_TSFileName & "_" & k & ".xls"
									objFileSystemObject.CopyFile(arr_ShareFolder(i, 0).ToString & "\" & s_FileList(k).ToString, s_ShareFolderPath & s_Instr_ShareFolder & "\" & s_TSFileName, True)

                                    s_lclMirabexJobSrNo = dtSet.Tables(0).Rows(j)("JobSerialNo").ToString
                                    s_lclInstrumentType = dtSet.Tables(0).Rows(j)("interfacecode").ToString
                                    s_lclInstrumentNo = dtSet.Tables(0).Rows(j)("InstrumentNo").ToString
                                    s_lclPartNo = dtSet.Tables(0).Rows(j)("PartNo").ToString
                                    s_lclPartCode = UCase(s_lclPCSFolder)

                                    s_lastMonth = VB6.Format(VB.DateAndTime.Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")

                                    ' The copy in ProcessFiles is read, not the source file, which
                                    ' is moved only after this call returns.
                                    Call ReadFileData(s_ShareFolderPath & s_Instr_ShareFolder & "\" & s_TSFileName, arr_ShareFolder(i, 1).ToString, arr_ShareFolder(i, 0).ToString, UCase(s_lclPCSFolder), s_TSFileName)

                                    ' Move file to history

                                    If CDate(ArrListFIUsers(k).ToString()) < Date.Now Then
                                        ' History files go under HistoryFiles\InstrumentNo\
                                        ' followed by a three-letter month name and four-digit
                                        ' year.
                                        s_HistoryDirectoryName = My.Application.Info.DirectoryPath + "\HistoryFiles\" & dtSet.Tables(0).Rows(j)("InstrumentNo").ToString.Trim

                                        If My.Computer.FileSystem.DirectoryExists(s_Instr_ShareFolder) = False Then
                                            My.Computer.FileSystem.CreateDirectory(s_Instr_ShareFolder) ' Dir Name with path   
                                        End If

                                        If My.Computer.FileSystem.DirectoryExists(s_HistoryDirectoryName) = False Then
                                            My.Computer.FileSystem.CreateDirectory(s_HistoryDirectoryName) ' Dir Name with path
                                        End If

                                        s_lastMonth = VB6.Format(VB.DateAndTime.Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
                                        s_HistoryDirectoryName = s_HistoryDirectoryName & "\" & s_lastMonth
                                        If My.Computer.FileSystem.DirectoryExists(s_HistoryDirectoryName) = False Then
                                            My.Computer.FileSystem.CreateDirectory(s_HistoryDirectoryName)
                                        End If
                                        ' The move runs only after ReadFileData has read the copy,
                                        ' so the source file stays in place while it is read.
                                        ' A file of the same name already in this month's folder
                                        ' sends this one to a subfolder named from the current
                                        ' time, as ReadSellanexCSVFile does.
                                        If System.IO.File.Exists(s_HistoryDirectoryName & "\" & s_FileList(k).ToString) Then
                                            ' The subfolder name joins day, month name, year,
                                            ' hour, unpadded minute and seconds of the current
                                            ' time.
                                            s_HistoryDirectoryName = s_HistoryDirectoryName & "\" & VB6.Format(Now, "dd") & VB6.Format(Now, "mmm") & VB6.Format(Now, "yyyy") & VB6.Format(Now, "hh") & Minute(Now) & VB6.Format(Now, "ss")
                                            My.Computer.FileSystem.CreateDirectory(s_HistoryDirectoryName)
                                        End If
                                        System.IO.File.Move(arr_ShareFolder(i, 0).ToString & "\" & s_FileList(k).ToString, s_HistoryDirectoryName & "\" & s_FileList(k).ToString)
                                    End If

                                Next

                            End If
                        Next

                    Next

                End If
                dtSet.Dispose()
                ' b_FlagFileStatus is set by the first file processed in any folder, so the
                ' resource message appears only when none were found.
                If b_FlagFileStatus = False Then lblNoCSVFile.Text = objLanguage.GetResString(871)
                s_lclMirabexJobSrNo = "0"
            End If
            Exit Sub
		
		Catch excp As Exception
			DisplayError(Err.Number, Err.Description, "", "")
		End Try
		
	End Sub

    ''' <summary>
    ''' Adds a DateTime column named columnName &amp; id to the passed table, fills it from values
    ''' that parse as dates and leaves other rows blank, then returns a copy sorted on it newest
    ''' first with the helper column removed.
    ''' </summary>
    Public Function SortByAlphanumericColumn(ByVal dtUnsorted As DataTable, ByVal columnName As String, ByVal id As String) As DataTable
        ' Sort on a temporary date column parsed from the given column
        Dim temporaryColumn As String = columnName & id

        dtUnsorted.Columns.Add(New DataColumn(temporaryColumn, GetType(DateTime)))
        For Each dataRow As DataRow In dtUnsorted.Rows
            Dim d As DateTime
            If DateTime.TryParse(dataRow(columnName).ToString(), d) Then
                dataRow(temporaryColumn) = d
            End If
        Next

        dtUnsorted.DefaultView.Sort = String.Format("{0} DESC", temporaryColumn, columnName)
        ' ToTable copies rows in view order, which is why the input table can be disposed right
        ' after.
        Dim sortedData As DataTable = dtUnsorted.DefaultView.ToTable(dtUnsorted.TableName)
        dtUnsorted.Dispose()

        ' Remove the temporary sorting field
        sortedData.Columns.Remove(temporaryColumn)
        ' The returned table has no pending changes, so its rows show as unchanged.
        sortedData.AcceptChanges()

        Return sortedData
    End Function


End Class
