' Drives the reading-data form's timed refresh and some helpers for the Excel SCL source. Each
' timer tick runs setup calls and then, only for sources outside a fixed set of flags, the refresh
' chain of parameter details, sample number, last readings, grid update and display. It then
' switches the timer off and sets the Scan button by source. InsertIntoOutOfSpecReading works out
' sample and reading serial numbers, builds an INSERT into OutOfSpecJobReading and leaves the job
' serial and parameter code in form fields, which BestSample reads afterwards. Other helpers log
' unscanned file names, split share folder paths, read one Excel cell and lay out a three-column
' file grid.
Imports Microsoft.VisualBasic.PowerPacks
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports System.IO
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.form
	
	
	''' <summary>
	''' A tick does one refresh, because the timer is disabled further down, so a further refresh
	''' needs the timer enabled again.
	''' </summary>
	Private Sub tmrToFillGrid_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrToFillGrid.Tick
		
		On Error GoTo err_Renamed
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' For Excel SCL the share folder array is filled here, before the folder check runs.
		Call DataFetchingFrequency()
		If g_ExcelSCL Then
			Call ShareFolderPathArray()
		End If
		
		
		' These sources read no share folder here (PFocus checks its own when it scans), so the
		' folder check is skipped.
		If g_HeatTreatment = True Or g_SELLANEXSanand = True Or g_MirabexMySQL = True Or g_Telrevex = True Or g_OPCServer = True Or g_MirabexPFocus = True Then
		Else
			Call CheckShareFolderExist()
		End If
		
		' The close flag is read only after the calls above have run, and when it is set the tick
		' stops the timer, frees Close and skips the refresh.
		If b_FormClose = True Then
			tmrToFillGrid.Enabled = False
			cmdClose.Enabled = True
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
			Exit Sub
		End If
		
		
		'REST WILL BE FOR PPO AND UNISPEC
		If g_HeatTreatment = False Then
			lblNoCSVFile.Text = objLanguage.GetResString(3943) 'Updating Reading Please Wait ...
		End If
		
		' The refresh chain runs only when none of the seven source flags below is set. Heat
		' treatment and the remaining sources pass, and Excel SCL runs the same chain through
		' ExcelSCLGridRelated. Each step depends on the one before it: parameters, then sample
		' number, then readings, then the grid.
		If g_ExcelSCL = False Then
			If g_SELLANEXSanand = False Then
				If g_MirabexPFocus = False Then
					If g_MirabexMySQL = False Then
						If g_Telrevex = False Then
							If g_OPCServer = False Then
								If g_WhirlPool = False Then
									Call ConfigurePercentage()
									Call UpdateParameterDetails()
									
									Call GetSampleNo()
									Call UpdateSampleDetails()
									
									Call GetLastReadings()
									Call UpdateGrid()
									
									Call DisplaySampleOrReading()
									
									' When the SampleNo header shows the measurement text, there
									' is no reading count to show, so ReadingNo is hidden and Part
									' is widened to 235.
									If grdReadings.get_ColHeaderText("SampleNo") = objLanguage.GetResString(2848) Then 'Measurement
										grdReadings.set_ColVisible("ReadingNo", False)
										grdReadings.set_ColWidth("Part", 235)
									End If
								End If
							End If
						End If
					End If
				End If
			End If
		End If
		
		
		tmrToFillGrid.Enabled = False
		
		' For heat treatment Scan is enabled only while the furnace button shows the start text.
		' Elsewhere it is enabled only when none of the six flags is set, and Excel SCL is not
		' among them.
		If g_HeatTreatment = True Then
			If cmdFurnaceStop.Text = objLanguage.GetResString(4062) Then 'Furnace Start
				cmdScan.Enabled = True
			Else
				cmdScan.Enabled = False
			End If
		Else
			If g_SELLANEXSanand = False Then
				If g_MirabexPFocus = False Then
					If g_MirabexMySQL = False Then
						If g_Telrevex = False Then
							If g_OPCServer = False Then
								If g_WhirlPool = False Then
									cmdScan.Enabled = True
								End If
							End If
						End If
					End If
				End If
			End If
		End If
		cmdClose.Enabled = True
		
		
		lblNoCSVFile.Text = ""
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
		Exit Sub
		
' The handler only reports the error, so the timer, cursor and buttons keep the state they had
' when the error was raised.
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
	End Sub
	
	
	''' <summary>
	''' Returns the BestSample column of the first row for l_lclJobSerialNumber and
	''' s_lclParameterCode, so those fields must be set first. An empty value gives 0. With no rows,
	''' Rows(0) raises an error and the function returns the 0 set below.
	''' </summary>
	Private Function BestSample() As Double
		Dim s_SQLQuery As String
		Dim objRecordSet As DataSet
		Dim s_ReadingDate As String
		On Error GoTo err_Renamed
		
		BestSample = 0
		
		s_ReadingDate = ""
		
		s_SQLQuery = " SELECT  jp.* ,inst.description as Instdescription, UM.UOMDescription as UomDescription,wqap.settingvalue," & "wqap.MeasuringType, wqap.partparatype ,wqap.InterfaceCode,part.partname as partdesc ," & " process.processdescription as prdesc" & " from jobparameter jp,woqapparameter wqap,Instrument inst,Unitofmeasurement UM," & " part,process Where jp.partNo = wqap.partNo And jp.WorkOrderNo = wqap.WorkOrderNo and jp.workorderdate = wqap.workorderdate" & " and jp.processcode = wqap.processcode and jp.partparacode = wqap.partparacode" & " and jp.InstrumentNo = inst.InstrumentNo and jp.Uomcode = UM.UomCode and jp.partNo = Part.partNo" & " and jp.processcode = process.processcode and jp.jobserialno = " & l_lclJobSerialNumber & " and jp.partparacode = " & "'" & Replace(Trim(s_lclParameterCode), "'", "''") & "'"
		
		objRecordSet = DataSetReturn(s_SQLQuery)
		
		If objRecordSet.Tables(0).Rows(0).Item("BestSample").ToString() = "" Then
			BestSample = 0
		Else
			' The text is converted implicitly to Double on assignment.
			BestSample = objRecordSet.Tables(0).Rows(0).Item("BestSample").ToString()
		End If
		
		objRecordSet.Dispose()
		
		
		
		Exit Function
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
		
	End Function
	
	''' <summary>
	''' Reading date and time arguments are used only by sources that are neither the common Sellanex
	''' file nor MirabexPFocus.
	''' </summary>
	Private Sub InsertIntoOutOfSpecReading(ByRef i_ParaIndex As Short, ByRef i_JobIndex As Short, Optional ByVal s_ReadingDateHT As String = "", Optional ByVal s_ReadingTimeHT As String = "")
		Dim s_lclSQLQuery As String
		Dim s_ReadingTime As String
		Dim s_ReadingDate As String
		Dim i_Row As Short
		Dim s_Reading As String
		Dim s_Sampleno As String
		Dim s_CurrentReadingno As String
		
		Dim rs As DataSet
		Dim s_lcljobSQLQuery As String
		Dim s_MaxReadingNoSQLQuery As String
		Dim MaxReadingNoRs As DataSet
		Dim i_ReadingSerialNo As Short
		
		On Error GoTo err_Renamed
		
		s_lclSQLQuery = ""
		s_ReadingTime = ""
		s_ReadingDate = ""
		s_CurrentReadingno = ""
		s_Reading = ""
		s_Sampleno = ""
		
		
		l_lclSampleNo = 0
		i_ReadingSerialNo = 0
		
		' The grid cell holds "reading/sample", so "3/5" splits into reading "3" and sample size
		' "5".
		i_Row = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).i_GridRow
		s_CurrentReadingno = grdReadings.get_CellValue(i_Row, "ReadingNo")
		s_Reading = Mid(s_CurrentReadingno, 1, InStr(1, s_CurrentReadingno, "/") - 1)
		s_Sampleno = Mid(s_CurrentReadingno, InStr(1, s_CurrentReadingno, "/") + 1)
		
		
		' OrElse stops the CShort calls when the reading is blank. For "3/5" the serial is 4,
		' while "5/5", "0/5" and "/5" all restart at 1.
		If Trim(s_Reading) = "" OrElse Trim(s_Reading) = "0" OrElse CShort(s_Reading) >= CShort(s_Sampleno) Then
			i_ReadingSerialNo = 1
		Else
			i_ReadingSerialNo = CShort(s_Reading) + 1
		End If
		
		
		' Sellanex common file (not heat treatment) takes the CSV time when automatic and the
		' current time when manual. PFocus always takes the CSV time, and the other sources take
		' the arguments.
		If g_SellanexCommonFile = True And g_HeatTreatment = False Then
			If b_lclAutomatic = True Then
				s_ReadingTime = VB6.Format(s_lclCSVFileReadingTime, "hh:mm:ss AM/PM")
				' Any periods in the formatted time become colons, and dashes in the CSV date
				' become slashes before ChangeDateFormat.
				s_ReadingTime = Replace(s_ReadingTime, ".", ":")
				
				
				s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "-", "/")
				s_ReadingDate = s_lclCSVFileReadingDate
				
			Else
				s_ReadingTime = VB6.Format(TimeOfDay, "HH:MM:SS AM/PM")
				s_ReadingTime = Replace(s_ReadingTime, ".", ":")
				
				
				s_ReadingDate = CStr(Now.Date)
				
			End If
		Else
			If g_MirabexPFocus = True Then
				s_ReadingTime = VB6.Format(s_lclCSVFileReadingTime, "hh:mm:ss AM/PM")
				s_ReadingTime = Replace(s_ReadingTime, ".", ":")
				
				
				s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "-", "/")
				s_ReadingDate = s_lclCSVFileReadingDate
				
			Else
				' Reading date and reading time is recorded from the CSV or excel file.
				s_ReadingDate = s_ReadingDateHT
				s_ReadingTime = s_ReadingTimeHT
			End If
			
		End If
		
		' These job fields are form-level and keep their values after this call, which BestSample
		' relies on.
		l_lclJobSerialNumber = j_lclJobs(i_JobIndex).l_JobSerialNumber
		s_lclJobStartDate = j_lclJobs(i_JobIndex).s_JobStartDate
		s_lclJobStartTime = j_lclJobs(i_JobIndex).s_JobStartTime
		s_lclParameterCode = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).s_Code
		
		''Existing Sample Fetch
		s_lcljobSQLQuery = "Select Max(JR.SampleNo) as MaxSampleNo from JobReading JR where " & " JR.JobSerialNo=" & CStr(l_lclJobSerialNumber) & " and " & " JR.PartParaCode='" & Replace(s_lclParameterCode, "'", "''") & "'"
		
		' The sample number follows JobReading, not the out-of-spec table. With no readings it is
		' 1. With sample size 5 and latest sample 3, a highest serial of 5 gives 4 and a serial of
		' 2 keeps 3. A higher serial leaves the 0 set earlier.
		rs = DataSetReturn(s_lcljobSQLQuery)
		
		If rs.Tables(0).Rows.Count > 0 Then
			
			If rs.Tables(0).Rows(0).Item("MaxSampleNo").ToString() = "" Then
				l_lclSampleNo = 1
			Else
				
				s_MaxReadingNoSQLQuery = "Select Max(JR.ReadingSerialNo) MaxReadingSrNo from JobReading JR where "
				s_MaxReadingNoSQLQuery = s_MaxReadingNoSQLQuery & " JR.JobSerialNo=" & CStr(l_lclJobSerialNumber) & " and " & " JR.PartParaCode='" & Replace(s_lclParameterCode, "'", "''") & "' "
				s_MaxReadingNoSQLQuery = s_MaxReadingNoSQLQuery & "and " & " JR.Sampleno=" & rs.Tables(0).Rows(0).Item("MaxSampleNo").ToString() & ""
				MaxReadingNoRs = DataSetReturn(s_MaxReadingNoSQLQuery)
				If MaxReadingNoRs.Tables(0).Rows.Count > 0 Then
					If CDbl(MaxReadingNoRs.Tables(0).Rows(0).Item("MaxReadingSrNo").ToString()) = i_lclSampleSize Then
						' The string from the DataSet is converted to a number before 1 is added.
						l_lclSampleNo = rs.Tables(0).Rows(0).Item("MaxSampleNo").ToString() + 1
					Else
						If Val(MaxReadingNoRs.Tables(0).Rows(0).Item("MaxReadingSrNo").ToString()) < i_lclSampleSize Then
							l_lclSampleNo = rs.Tables(0).Rows(0).Item("MaxSampleNo").ToString()
						End If
					End If
					
				End If
				MaxReadingNoRs.Dispose()
			End If
			
		End If
		
		'To handle the Date and Time in DD/MM/YYYY Format
		s_lclSQLQuery = " Insert into OutOfSpecJobReading (Reading, SampleNo, JobSerialNo, PartParaCode, "
		s_lclSQLQuery = s_lclSQLQuery & " JobStartDate, JobStartTime, ReadingSerialNo, ReadingDate, ReadingTime,BatchNo"
		' RollNo is added only for Excel SCL, matching the extra value appended further down.
		If g_ExcelSCL Then
			s_lclSQLQuery = s_lclSQLQuery & ",RollNo)"
		Else
			s_lclSQLQuery = s_lclSQLQuery & ")"
		End If
		s_lclSQLQuery = s_lclSQLQuery & " values (" & ReplaceCommaByDecimal(d_lclReading) & ", " & l_lclSampleNo & ","
		s_lclSQLQuery = s_lclSQLQuery & " " & l_lclJobSerialNumber & ", '" & Replace(s_lclParameterCode, "'", "''") & "'," & ChangeDateFormat(s_lclJobStartDate) & ","
		s_lclSQLQuery = s_lclSQLQuery & " '" & Replace(s_lclJobStartTime, "'", "''") & "'," & i_ReadingSerialNo & ","
		' Only Sellanex common file and PFocus insert s_ReadingDate. Others insert the current
		' date, so s_ReadingDateHT never reaches the row, though s_ReadingTimeHT does.
		s_lclSQLQuery = s_lclSQLQuery & " " & IIf(g_SellanexCommonFile = True Or g_MirabexPFocus = True, ChangeDateFormat(s_ReadingDate), ChangeDateFormat(Now.Date)) & ","
		s_lclSQLQuery = s_lclSQLQuery & " '" & Replace(s_ReadingTime, "'", "''") & "','" & Replace(s_lclCSVBatchNo, "'", "''") & "'"
		If g_ExcelSCL Then
			s_lclSQLQuery = s_lclSQLQuery & ",'" & Replace(s_lclRollNo, "'", "''") & "')"
		Else
			s_lclSQLQuery = s_lclSQLQuery & ")"
		End If
		Call ExecuteNonQueryForDML(s_lclSQLQuery)
		
		rs.Dispose()
		
		
		Exit Sub
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
		
	End Sub
	Private Sub WriteUnScanInLogFile(ByRef s_FolderPath As String, ByRef s_UnscanFileName As String)
	
		
		Dim strWriteCSV As String
		Dim s_FileName As String
		Dim oFSO As New Scripting.FileSystemObject
		Dim oFSO2 As Object
		Dim tsOut As Scripting.TextStream
		On Error GoTo err_Renamed
		
		strWriteCSV = ""
		
		oFSO2 = CreateObject("Scripting.FileSystemObject")
		' The name is day, month and year without zero padding, so day 5 of month 3 gives "53"
		' followed by the year.
		s_FileName = CStr(DateAndTime.Day(Now.Date)) & CStr(Month(Now.Date)) & CStr(Year(Now.Date)) & ".txt"
		' A missing folder is created along with an empty log file, so the FileExists branch then
		' appends to it.
		If oFSO2.FolderExists(s_FolderPath) = False Then
			oFSO2.CreateFolder(s_FolderPath)
			oFSO2.CreateTextFile(s_FolderPath & "\" & s_FileName).Close()
		End If
		If oFSO.FileExists(s_FolderPath & "\" & s_FileName) Then
			' Opens for appending without creating, in ASCII mode.
			tsOut = oFSO.OpenTextFile(s_FolderPath & "\" & s_FileName, Scripting.IOMode.ForAppending, False, Scripting.Tristate.TristateFalse)
		Else
			tsOut = oFSO.CreateTextFile(s_FolderPath & "\" & s_FileName, True, False)
		End If
		tsOut.WriteLine("Unscan file name is " & s_UnscanFileName)
		tsOut.Close()
		tsOut = Nothing
		oFSO = Nothing
		Exit Sub
		
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
		
	End Sub
	
	''' <summary>
	''' Each comma-separated entry of g_PartCode becomes one share folder path, so "A,B" gives two
	''' entries.
	''' </summary>
	Private Sub ShareFolderPathArray()
		'For Excel file Source for SCL
		Dim i_lclIndexPart As Short
		Dim i_lclRowNo As Short
		On Error GoTo err_Renamed
		i_lclIndexPart = 0
		i_lclRowNo = 0
		s_lclShareFolderPath = Split(g_PartCode, ",")
		Exit Sub
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
	End Sub
	
	Private Sub ExcelSCLGridRelated()
		On Error GoTo err_Renamed
		' The count is reset before GetDataInArray, so the chain below runs only when that call
		' leaves a nonzero count.
		i_lcljobCount = 0
		Call GetDataInArray()
		
		
		
		If i_lcljobCount <> 0 Then
			Call ConfigurePercentage()
			Call UpdateParameterDetails()
			
			Call GetSampleNo()
			Call UpdateSampleDetails()
			
			Call GetLastReadings()
			Call UpdateGrid()
			
			Call DisplaySampleOrReading()
			
			If grdReadings.get_ColHeaderText("SampleNo") = objLanguage.GetResString(2848) Then 'Measurement
				grdReadings.set_ColVisible("ReadingNo", False)
				grdReadings.set_ColWidth("Part", 235)
			End If
		End If
		Exit Sub
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
	End Sub
	
	
	''' <summary>
	''' Starts a new hidden Excel instance with alerts and events off for each call. The range
	''' starts at A1, so row and column match sheet coordinates. The workbook is closed without
	''' saving.
	''' </summary>
	Private Function ExcelPartMachineCode(ByVal i_RowNo As Short, ByVal i_ColNo As Short, ByVal s_FileName As String) As String
		Dim objWorkSheet As Object
		
		On Error GoTo err_Renamed
		
		ExcelPartMachineCode = ""
		
		objExcelApp = CreateObject("Excel.Application")
		objExcelApp.DisplayAlerts = False
		objExcelApp.ScreenUpdating = False
		objExcelApp.EnableEvents = False
		objExcelApp.WorkBooks.Open(s_FileName)
		
		objExcelApp.Visible = False
		
		objWorkSheet = objExcelApp.Range("A1:Z1000")
		ExcelPartMachineCode = objWorkSheet.Cells(i_RowNo, i_ColNo).value
		objExcelApp.ActiveWorkbook.Close(0)
		
		
		
		Exit Function
		
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
		' The Excel instance is quit on this error path.
		If Not objExcelApp Is Nothing Then objExcelApp.Quit()
		
	End Function
	
	
	Private Sub ColAssign(ByVal DgvFileStatus As DataGridView)
		On Error GoTo err_Renamed
		With DgvFileStatus
			'declare column header
			
			
			Dim colWidth As Double
			' The width less 40 is split into three equal columns, so a width of 640 gives 200
			' each.
			colWidth = (DgvFileStatus.Width - 40) / 3
			
			.RowHeadersVisible = False
			' The row height is 240 twips converted to pixels plus 1.5, rounded on assignment to
			' the integer Height.
			.RowTemplate.Height = (VB6.TwipsToPixelsY(240) + 1.5)
			
			.Columns.Add("AFile", objLanguage.GetResString(3979)) 'Available Files
			.Columns("AFile").Width = colWidth
			.Columns("AFile").SortMode = DataGridViewColumnSortMode.NotSortable
			
			.Columns.Add("SFile", objLanguage.GetResString(3981)) 'Selected Files
			.Columns("SFile").Width = colWidth
			.Columns("SFile").SortMode = DataGridViewColumnSortMode.NotSortable
			
			.Columns.Add("USFile", objLanguage.GetResString(3983)) 'Un-Selected Files
			.Columns("USFile").Width = colWidth
			.Columns("USFile").SortMode = DataGridViewColumnSortMode.NotSortable
			
			.BringToFront()
		End With
		
		Exit Sub
err_Renamed: 
		Call DisplayError(Err.Number, Err.Description)
	End Sub
End Class
