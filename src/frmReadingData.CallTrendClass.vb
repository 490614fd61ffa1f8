' Copies the current reading's job, part, limit and statistic values into an entry of
' cTrendAnalysis, runs its trend analysis, and then either raises trend messages on a manned
' station or writes corrective actions and resets detected trends. Supporting routines build a
' date and time window onto a SQL query for several back ends, fill a CorrectiveAction row from
' the Trends table, and check that the configured share or CSV folders exist, setting b_FormClose
' when one is missing. Each routine sends runtime errors to DisplayError through its own On Error
' handler.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form

	'Create object for Class

	Private Sub CallTrendClass(ByRef TrendIndex As Short) 'TrendIndex This is No. of Trend for that Parameter
		' Every input of the analysis object is set from form-level fields before TrendAnalysis is
		' called, so those fields must already hold the current sample. The object at TrendIndex
		' is disposed only when the routine reaches its normal exit.
		On Error GoTo ErrHandler
		Dim b_Flg As Boolean
		Dim i_RuleIDs(,) As Integer
		Dim i_LevelNo, i_TrendNo As Short
		Dim i_MaxTrend As Short
		Dim iCount As Short
		Dim sAckChNo As String
		iCount = 0
		i_MaxTrend = 0
		i_TrendNo = 0
		i_LevelNo = 0
		b_Flg = True
		sAckChNo = ""
		cTrendAnalysis(TrendIndex).CurrentChart = s_lclCurrentChart
		cTrendAnalysis(TrendIndex).SetJobSrNo = l_lclJobSerialNumber
		cTrendAnalysis(TrendIndex).SetMachineNo = s_lclMachineNo

		cTrendAnalysis(TrendIndex).SetPartParameterCode = s_lclParameterCode
		cTrendAnalysis(TrendIndex).SetSampleNo = l_lclSampleNo 'Pass Sample Variable to share among all charts
		cTrendAnalysis(TrendIndex).SetManned = CStr(b_lclMannedStation)

		cTrendAnalysis(TrendIndex).SetLSL = d_lclLSL
		cTrendAnalysis(TrendIndex).SetUSL = d_lclUSL

		cTrendAnalysis(TrendIndex).SetMean = d_lclMean
		cTrendAnalysis(TrendIndex).SetRange = d_lclRange
		cTrendAnalysis(TrendIndex).SetXDoubleBar = d_lclXDoubleBar
		cTrendAnalysis(TrendIndex).SetRangeBar = d_lclRangeBar

		cTrendAnalysis(TrendIndex).SetWorkOrderNo = s_lclWorkOrderNumber
		cTrendAnalysis(TrendIndex).SetJobStartDate = CDate(s_lclJobStartDate)
		cTrendAnalysis(TrendIndex).SetWorkOrderDate = CDate(s_lclWorkOrderDate)
		cTrendAnalysis(TrendIndex).SetPartNo = s_lclPartcode
		cTrendAnalysis(TrendIndex).SetProcessCode = s_lclProcessCode

		cTrendAnalysis(TrendIndex).SetBatchNo = s_lclBatchNo
		cTrendAnalysis(TrendIndex).SetJobStartTime = VB.Trim(s_lclJobStartTime)
		cTrendAnalysis(TrendIndex).SetSampleCount = l_lclSampleCount

		cTrendAnalysis(TrendIndex).SetUCLx = d_lclUCL
		cTrendAnalysis(TrendIndex).SetLCLx = d_lclLCL
		' The center mean is the midpoint of the control limits, not the X double bar set above.
		' For example, UCL 10.5 and LCL 9.5 give 10.0.
		cTrendAnalysis(TrendIndex).SetCenterMean = (d_lclUCL + d_lclLCL) / 2
		cTrendAnalysis(TrendIndex).SetUCLr = d_lclUCLr
		cTrendAnalysis(TrendIndex).SetLCLr = d_lclLCLr

		cTrendAnalysis(TrendIndex).SetReCalcLimitAfterSamples = i_lclReCalcLimitAfterSamples
		' The range center line is also a midpoint. For example, UCLr 4 and LCLr 0 give 2.
		cTrendAnalysis(TrendIndex).SetCenterRange = (d_lclUCLr + d_lclLCLr) / 2
		cTrendAnalysis(TrendIndex).SetSample100Percent = s_lcl100PercentInsp
		cTrendAnalysis(TrendIndex).SetPpkValue = d_lclLastPpkValue
		cTrendAnalysis(TrendIndex).SetCpkValue = d_lclLastCpkValue
		' The sample date and time come from one of three sources. With the Sellanex common file
		' and no heat treatment, an automatic station uses the CSV reading date and time, and a
		' manual station uses the clock. Every other case uses the stored reading date and time.
		' Dots are replaced with colons so that time separators formatted as dots still parse.
		If g_SellanexCommonFile And Not g_HeatTreatment Then
			If b_lclAutomatic Then
				' The form field itself is rewritten here, so any later code that reads
				' s_lclCSVFileReadingDate sees slashes instead of dashes.
				s_lclCSVFileReadingDate = VB.Replace(s_lclCSVFileReadingDate, "-", "/")
				cTrendAnalysis(TrendIndex).SampleDate = s_lclCSVFileReadingDate
				cTrendAnalysis(TrendIndex).SampleTime = VB.Replace(VB6.Format(s_lclCSVFileReadingTime, "hh:mm:ss AM/PM"), ".", ":")
			Else
				cTrendAnalysis(TrendIndex).SampleDate = CStr(VB.Now.Date)
				cTrendAnalysis(TrendIndex).SampleTime = VB.Replace(VB6.Format(VB.TimeOfDay, "HH:MM:SS AM/PM"), ".", ":")
			End If
		Else
			cTrendAnalysis(TrendIndex).SampleDate = CStr(d_lclReadingDate)
			cTrendAnalysis(TrendIndex).SampleTime = VB.Replace(VB6.Format(s_lclReadingTime, "HH:MM:SS AM/PM"), ".", ":")
		End If

		cTrendAnalysis(TrendIndex).SetPrecision = i_lclPrecisionInd
		' The returned array is read below with row 0 as the level and row 1 as the trend number,
		' one column per rule.
		i_RuleIDs = cTrendAnalysis(TrendIndex).TrendAnalysis()

		' Messages are shown to the operator only on a manned station whose online chart is not
		' PCT. Unmanned stations and PCT charts fall through to the silent handling below.
		If b_lclMannedStation And Not (j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_OnlineChart = "PCT") Then 'Check the Online Chart
			cTrendAnalysis(TrendIndex).RaisingOfTrendMessage(i_RuleIDs, Me)
		Else 'If its not Manned, Then on System Generated Message Buzzer will not Off, so Detect the Trend and Add the Corrective Action
			' Every column from 0 to UBound is read.
			i_MaxTrend = UBound(i_RuleIDs, 2)
			b_Flg = True
			For iCount = 0 To i_MaxTrend
				i_LevelNo = i_RuleIDs(0, iCount) 'These LevelNo and TrendNo are used to Reset The Form
				i_TrendNo = i_RuleIDs(1, iCount) 'These LevelNo and TrendNo are used to Reset The Form
				' A column counts as a detected trend only when both its level and its trend are
				' positive. For example, the pair (2, 5) updates the corrective action for level
				' 2, trend 5, and then resets trend 5. A column of zeros is skipped.
				If i_LevelNo > 0 And i_TrendNo > 0 Then
					b_Flg = False
					' PCT charts can reach this branch from a manned station, so this check keeps
					' them from getting corrective-action updates or resets.
					If j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_OnlineChart <> "PCT" Then 'Added to check the Online Chart 29MAR2010
						UpdateCorrectiveAction(i_LevelNo, i_TrendNo)
						cTrendAnalysis(TrendIndex).ResettingOfTrends(i_TrendNo) 'For the automatic ones the reset needed to be done
					End If
				End If
			Next iCount
			sAckChNo = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_AckChannelNo
			If b_Flg Then '- No Trend for Failure

			Else
			End If
		End If
		cTrendAnalysis(TrendIndex).Dispose()
		Exit Sub
ErrHandler:
		DisplayError(Err.Number, Err.Description, "", "")
	End Sub

	''' <summary>
	''' Appends an SrNo filter and runs that query to replace the event date and time with those
	''' from its first row, if it returns any row. It then appends a reading window from the event
	''' moment to the reading moment and returns the whole string. Both event values are passed
	''' ByRef and updated for the caller. On an error the function returns an empty string.
	''' </summary>
	Private Function DateTimeQuery(ByVal s_Sql As String, ByRef d_ReadingDate As Date, ByRef s_ReadingTime As String, ByRef d_EventDate As Date, ByRef s_EventTime As String, ByRef i_SrNo As Short) As String
		On Error GoTo ErrHandler
		Dim Rst As DataSet
		Dim s_ReadTime, s_EvetTime As String
		Dim s_Time As String
		s_Time = "short time"
		DateTimeQuery = ""
		' These are formatted here; the event time is formatted again if it is replaced below,
		' so the DB2 branches use the stored event time.
		s_EvetTime = VB6.Format(s_EventTime, "HHMMSS")
		s_ReadTime = VB6.Format(s_ReadingTime, "HHMMSS")
		' The SrNo filter stays in the returned query, so the window below is added on top of it.
		s_Sql = s_Sql & " and MD.SrNo = " & i_SrNo & ""

		Rst = DataSetReturn(s_Sql)
		If Rst.Tables(0).Rows.Count > 0 Then
			d_EventDate = CDate(Rst.Tables(0).Rows(0)("EventDate").ToString)
			s_EventTime = VB6.Format(Rst.Tables(0).Rows(0)("EventTime").ToString, "h:mm:ss AM/PM")
			s_EvetTime = VB6.Format(s_EventTime, "HHMMSS")
		End If

		' When the window spans days, a row matches if it is on the event date at or after the
		' event time, or on the reading date at or before the reading time, or on any date
		' strictly between the two. For example, an event on 10 Jan at 22:00 and a reading on 11
		' Jan at 06:00 keep only those two partial days.
		If d_EventDate <> d_ReadingDate Then 'This means its not a Single Day Sample
			s_Sql = s_Sql & " and ((ReadingDate = " & ChangeDateFormat(d_EventDate)
			If gblBackEnd = "ACCESS" Then
				s_Sql = s_Sql & " and  cdate(format(ReadingTime,'" & s_Time & "')) >=  cdate('" & s_EventTime & "')) or (ReadingDate = " & ChangeDateFormat(d_ReadingDate) & " and " & " cdate(format(ReadingTime,'" & s_Time & "')) <=  cdate('" & s_ReadingTime & "'))"

			ElseIf gblBackEnd = "ORACLE" Then
				' Oracle prefixes a fixed date to both times so that to_date compares only the
				' time of day.
				s_Sql = s_Sql & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >=  to_date('01/01/2002'||'" & s_EventTime & "',  'dd/mm/yyyy hh:mi:ss am')) or " & " (ReadingDate = " & ChangeDateFormat(d_ReadingDate)
				s_Sql = s_Sql & " and  to_date('01-01-2002'||ReadingTime," & "  'dd/mm/yyyy hh:mi:ss pm') <=  to_date('01/01/2002'||'" & s_ReadingTime & "',  'dd/mm/yyyy hh:mi:ss am')) "
			ElseIf gblBackEnd = "DB2" Then
				s_Sql = s_Sql & " and " & DB2TimeBulider("ReadingTime", s_EvetTime) & ")"
				s_Sql = s_Sql & " OR (ReadingDate = " & ChangeDateFormat(d_ReadingDate)
				s_Sql = s_Sql & " And " & DB2TimeBulider("ReadingTime", s_ReadTime) & ")"
			Else
				' The remaining back end is handled with SQL Server convert style 100.
				s_Sql = s_Sql & " and  convert(datetime,ReadingTime,100) >=  convert(datetime,'" & s_EventTime & "',100)) or (ReadingDate = " & ChangeDateFormat(d_ReadingDate)
				s_Sql = s_Sql & " and  convert(datetime,ReadingTime,100) <=  convert(datetime,'" & s_ReadingTime & "',100))"
			End If
			s_Sql = s_Sql & " or (ReadingDate > " & ChangeDateFormat(d_EventDate) & " and ReadingDate < " & ChangeDateFormat(d_ReadingDate) & "))"
		End If
		' On a single day, both time bounds apply to that one date.
		If d_EventDate = d_ReadingDate Then 'If Periodical
			s_Sql = s_Sql & " and ReadingDate = " & ChangeDateFormat(d_EventDate)
			If gblBackEnd = "ACCESS" Then
				s_Sql = s_Sql & " and  cdate(format(ReadingTime, '" & s_Time & "')) >=  cdate('" & s_EventTime & "')" & " and  cdate(format(ReadingTime,'" & s_Time & "')) <= cdate('" & s_ReadingTime & "')"
			ElseIf gblBackEnd = "ORACLE" Then
				s_Sql = s_Sql & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >=  to_date('01/01/2002'||'" & s_EventTime & "',  'dd/mm/yyyy hh:mi:ss am')" & " and  to_date('01-01-2002'||ReadingTime," & "  'dd/mm/yyyy hh:mi:ss pm') <=  to_date('01/01/2002'||'" & s_ReadingTime & "',  'dd/mm/yyyy hh:mi:ss am') "
			ElseIf gblBackEnd = "DB2" Then
				s_Sql = s_Sql & " and " & DB2TimeBulider("ReadingTime", s_EvetTime)
				s_Sql = s_Sql & " And " & DB2TimeBulider("ReadingTime", s_ReadTime)
			Else
				s_Sql = s_Sql & " and  convert(datetime, ReadingTime, 100) >=  convert(datetime, '" & s_EventTime & "',100)" & " and  convert(datetime,ReadingTime,100) <=  convert(datetime, '" & s_ReadingTime & "',100)"
			End If
		End If
		DateTimeQuery = s_Sql

		Exit Function
ErrHandler:
		DisplayError(Err.Number, Err.Description, "", "")
	End Function

	''' <summary>
	''' Reads the message and root cause for this trend from Trends and exits with no update when no
	''' root cause is stored. Otherwise it updates the matching CorrectiveAction row, setting
	''' today's date as both the target and taken date and the logged-in user as both the assignee
	''' and the person who took the action. Single quotes in string values are doubled before they
	''' are concatenated.
	''' </summary>
	Private Sub UpdateCorrectiveAction(ByRef Level As Short, ByRef Trend As Short)
		On Error GoTo ErrHandler
		Dim Rst As DataSet
		Dim CorrectiveAction As String = ""
		Dim RootCause As String = ""
		Dim str_RootCause As String
		Dim s_Sql As String = ""
		Dim s_time As String
		str_RootCause = " Select CustomisedMessage,RootCauseCode from Trends  Where Trend = " & Trend
		Rst = DataSetReturn(str_RootCause)
		If Rst.Tables(0).Rows.Count > 0 Then
			If Not IsDBNull(Rst.Tables(0).Rows(0)("CustomisedMessage")) Then CorrectiveAction = Rst.Tables(0).Rows(0)("CustomisedMessage").ToString
			If Not IsDBNull(Rst.Tables(0).Rows(0)("RootCauseCode")) Then RootCause = Rst.Tables(0).Rows(0)("RootCauseCode").ToString
			s_time = VB6.Format(VB.TimeOfDay, "HH:MM:SS AM/PM")
			s_time = VB.Replace(s_time, ".", ":")
			If RootCause = "" Then
				Exit Sub
			End If
			s_Sql = "Update CorrectiveAction SET CorrectiveAction ='" & VB.Replace(CorrectiveAction, "'", "''") & "',"
			s_Sql = s_Sql & " ResponsibilityAssignedTo ='" & VB.Replace(gblLoggedInUser, "'", "''") & "',"
			s_Sql = s_Sql & " CorrectiveActionTakenBy ='" & VB.Replace(gblLoggedInUser, "'", "''") & "',"
			s_Sql = s_Sql & " RootCause='" & VB.Replace(RootCause, "'", "''") & "', TargetDateToComplete = " & ChangeDateFormat(VB.Now.Date) & " , "
			s_Sql = s_Sql & " CorrectiveActionTakenDate = " & ChangeDateFormat(VB.Now.Date) & " ,"
			s_Sql = s_Sql & " CorrectiveActionTakenTime = '" & s_time & "' "
			s_Sql = s_Sql & " Where JobSerialno  = " & l_lclJobSerialNumber & " and WorkOrderNo = '" & VB.Replace(s_lclWorkOrderNumber, "'", "''") & "' "
			s_Sql = s_Sql & " and WorkOrderDate = " & ChangeDateFormat(s_lclWorkOrderDate) & ""
			s_Sql = s_Sql & " and BatchNo = '" & VB.Replace(s_lclBatchNo, "'", "''") & "' and MachineNo = '" & VB.Replace(s_lclMachineNo, "'", "''") & "' "
			s_Sql = s_Sql & " and PartNo = '" & VB.Replace(s_lclPartcode, "'", "''") & "' and ProcessCode = '" & VB.Replace(s_lclProcessCode, "'", "''") & "' "
			s_Sql = s_Sql & " and PartParaCode = '" & VB.Replace(s_lclParameterCode, "'", "''") & "' "
			' The station is matched by the local host name, so only rows written by this machine
			' are updated.
			s_Sql = s_Sql & " and StationNo   ='" & VB.Replace(gblLocalHostName, "'", "''") & "' "
			s_Sql = s_Sql & " and JobStartDate = " & ChangeDateFormat(s_lclJobStartDate) & " "
			s_Sql = s_Sql & " and JobStartTime = '" & VB.Replace(s_lclJobStartTime, "'", "''") & "' and Trend =" & Trend & " "
			' Levels is compared as a quoted string, not as a number.
			s_Sql = s_Sql & " and SampleNo = " & l_lclSampleNo & " and Levels= '" & Level & "'"

			ExecuteNonQueryForDML(s_Sql)
		End If
		Rst.Dispose()
		Exit Sub
ErrHandler:
		DisplayError(Err.Number, Err.Description, "", "")
	End Sub

	''' <summary>
	''' With ExcelSCL or MirabexPFocus set, each share folder path is checked in order and the check
	''' stops at the first failure. Otherwise only the CSV folder is checked. Any failure shows a
	''' message and sets b_FormClose for the caller.
	''' </summary>
	Private Sub CheckShareFolderExist()
		On Error GoTo ErrHandler
		Dim it As Short 'used for iteration
		Dim fso As Object


		it = 0
		If g_ExcelSCL Or g_MirabexPFocus Then
			For it = 0 To s_lclShareFolderPath.Length - 1
				fso = CreateObject("Scripting.FileSystemObject")
				If fso.FolderExists(VB.Trim$(s_lclShareFolderPath(it)) & "\") = False Then
					RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgNotFoundTrimPCS, VB.Trim$(s_lclShareFolderPath(it)) & " ", "", 0, 0, "", "")

					b_FormClose = True
					Exit Sub
				Else
					' The empty-path check runs only after FolderExists has succeeded on the
					' trimmed path with a backslash added.
					If s_lclShareFolderPath(it) = "" Then
						RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShareFolderNotFound, "", "", 0, 0, "", "")
						b_FormClose = True
						Exit Sub
					End If

				End If
			Next
		Else
			fso = CreateObject("Scripting.FileSystemObject")
			If fso.FolderExists(VB.Trim$(s_lclCSVFolderPath) & "\") = False Then
				RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgNotFoundTrimPCS, VB.Trim$(s_lclCSVFolderPath) & " ", "", 0, 0, "", "")
				b_FormClose = True
				Exit Sub
			Else
				If s_lclCSVFolderPath = "" Then
					RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShareFolderNotFound, "", "", 0, 0, "", "")
					b_FormClose = True
					Exit Sub
				End If
			End If
		End If

		Exit Sub

ErrHandler:
		DisplayError(Err.Number, Err.Description, "", "")
	End Sub
End Class
