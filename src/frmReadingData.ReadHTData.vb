' Pulls historised values for each parameter row in grdReadings from a server through a late-bound
' COM object, and stores each value as a reading. It first fixes a request window: the start comes
' from the server details, a later furnace stop time, or the end saved by the previous call, and
' the end comes from the current time with the server delay applied. Form-level fields carry state
' between calls: s_lclEndTime, d_lclEndDate, b_lclFetchTime, b_lclFormLoad and b_lclStopDumping.
' The window is split into calendar-day chunks, and RetrieveData is called per row and chunk.
' Array indices are turned into timestamps using the averaging step, and LastAccessDate is written
' back to the database after the last chunk. Timing lines go to a ProcessTime file and messages to
' a LogFiles file, both named for the day; any runtime error jumps to the DisplayError handler at
' the end.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports ProRead.ModCommon
Imports System.Convert
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Takes no arguments: inputs are the grid, the txtArchPath and txtDisplayHr boxes and
	''' form-level fields, and the next call sees this call's results through s_lclEndTime,
	''' d_lclEndDate and b_lclFetchTime.
	''' </summary>
	Private Sub ReadHTData()
		Dim l_SDate As Date
		Dim l_STime As Date
		Dim l_EndRequestDate As Date
		Dim l_TimeTo As Date
		Dim l_DateTime As Date
		Dim l_PrevStartReadingDate As Date
		Dim l_Start_Date_Time As Date
		Dim l_ServerCutOff As Date
		Dim l_PrevEndReadingDate As Date
		Dim l_FirstTimeFrom As Date
		Dim l_FileLastModified As Date
		Dim l_ReqEndTime As Date
		Dim l_ReqStartTime As Date
		Dim l_EDate As Date
		Dim l_TimeFrom As Date
		Dim l_ReadingDate As Date
		Dim l_DelayedTime As Date
		Dim l_EndReadingTime As Date
		Dim l_StartReadingTime As Date
		
		Dim l_RqstTagCounter As Short
		Dim l_AnCT As Short
		Dim l_noofrec As Short
		Dim l_County As Short
		Dim l_ForLoopCounter As Short
		Dim l_FirstAgType As Short
		Dim l_reqtimdiff As Short
		Dim l_JobIndex As Short
		Dim l_paraIndex As Short
		Dim l_AggIntrv As Short
		Dim l_i As Short
		
		Dim l_JobSerialNo As Integer
		Dim l_ServerDelay As Integer
		
		Dim objPlantScape As Object
		Dim oFile As Object
		Dim FSO As Object
		Dim f As Scripting.TextStream
		
		Dim l_ForLoopStatus As String
		Dim l_StrNameOfFile As String
		Dim l_PHTAvgType As String
		Dim l_LastAccessDate As String
		Dim l_StrEndRequestTime As String
		Dim l_StrTimeTo As String
		Dim l_PrevStartReadingDateTime As String
		Dim l_FurnaceStopDateTime As String
		Dim l_RestrictedString As String
		Dim l_MsgResult As String
		Dim l_Str As String
		Dim l_strScalingFactor As String
		Dim l_ScalingFactor As String
		Dim l_PrevEndReadingDateTime As String
		Dim l_StrFirstTimeFrom As String
		Dim l_TagName As String
		Dim l_ReqReadingTime As String
		Dim l_StrReqEndTime As String
		Dim l_StrNoOfFields As String
		Dim l_StrReqStartTime As String
		Dim l_Server As String
		Dim l_Query As String
		Dim l_ETime As String
		Dim l_StrTimeFrom As String
		Dim l_ReadingTime As String
		Dim l_PHTFileName As String
		
		Dim l_ReadValue() As String
		Dim ll_ServerDetails() As String
		
		Dim l_Exit As Boolean
		Dim l_DataDumpedAtleastOnceBool As Boolean
		Dim l_CheckDataLessFromServerBool As Boolean
		Dim l_BlankLine As Boolean
		Dim l_FirstDataLessBool As Boolean
		
		Err.Clear()
		' Any runtime error, including failed implicit conversions under Option Strict Off, jumps
		' to L3, so rows already saved before the error stay saved.
		On Error GoTo L3
		
		l_Server = ""
		l_StrNameOfFile = ""
		l_PHTAvgType = ""
		l_TagName = ""
		l_ETime = ""
		l_StrEndRequestTime = ""
		l_Query = ""
		l_LastAccessDate = ""
		l_ForLoopStatus = ""
		l_ReadingTime = ""
		l_MsgResult = ""
		l_PHTFileName = ""
		l_StrTimeFrom = ""
		l_StrTimeTo = ""
		l_Str = ""
		l_ReqReadingTime = ""
		l_StrNoOfFields = ""
		l_ScalingFactor = ""
		l_StrReqStartTime = ""
		l_StrReqEndTime = ""
		l_RestrictedString = ""
		l_ServerDelay = 0
		l_JobSerialNo = 0
		l_i = 0
		l_noofrec = 0
		l_JobIndex = 0
		l_paraIndex = 0
		l_reqtimdiff = 0
		l_AnCT = 0
		l_ForLoopCounter = 0
		l_FirstAgType = 0
		l_AggIntrv = 0
		l_RqstTagCounter = 0
		' FromOADate(0) is midnight on 30-Dec-1899; the tests below read that date as "no start
		' time supplied".
		l_Start_Date_Time = Date.FromOADate(0)
		
		l_DataDumpedAtleastOnceBool = False
		l_Exit = False
		l_CheckDataLessFromServerBool = False
		l_BlankLine = False
		l_FirstDataLessBool = True
		
		l_SDate = Now.Date
		' The format round trip drops the seconds, so 10:42:37 AM becomes 10:42:00 AM.
		l_STime = CDate(VB6.Format(TimeOfDay, "hh:mm:00 AM/PM"))
		
		'if folders not exists then create it
		FSO = CreateObject("Scripting.FileSystemObject")
		' Makes sure the application folder and its ProcessTime subfolder exist, and that today's
		' timing file exists, before anything is appended to it.
		If FSO.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName) = False Then
			FSO.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName)
			FSO.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime")
			FSO.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime\" & DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt").Close()
		Else
			If FSO.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime") = False Then
				FSO.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime")
				FSO.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime\" & DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt").Close()
			End If
		End If
		If FSO.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime\" & DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt") = False Then
			FSO.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime\" & DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt").Close()
		End If
		
		' Day, month and year are joined without padding, so day 5 of month 3 gives the prefix
		' "53"; the same name is used under both ProcessTime and LogFiles.
		l_PHTFileName = DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt"
		CreateLogFileFolderFile(l_PHTFileName)
		
		'l_Start_Date_Time is starting date time
		s_lclServerDetails = CType(VB6.CopyArray(ServerDetails()), String())
		' Element 0 is the server, 1 the file name, 2 the averaging type text, 3 the delay and 4
		' an optional start date-time; 3 and 4 are converted implicitly.
		ll_ServerDetails = CType(VB6.CopyArray(s_lclServerDetails), String())
		l_Server = ll_ServerDetails(0)
		l_StrNameOfFile = ll_ServerDetails(1)
		l_PHTAvgType = ll_ServerDetails(2)
		l_ServerDelay = ll_ServerDetails(3)
		If ll_ServerDetails(4) <> "" Then
			l_Start_Date_Time = ll_ServerDetails(4)
		End If
		' Current minute minus the delay, e.g. 10:42 AM with a 15 minute delay gives 10:27 AM.
		l_DelayedTime = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, -l_ServerDelay, l_STime)
		l_FurnaceStopDateTime = FurnaceStopDateTime()
		
		If l_FurnaceStopDateTime <> "" Then
			' A furnace stop later than the stored start moves the start forward; when not already
			' waiting, the flag picks the alternative wait message at 605.
			If DateDiff(Microsoft.VisualBasic.DateInterval.Minute, l_Start_Date_Time, CDate(l_FurnaceStopDateTime)) > 0 Then
				l_Start_Date_Time = CDate(l_FurnaceStopDateTime)
				If b_lclFetchTime = False Then
					l_CheckDataLessFromServerBool = True
				End If
			End If
		End If
		
		'if start then set difference otherwise start based on readings
		'this start and end time need to be set based on config
		If b_lclFormLoad = False Then
			' Outside form load, the end saved by the previous call (250) becomes this window's
			' start, and the new end is that start shifted forward by the delay; with nothing
			' saved, the start time itself is used.
			If s_lclEndTime = "" Then
				l_ETime = VB6.Format(l_Start_Date_Time, "hh:mm:00 AM/PM")
				l_EDate = CDate(VB6.Format(l_Start_Date_Time, "dd-MMM-yyyy"))
			Else
				l_ETime = s_lclEndTime
				l_EDate = d_lclEndDate
				
				' E.g. a saved end of 10:00 AM with a 15 minute delay makes the new end 10:15 AM,
				' on the date shifted the same way.
				l_SDate = CDate(VB6.Format(DateAdd(Microsoft.VisualBasic.DateInterval.Minute, l_ServerDelay, l_EDate), "dd-MMM-yyyy"))
				l_STime = CDate(VB6.Format(DateAdd(Microsoft.VisualBasic.DateInterval.Minute, l_ServerDelay, CDate(l_ETime)), "hh:mm:00 AM/PM"))
			End If
		Else
			' On form load the window start is the delayed current time, passed to
			' HTReadingDateTime together with the delay.
			l_ETime = CStr(l_DelayedTime)
			l_EDate = l_SDate
			HTReadingDateTime(l_EDate, l_ETime, l_ServerDelay)
		End If
		
		'a end date for this module is equal to start date from previous module
		
		If VB6.Format(l_Start_Date_Time, "dd-MMM-yyyy") <> "30-Dec-1899" Then
			' Once at least ServerDelay minutes have passed since a real start time, the window
			' runs from it to now as adjusted by LastReadingDateTime; both averaging branches set
			' the same values, and any other averaging text leaves the earlier values.
			If DateDiff(Microsoft.VisualBasic.DateInterval.Minute, l_Start_Date_Time, CDate(Now.Date & " " & TimeOfDay)) >= l_ServerDelay Then
				Select Case l_PHTAvgType
					Case "1 Min", "6 Min", "1 Hr", "8 Hr" 'max Time delay is 1 hr in PHT
						l_EDate = CDate(VB6.Format(l_Start_Date_Time, "dd-MMM-yyyy"))
						l_ETime = VB6.Format(l_Start_Date_Time, "hh:mm:00 AM/PM")
						
						l_SDate = CDate(VB6.Format(Now.Date, "dd-MMM-yyyy"))
						l_STime = CDate(VB6.Format(TimeOfDay, "hh:mm:00 AM/PM"))
						
						LastReadingDateTime(l_SDate, l_STime)
					Case "1 Day" 'max time delay is 1 day
						l_EDate = CDate(VB6.Format(l_Start_Date_Time, "dd-MMM-yyyy"))
						l_ETime = VB6.Format(l_Start_Date_Time, "hh:mm:00 AM/PM")
						
						l_SDate = CDate(VB6.Format(Now.Date, "dd-MMM-yyyy"))
						l_STime = CDate(VB6.Format(TimeOfDay, "hh:mm:00 AM/PM"))
						
						LastReadingDateTime(l_SDate, l_STime)
				End Select
			Else
				' Too soon after the start: only the start is set, and the check at 239 will then
				' route to the wait message.
				If DateDiff(Microsoft.VisualBasic.DateInterval.Minute, l_Start_Date_Time, CDate(Now.Date & " " & TimeOfDay)) < l_ServerDelay Then
					l_EDate = CDate(VB6.Format(l_Start_Date_Time, "dd-MMM-yyyy"))
					l_ETime = VB6.Format(l_Start_Date_Time, "hh:mm:00 AM/PM")
				End If
			End If
		Else
			' No start time on form load: the start is taken from LastReadingDateTime followed by
			' HTReadingDateTime.
			If b_lclFormLoad And VB6.Format(l_Start_Date_Time, "dd-MMM-yyyy") = "30-Dec-1899" Then
				LastReadingDateTime(l_SDate, l_STime)
				
				l_ReadingDate = l_SDate
				l_ReadingTime = CStr(l_STime)
				
				HTReadingDateTime(l_ReadingDate, l_ReadingTime, l_ServerDelay)
				
				l_EDate = l_ReadingDate
				l_ETime = l_ReadingTime
			End If
		End If
		' l_SDate and l_STime, whichever branch set them, become the request end.
		l_StrEndRequestTime = CStr(l_STime)
		l_EndRequestDate = l_SDate
		
		' Fetches only when the end is at least ServerDelay minutes after l_Start_Date_Time; with
		' the 1899 marker the difference is always large enough.
		If DateDiff(Microsoft.VisualBasic.DateInterval.Minute, l_Start_Date_Time, CDate(l_EndRequestDate & " " & l_StrEndRequestTime)) >= l_ServerDelay Then
			'to store start time of reading
			f = FSO.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime\" & l_PHTFileName, Scripting.IOMode.ForAppending)
			l_StartReadingTime = Now
			f.WriteLine("Start Time : " & l_StartReadingTime)
			f.Close()
			
			' Cleared so that a later waiting spell writes its message once again (601).
			b_lclFetchTime = False
			
			lblNoCSVFile.Text = ""
			
			' Saved as the start for the next call outside form load.
			s_lclEndTime = CStr(l_STime)
			d_lclEndDate = l_SDate
			
			' Records the request end in the form-level field d_lclFetchTime.
			d_lclFetchTime = CDate(l_EndRequestDate & " " & l_StrEndRequestTime)
			objPlantScape = CreateObject("prjPlantScape.clsPlantScape")
			
			'progress bar for file status
			PBarFileStatus.Visible = True
			
			' A non-blank, non-zero txtArchPath switches every request to the l_TimeFrom/l_TimeTo
			' copies aligned by HTReadingDateTime to that interval; otherwise
			' l_EDate/l_EndRequestDate are used. Each later step repeats this same test.
			If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
				l_AggIntrv = Trim(txtArchPath.Text)
				l_TimeFrom = l_EDate
				l_StrTimeFrom = l_ETime
				l_TimeTo = l_EndRequestDate
				l_StrTimeTo = l_StrEndRequestTime
				HTReadingDateTime(l_TimeFrom, l_StrTimeFrom, l_AggIntrv)
				HTReadingDateTime(l_TimeTo, l_StrTimeTo, l_AggIntrv)
			End If
			
			For l_i = 1 To grdReadings.RowCount
				' Each grid row names one job parameter through its JobIndex and ParaIndex cells,
				' which index j_lclJobs; the form-level copies are set before any work on the row.
				l_JobIndex = grdReadings.get_CellValue(l_i, "JobIndex")
				l_paraIndex = grdReadings.get_CellValue(l_i, "ParaIndex")
				i_lclParaIndex = l_paraIndex
				i_lcljobIndex = l_JobIndex
				l_JobSerialNo = j_lclJobs(l_JobIndex).l_JobSerialNumber
				l_TagName = j_lclJobs(l_JobIndex).JobPrameters(l_paraIndex).s_Code
				l_County = 1
				'first time
				If l_i = 1 Then
					' On the first row only, a window crossing midnight is split: the real end is
					' parked in the PrevStart fields, the first chunk ends at 11:59 PM on the
					' start day and is parked in the PrevEnd fields, and the chunk count is the
					' day difference plus one.
					If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
						l_FirstTimeFrom = l_TimeFrom
						l_StrFirstTimeFrom = l_StrTimeFrom
						If DateDiff(Microsoft.VisualBasic.DateInterval.Day, l_TimeFrom, l_TimeTo) > 0 Then
							l_PrevStartReadingDate = l_TimeTo
							l_PrevStartReadingDateTime = l_StrTimeTo
							
							' Only set when still zero, so a count left in the form-level field is
							' kept; a same-day window always forces 1.
							If i_lclTotalNoOfDay = 0 Then
								i_lclTotalNoOfDay = DateDiff(Microsoft.VisualBasic.DateInterval.Day, l_TimeFrom, l_TimeTo) + 1
							End If
							l_TimeTo = l_TimeFrom
							l_StrTimeTo = "11:59 PM"
							l_PrevEndReadingDate = l_TimeTo
							l_PrevEndReadingDateTime = l_StrTimeTo
						Else
							i_lclTotalNoOfDay = 1
						End If
					Else
						l_FirstTimeFrom = l_EDate
						l_StrFirstTimeFrom = l_ETime
						If DateDiff(Microsoft.VisualBasic.DateInterval.Day, l_EDate, l_EndRequestDate) > 0 Then
							l_PrevStartReadingDate = l_EndRequestDate
							l_PrevStartReadingDateTime = l_StrEndRequestTime
							
							If i_lclTotalNoOfDay = 0 Then
								i_lclTotalNoOfDay = DateDiff(Microsoft.VisualBasic.DateInterval.Day, l_EDate, l_EndRequestDate) + 1
							End If
							l_EndRequestDate = l_EDate
							l_StrEndRequestTime = "11:59 PM"
							l_PrevEndReadingDate = l_EndRequestDate
							l_PrevEndReadingDateTime = l_StrEndRequestTime
						Else
							i_lclTotalNoOfDay = 1
						End If
					End If
				End If
				' Later rows restore the first chunk's bounds, because the chunk loop left them at
				' the last chunk.
				If l_i > 1 And i_lclTotalNoOfDay > 1 Then
					If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
						l_TimeFrom = l_FirstTimeFrom
						l_TimeTo = l_PrevEndReadingDate
						l_StrTimeFrom = l_StrFirstTimeFrom
						l_StrTimeTo = l_PrevEndReadingDateTime
					Else
						l_EDate = l_FirstTimeFrom
						l_EndRequestDate = l_PrevEndReadingDate
						l_ETime = l_StrFirstTimeFrom
						l_StrEndRequestTime = l_PrevEndReadingDateTime
					End If
				End If
				
				' E.g. start on day D at 10:00 PM and end on D+2 at 2:00 AM gives 3 chunks: D
				' 10:00 PM to D 11:59 PM, D 11:59 PM to D+1 11:59 PM, and D+1 11:59 PM to D+2 2:00
				' AM.
				For l_County = 1 To i_lclTotalNoOfDay
					'for second day and till totaldays - 1
					If l_County > 1 And l_County < i_lclTotalNoOfDay Then
						If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
							If l_County = 2 Then
								' Adding zero days keeps the date, so chunk 2 runs from the first
								' chunk's end day to the next day.
								l_TimeFrom = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 0, l_TimeFrom)
								l_TimeTo = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, l_TimeFrom)
							Else
								l_TimeFrom = l_TimeTo
								l_TimeTo = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, l_TimeFrom)
							End If
							l_StrTimeFrom = "11:59 PM"
							l_StrTimeTo = "11:59 PM"
						Else
							If l_County = 2 Then
								l_EDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 0, l_EDate)
								l_EndRequestDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, l_EDate)
							Else
								l_EDate = l_EndRequestDate
								l_EndRequestDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, l_EDate)
							End If
							l_ETime = "11:59 PM"
							l_StrEndRequestTime = "11:59 PM"
						End If
					ElseIf l_County = i_lclTotalNoOfDay And i_lclTotalNoOfDay > 1 Then
						'last day for many days
						If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
							l_TimeFrom = l_TimeTo
							l_TimeTo = l_PrevStartReadingDate
							l_StrTimeFrom = "11:59 PM"
							l_StrTimeTo = l_PrevStartReadingDateTime
						Else
							l_EDate = l_EndRequestDate
							l_EndRequestDate = l_PrevStartReadingDate
							l_ETime = "11:59 PM"
							l_StrEndRequestTime = l_PrevStartReadingDateTime
						End If
					End If
					If i_lclTotalNoOfDay = 1 Then
						l_County = 1
					End If
					' Empties the previous chunk's values before the next request.
					ReDim l_ReadValue(0)
					' These copies hold the non-aggregated bounds for the single-day log line at
					' 418.
					l_ReqStartTime = l_EDate
					l_ReqEndTime = l_EndRequestDate
					l_StrReqStartTime = l_ETime
					l_StrReqEndTime = l_StrEndRequestTime
					
					If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
						' RetrieveData gets the server, file name, from date and time, to date and
						' time, averaging type and tag, and returns a string array.
						l_ReadValue = objPlantScape.RetrieveData(l_Server, l_StrNameOfFile, l_TimeFrom, l_StrTimeFrom, l_TimeTo, l_StrTimeTo, l_PHTAvgType, l_TagName)
						
						l_AnCT = AverageType(l_PHTAvgType)
						
						' Expected value count is the window minutes divided by the step from
						' AverageType, e.g. a 60 minute window with a step of 6 gives 10; the
						' quotient is rounded into a Short.
						l_reqtimdiff = DateDiff(Microsoft.VisualBasic.DateInterval.Minute, CDate(l_TimeFrom & " " & l_StrTimeFrom), CDate(l_TimeTo & " " & l_StrTimeTo)) / l_AnCT
						
						' A single non-numeric element is taken as a server failure: it is logged,
						' the blinking label is shown, and the call ends before the closing timing
						' lines and any LastAccessDate update.
						If UBound(l_ReadValue) = 0 And Not IsNumeric(l_ReadValue(0)) Then
							
							'calling proc to write in logfile 4078 or 4079
							ServerNotResponding((l_TimeFrom & " " & l_StrTimeFrom), (l_TimeTo & " " & l_StrTimeTo), l_Server, FSO, l_PHTFileName)
							
							'progress bar for file status
							PBarFileStatus.Visible = False
							lblServer.Visible = True
							lblServer.Text = objLanguage.GetResString(4070)
							BlinkLabel()
							Exit Sub
						End If
					Else
						l_ReadValue = objPlantScape.RetrieveData(l_Server, l_StrNameOfFile, l_EDate, l_ETime, l_EndRequestDate, l_StrEndRequestTime, l_PHTAvgType, l_TagName)
						
						l_AnCT = AverageType(l_PHTAvgType)
						
						l_reqtimdiff = DateDiff(Microsoft.VisualBasic.DateInterval.Minute, CDate(l_EDate & " " & l_ETime), CDate(l_EndRequestDate & " " & l_StrEndRequestTime)) / l_AnCT
						
						If UBound(l_ReadValue) = 0 And Not IsNumeric(l_ReadValue(0)) Then
							
							'calling proc to write in logfile 4078 or 4079
							ServerNotResponding((l_EDate & " " & l_ETime), (l_EndRequestDate & " " & l_StrEndRequestTime), l_Server, FSO, l_PHTFileName)
							
							'progress bar for file status
							PBarFileStatus.Visible = False
							lblServer.Visible = True
							lblServer.Text = objLanguage.GetResString(4070)
							BlinkLabel()
							Exit Sub
						End If
					End If
					
					' The request window is logged once per chunk, only while handling the first
					' grid row.
					If l_i = 1 Then
						If i_lclTotalNoOfDay = 1 Then
							Call WriteLogFileForPHT(FSO, l_PHTFileName, "Start Request Time " & VB6.Format(l_ReqStartTime, "dd-MMM-yyyy") & " " & VB6.Format(l_StrReqStartTime, "hh:mm:ss AM/PM") & ",End Request Time " & VB6.Format(l_ReqEndTime, "dd-MMM-yyyy") & " " & VB6.Format(l_StrReqEndTime, "hh:mm:ss AM/PM"))
						Else
							If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
								Call WriteLogFileForPHT(FSO, l_PHTFileName, "Start Request Time " & VB6.Format(l_TimeFrom, "dd-MMM-yyyy") & " " & VB6.Format(l_StrTimeFrom, "hh:mm:ss AM/PM") & ",End Request Time " & VB6.Format(l_TimeTo, "dd-MMM-yyyy") & " " & VB6.Format(l_StrTimeTo, "hh:mm:ss AM/PM"))
							Else
								Call WriteLogFileForPHT(FSO, l_PHTFileName, "Start Request Time " & VB6.Format(l_EDate, "dd-MMM-yyyy") & " " & VB6.Format(l_ETime, "hh:mm:ss AM/PM") & ",End Request Time " & VB6.Format(l_EndRequestDate, "dd-MMM-yyyy") & " " & VB6.Format(l_StrEndRequestTime, "hh:mm:ss AM/PM"))
							End If
						End If
					End If
					
					'progress bar for file status
					lblFileStatus.Text = CStr(l_i) & "/" & CStr(grdReadings.RowCount)
					lblFileName.Text = l_TagName
					' E.g. row 3 of 12 with a maximum of 100 sets the bar to 25.
					PBarFileStatus.Value = l_i / grdReadings.RowCount * PBarFileStatus.Maximum
					
					' Rows failing CheckLastAccessDate are fetched but none of their values are
					' processed.
					If CBool(CheckLastAccessDate(l_JobSerialNo, l_TagName)) Then
						' Escape is checked only on a row's first chunk; a Yes resets the end
						' fields so the next call acts as a form load, leaves the chunk loop, and
						' b_lclStopDumping then ends the row loop at 578.
						If GetAsyncKeyState(VK_ESCAPE) And l_County = 1 Then
							'ask msg for confirmation
							l_MsgResult = RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgStopDataDumping, , "Yes/No")
							If l_MsgResult = CStr(MsgBoxResult.Yes) Then
								b_lclStopDumping = True
								b_lclFormLoad = True
								s_lclEndTime = ""
								d_lclEndDate = Date.FromOADate(1)
								d_lclFetchTime = Date.FromOADate(1)
								If l_ReqReadingTime = "" Then
									l_ReqReadingTime = CStr(TimeOfDay)
									l_FileLastModified = Now.Date
								End If
								Call WriteLogFileForPHT(FSO, l_PHTFileName, "User has stopped data dumping for parameter " & l_TagName & " at " & VB6.Format(Now.Date, "dd-MMM-yyyy") & " " & VB6.Format(TimeOfDay, "hh:mm AM/PM"))
								' Stopping on the first row also sets l_Exit, which suppresses the
								' no-data message at 585.
								If l_i = 1 Then
									l_Exit = True
								End If
								Exit For
							End If
						End If
						' l_Exit records that at least one row reached value processing.
						If l_Exit = False Then
							l_Exit = True
						End If
						If l_DataDumpedAtleastOnceBool = False Then
							l_DataDumpedAtleastOnceBool = True
						End If
						l_FirstAgType = l_AnCT
						l_ForLoopCounter = 0
						l_RqstTagCounter = 0
						If Not IsNothing(l_ReadValue) Then l_ForLoopCounter = UBound(l_ReadValue) * l_FirstAgType
						l_strScalingFactor = l_ScalingFactor
						' Walks the array from the highest index down, so timestamps rise as the
						' index falls.
						For l_noofrec = UBound(l_ReadValue) To 0 Step -1
							' A single numeric value still counts as no data: the no-data message
							' goes to the label and the log, and nothing is saved.
							If UBound(l_ReadValue) = 0 Then
								l_Str = objLanguage.GetResString(4039) & UCase(l_TagName)
								lblNoCSVFile.Text = l_Str
								l_Str = ""
								l_Str = objLanguage.GetResString(4036) & VB6.Format(l_EDate, "dd-MMM-yyyy") & " " & l_ETime & " " & objLanguage.GetResString(2475) & " " & VB6.Format(l_EndRequestDate, "dd-MMM-yyyy") & " " & l_StrEndRequestTime
								l_Str = l_Str & objLanguage.GetResString(4038) & UCase(l_TagName)
								f = FSO.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & l_PHTFileName, Scripting.IOMode.ForAppending)
								f.WriteLine(l_Str)
								f.Close()
								f = Nothing
								Exit For
							Else
								' Indices at or above the expected count are skipped without being
								' saved.
								If l_noofrec <= l_reqtimdiff - 1 Then
									' When the server returned fewer values than expected,
									' timestamps count back from the window end, one averaging
									' step per index (index 0 at the end), and the first value
									' handled sets l_BlankLine, so the gap is logged below.
									' Otherwise they count from the window start.
									If l_reqtimdiff > UBound(l_ReadValue) Then
										If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
											l_DateTime = CDate(l_TimeTo & " " & VB6.Format(l_StrTimeTo, "hh:mm:00 AMPM"))
										Else
											l_DateTime = CDate(l_EndRequestDate & " " & VB6.Format(l_StrEndRequestTime, "hh:mm:00 AMPM"))
										End If
										l_BlankLine = False
										' E.g. step 6, expected 10, UBound 7: index 7 sets the
										' counter to -42 (end minus 42 minutes), and each lower
										' index adds 6, so index 0 lands on the window end.
										If l_noofrec = UBound(l_ReadValue) Then
											l_BlankLine = True
											l_RqstTagCounter = l_RqstTagCounter - l_noofrec * l_FirstAgType
										Else
											l_RqstTagCounter = l_RqstTagCounter + l_FirstAgType
										End If
									Else
										' E.g. step 6 and UBound 10: index 10 is skipped at 478,
										' index 9 is start plus 6 minutes, and index 0 is start
										' plus 60.
										If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
											l_DateTime = CDate(l_TimeFrom & " " & VB6.Format(l_StrTimeFrom, "hh:mm:00 AMPM"))
										Else
											l_DateTime = CDate(l_EDate & " " & VB6.Format(l_ETime, "hh:mm:00 AMPM"))
										End If
										l_RqstTagCounter = l_RqstTagCounter + l_FirstAgType
									End If
									' The variable first holds the full date-time to extract the
									' time text, then only the date, so the two are always used as
									' a pair.
									l_FileLastModified = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, l_RqstTagCounter, l_DateTime)
									l_ReqReadingTime = VB6.Format(l_FileLastModified, "hh:mm:ss AM/PM")
									
									l_FileLastModified = CDate(VB6.Format(DateAdd(Microsoft.VisualBasic.DateInterval.Minute, l_RqstTagCounter, l_DateTime), "MM/dd/yyyy"))
									
									' Empty values are logged with a status text and never saved.
									If l_ReadValue((l_noofrec)) = "" Then
										l_ForLoopStatus = objLanguage.GetResString(522)
										
										WriteSELLANEXLogFiles(l_JobIndex, l_paraIndex, CStr(l_FileLastModified), l_ReqReadingTime, l_ReadValue((l_noofrec)), j_lclJobs(l_JobIndex).JobPrameters(l_paraIndex).d_Settingvalue, l_ForLoopStatus)
									Else
										If Not IsNumeric(l_ReadValue((l_noofrec))) Then
											' Non-numeric values are compared in upper case with a
											' resource text to pick one of two statuses; neither
											' case is saved.
											Select Case UCase(l_ReadValue((l_noofrec)))
												Case objLanguage.GetResString(4033)
													l_ForLoopStatus = objLanguage.GetResString(4034)
													Call WriteSELLANEXLogFiles(l_JobIndex, l_paraIndex, CStr(l_FileLastModified), l_ReqReadingTime, l_ReadValue((l_noofrec)), j_lclJobs(l_JobIndex).JobPrameters(l_paraIndex).d_Settingvalue, l_ForLoopStatus)
												Case Else
													l_ForLoopStatus = objLanguage.GetResString(447)
													Call WriteSELLANEXLogFiles(l_JobIndex, l_paraIndex, CStr(l_FileLastModified), l_ReqReadingTime, l_ReadValue((l_noofrec)), j_lclJobs(l_JobIndex).JobPrameters(l_paraIndex).d_Settingvalue, l_ForLoopStatus)
											End Select
										Else
											If l_noofrec <> l_reqtimdiff Then
												Call CheckReadingInConfigLimit(l_JobIndex, l_paraIndex, l_ReadValue((l_noofrec)), CStr(l_FileLastModified), l_ReqReadingTime, "")
												
												' The stored time is shifted later by ServerDelay,
												' e.g. a counter of -42 with a 15 minute delay gives
												' end minus 27 minutes.
												l_FileLastModified = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, l_RqstTagCounter + l_ServerDelay, l_DateTime)
												l_ReqReadingTime = VB6.Format(l_FileLastModified, "hh:mm:ss AM/PM")
												l_FileLastModified = CDate(VB6.Format(DateAdd(Microsoft.VisualBasic.DateInterval.Minute, l_RqstTagCounter + l_ServerDelay, l_DateTime), "MM/dd/yyyy"))
												
												'to warn user that reading value is less than actual string thrown him in csv file.
												'like less reading is happen and written less data to file.
												If l_BlankLine = True And l_FirstDataLessBool = True Then
													If Trim(txtArchPath.Text) <> "" AndAlso Trim(txtArchPath.Text) <> 0 Then
														l_RestrictedString = "Data is not stored from " & VB6.Format(l_TimeFrom, "dd-MMM-yyyy") & " " & VB6.Format(l_StrTimeFrom, "hh:mm:00 AMPM") & " to " & VB6.Format(l_FileLastModified, "dd-MMM-yyyy") & " " & DateAdd(Microsoft.VisualBasic.DateInterval.Minute, -1, CDate(l_ReqReadingTime)) & " as less data received from server"
													Else
														l_RestrictedString = "Data is not stored from " & VB6.Format(l_EDate, "dd-MMM-yyyy") & " " & VB6.Format(l_ETime, "hh:mm:00 AMPM") & " to " & VB6.Format(l_FileLastModified, "dd-MMM-yyyy") & " " & DateAdd(Microsoft.VisualBasic.DateInterval.Minute, -1, CDate(l_ReqReadingTime)) & " as less data received from server"
													End If
													l_FirstDataLessBool = False
													'to write the string in csv file
													f = FSO.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & l_PHTFileName, Scripting.IOMode.ForAppending)
													f.WriteLine(l_RestrictedString)
													f.Close()
													f = Nothing
												End If
												' Converts txtDisplayHr and passes it to
												' HTReadingDateTime with the date and time of the
												' value being saved.
												HTReadingDateTime(l_FileLastModified, l_ReqReadingTime, Trim(CShort(txtDisplayHr.Text)))
												
												' SaveReading and DisplaySampleOrReading take no
												' timestamp argument, so the time is placed in these
												' form-level fields first.
												d_lclReadingDate = l_FileLastModified
												s_lclReadingTime = l_ReqReadingTime
												Call SaveReading(l_ReadValue((l_noofrec)), l_paraIndex, l_JobIndex, "", l_strScalingFactor)
												' The scaling factor is passed only with the first
												' saved value of each chunk.
												l_strScalingFactor = ""
												Call DisplaySampleOrReading()
											End If
											l_ForLoopCounter = l_ForLoopCounter - l_FirstAgType
										End If
									End If
								Else
									l_ForLoopCounter = l_ForLoopCounter - l_FirstAgType
								End If
							End If
						Next l_noofrec
						l_LastAccessDate = VB6.Format(l_EndRequestDate, "DD-MMM-YYYY") & " " & VB6.Format(l_StrEndRequestTime, "hh:mm:ss AM/PM")
						'to update the last access date to new value
						If l_County = i_lclTotalNoOfDay Then
							' Written only after a row's last chunk, as that chunk's end;
							' apostrophes in the tag are doubled so the SQL string literal stays
							' intact.
							l_Query = "Update JobParameter set LastAccessDate='" & l_LastAccessDate & "' where JobSerialNo=" & l_JobSerialNo & " and PartParaCode='" & Replace(l_TagName, "'", "''") & "'"
							ExecuteNonQueryForDML(l_Query)
							If l_i = grdReadings.RowCount Then
								' After the last grid row, UpdateLastAccessDateToNull runs, then
								' the company-wide LastAccessDate gets the same end time.
								UpdateLastAccessDateToNull()
								'update company setting also
								l_LastAccessDate = VB6.Format(l_EndRequestDate, "DD-MMM-YYYY") & " " & VB6.Format(l_StrEndRequestTime, "hh:mm:ss AM/PM")
								l_Query = "Update Company set LastAccessDate='" & l_LastAccessDate & "'"
								ExecuteNonQueryForDML(l_Query)
							End If
						End If
					End If
				Next l_County
				If b_lclStopDumping = True Then
					Exit For
				End If
			Next l_i
			' After a normal finish l_i is RowCount+1; it stays 1 for an empty grid or a stop on
			' the first row, so those cases skip the nulling.
			If l_DataDumpedAtleastOnceBool = False And l_i <> 1 Then
				UpdateLastAccessDateToNull()
			End If
			If l_Exit = False Then
				' Written only when no row reached value processing, quoting the last window
				' bounds.
				l_Str = objLanguage.GetResString(4036) & VB6.Format(l_EDate, "dd-MMM-yyyy") & " " & l_ETime & " " & objLanguage.GetResString(2475) & " " & VB6.Format(l_EndRequestDate, "dd-MMM-yyyy") & " " & l_StrEndRequestTime
				lblNoCSVFile.Text = l_Str
				f = FSO.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & l_PHTFileName, Scripting.IOMode.ForAppending)
				f.WriteLine(l_Str)
				f.Close()
				f = Nothing
			End If
			' Closes the timing record started at 241, e.g. a run of 95 seconds writes "Total Time
			' : 95 sec".
			f = FSO.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessTime\" & l_PHTFileName, Scripting.IOMode.ForAppending)
			l_EndReadingTime = Now
			f.WriteLine("End Time : " & l_EndReadingTime)
			f.WriteLine("Total Time : " & DateDiff(Microsoft.VisualBasic.DateInterval.Second, l_StartReadingTime, l_EndReadingTime) & " sec")
			f.Close()
			f = Nothing
			
		Else
			If b_lclFetchTime = False Then
				b_lclFetchTime = True
				' Waiting branch, written once per waiting spell: the cutoff is start plus delay,
				' e.g. a 10:00 AM start with a 15 minute delay reports 10:15 AM.
				l_ServerCutOff = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, l_ServerDelay, l_Start_Date_Time)
				
				If l_CheckDataLessFromServerBool = True Then
					l_StrNoOfFields = objLanguage.GetResString(4069) & VB6.Format(l_ServerCutOff, "dd-MMM-yyyy hh:mm:ss AM/PM")
				Else
					l_StrNoOfFields = objLanguage.GetResString(4037) & VB6.Format(l_ServerCutOff, "dd-MMM-yyyy hh:mm:ss AM/PM")
				End If
				lblNoCSVFile.Text = l_StrNoOfFields
				f = FSO.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & l_PHTFileName, Scripting.IOMode.ForAppending)
				f.WriteLine(l_StrNoOfFields)
				f.Close()
				f = Nothing
			End If
		End If
		
		'progress bar for file status
		PBarFileStatus.Visible = False
		lblFileStatus.Text = ""
		lblFileName.Text = ""
		
		' A log file that is still empty is deleted, so only days with messages keep one.
		oFile = FSO.GetFile(String.Concat(My.Application.Info.DirectoryPath, s_lclAppFolderName, "\LogFiles\", l_PHTFileName))
		If oFile.Size <= 0 Then
			FSO.DeleteFile(String.Concat(My.Application.Info.DirectoryPath, s_lclAppFolderName, "\LogFiles\", l_PHTFileName))
		End If
		Exit Sub
L3: 
		' Reports the error number and text; the method then ends with whatever was already saved
		' or written.
		DisplayError(Err.Number, Err.Description)
	End Sub
End Class
