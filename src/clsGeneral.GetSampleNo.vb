' Counts the stored samples for the current part parameter code and job serial number, then counts
' how many of them are marked as homogenized, and stores the two totals in l_lclSampleNo and
' i_lclHomogenizedSamples. gblChartType picks the source: "HISTR" reads HistoryjobSample, "ON"
' reads jobsample, and any other value reads jobsample limited to a date and time window. That
' window's SQL is written in the dialect named by gblBackEnd. The method relies on class and
' global state (part code, job serial number, time strings and timestamps, date range, and the
' open db connection) being set before it is called.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Friend Class clsGeneral
	
	
	'Gets the  unique sample number, count of Homogenized samples
	Sub GetSampleNo()
		
		
		Dim s_SampleSQL As String
        Dim Homogenizedsamples_SQL As String
        Dim l_HomogenizedSamples_RS As ADODB.Recordset
        Dim l_SampleNo_RS As ADODB.Recordset
		
		'Defines a new recordset
		l_SampleNo_RS = New ADODB.Recordset
		' These fresh recordsets are replaced by the results of db.Execute, but they mean the
		' error handler never sees Nothing if a failure happens before a query runs.
		l_HomogenizedSamples_RS = New ADODB.Recordset
		Err.Clear()
		
		' Any runtime error from here on jumps to ErrHandler, and both totals keep whatever values
		' they had before the call.
		On Error GoTo ErrHandler
		
		' Makes the SQL string for both JOB and HISTR screen
		Select Case gblChartType
			
			Case "HISTR"
				' Single quotes in the part code are doubled so the string literal stays well
				' formed; the job serial number is inserted as a bare number.
				s_SampleSQL = " Select COUNT(HistoryjobSample.sampleno) from HistoryjobSample " & " where HistoryjobSample.partparacode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'" & " and HistoryjobSample.jobserialno = " & Trim(CStr(l_lclJobSerialNumber))
			' The ON (job) screen counts every sample of the job, with no date filter.
			Case "ON"
				s_SampleSQL = " Select COUNT(jobsample.sampleno) from jobsample " & " where  jobsample.partparacode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'" & " and jobsample.jobserialno = " & Trim(CStr(l_lclJobSerialNumber))
			Case Else
                ' Any other chart type gets the same count as "ON" plus a sampledate/sampletime
                ' window taken from gblFromDates, gblToDates and the start and end times.
                s_SampleSQL = " Select COUNT(jobsample.sampleno) from jobsample " & " where  jobsample.partparacode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'" & " and jobsample.jobserialno = " & Trim(CStr(l_lclJobSerialNumber))
                ' For a range over several days, a row matches if it is on the first day at or
                ' after the start time, on the last day at or before the end time, or on any day
                ' strictly between. Example: day 1 08:00 to day 3 17:00 keeps day 1 09:00, any
                ' time on day 2, and day 3 16:00.
                If gblFromDates <> gblToDates Then
                    ' This opens two parentheses. The backend branch closes the first, and the
                    ' append after the branches closes the outer one.
                    s_SampleSQL = s_SampleSQL & " and ((sampledate = " & ModCommon.ChangeDateFormat(gblFromDates)
                    If gblBackEnd = "ACCESS" Then
                        ' Access formats sampletime with s_lclTimeStr and converts both sides with
                        ' cdate so the times compare as times.
                        s_SampleSQL = s_SampleSQL & " and " & " cdate(format(sampletime,'" & s_lclTimeStr & "')) >= " & " cdate('" & s_lclTimeStart & "')) or (sampledate = " & ModCommon.ChangeDateFormat(gblToDates) & " and " & " cdate(format(sampletime,'" & s_lclTimeStr & "')) <= " & " cdate('" & s_lclTimeEnd & "'))"
                    ElseIf gblBackEnd = "ORACLE" Then
                        ' Oracle prepends the same fixed date to sampletime and to the bound, so
                        ' to_date compares only the time of day.
                        s_SampleSQL = s_SampleSQL & " and " & " to_date('01/01/2002'||sampletime, '" & "dd/mm/yyyy hh:mi:ss pm" & "') >= " & " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & " 'dd/mm/yyyy hh:mi:ss am')) or " & " (sampledate = " & ModCommon.ChangeDateFormat(gblToDates) & " and " & " to_date('01-01-2002'||sampletime, " & " 'dd/mm/yyyy hh:mi:ss pm') <= " & " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & " 'dd/mm/yyyy hh:mi:ss am')) "
                    Else
                        If gblBackEnd = "DB2" Then
                            ' DB2 builds the time comparison with DB2TimeBulider against the
                            ' prepared start and end timestamps instead of the time strings, and
                            ' closes each date group itself.
                            s_SampleSQL = s_SampleSQL & " and " & DB2TimeBulider("sampletime", s_StartTimeStamp) & ")"
                            s_SampleSQL = s_SampleSQL & " OR (" & "sampledate" & " = " & ModCommon.ChangeDateFormat(gblToDates)
                            s_SampleSQL = s_SampleSQL & " And " & DB2TimeBulider("sampletime", s_EndTimeStamp) & ")"
                        Else
                            ' Any backend not matched above uses convert(datetime, ..., 109) on
                            ' both sampletime and the bound.
                            s_SampleSQL = s_SampleSQL & " and " & " convert(datetime,sampletime,109) >= " & " convert(datetime,'" & s_lclTimeStart & "',109)) or" & " (sampledate = " & ModCommon.ChangeDateFormat(gblToDates) & " and " & " convert(datetime,sampletime,109) <= " & " convert(datetime,'" & s_lclTimeEnd & "',109))"
                        End If
                    End If
                    ' Adds the whole days strictly between the two dates and closes the outer
                    ' parenthesis opened at the first-day clause.
                    s_SampleSQL = s_SampleSQL & " or (sampledate > " & ModCommon.ChangeDateFormat(gblFromDates) & " and sampledate < " & ModCommon.ChangeDateFormat(gblToDates) & "))"
                End If
                ' On a single day, both time bounds apply to that one date and no OR grouping is
                ' needed.
                If gblFromDates = gblToDates Then
                    s_SampleSQL = s_SampleSQL & " and sampledate = " & ModCommon.ChangeDateFormat(gblFromDates)
                    If gblBackEnd = "ACCESS" Then
                        s_SampleSQL = s_SampleSQL & " and " & " cdate(format(sampletime, '" & s_lclTimeStr & "')) >= " & " cdate('" & s_lclTimeStart & "') and " & " cdate(format(sampletime,'" & s_lclTimeStr & "')) <= cdate('" & s_lclTimeEnd & "')"
                    ElseIf gblBackEnd = "ORACLE" Then
                        s_SampleSQL = s_SampleSQL & " and " & " to_date('01/01/2002'||sampletime, '" & "dd/mm/yyyy hh:mi:ss pm" & "') >= " & " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & " 'dd/mm/yyyy hh:mi:ss am') and " & " to_date('01-01-2002'||sampletime, " & " 'dd/mm/yyyy hh:mi:ss pm') <= " & " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & " 'dd/mm/yyyy hh:mi:ss am') "
                    Else
                        If gblBackEnd = "DB2" Then
                            s_SampleSQL = s_SampleSQL & " and " & DB2TimeBulider("sampletime", s_StartTimeStamp)
                            s_SampleSQL = s_SampleSQL & " And " & DB2TimeBulider("sampletime", s_EndTimeStamp)
                        Else
                            s_SampleSQL = s_SampleSQL & " and " & " convert(datetime,sampletime,109) >= " & " convert(datetime,'" & s_lclTimeStart & "',109) and" & " convert(datetime,sampletime,109) <= " & " convert(datetime,'" & s_lclTimeEnd & "',109)"
                        End If
                    End If
                End If
        End Select
		
		' db.Execute returns a new recordset holding the single COUNT value.
		l_SampleNo_RS = db.Execute(s_SampleSQL)
		
		' If the recordset reports no rows, l_lclSampleNo is left unchanged.
		If l_SampleNo_RS.RecordCount > 0 Then
			' A null or empty count is stored as zero.
			If IsDBNull(l_SampleNo_RS.Fields(0).Value) OrElse CStr(l_SampleNo_RS.Fields(0).Value) = "" Then
				
				l_lclSampleNo = 0
			Else
				' Option Strict Off lets the field value be assigned with an implicit conversion.
				l_lclSampleNo = l_SampleNo_RS.Fields(0).Value
			End If
		End If
		
		
		' Repeats the first query's source selection and filters, adding HomogenizationInd = 'Y'.
		' Any change to the window logic above must be mirrored here, or the two totals will cover
		' different samples.
		Select Case gblChartType
			Case "HISTR" 'Makes the SQL string for HISTR screen
				Homogenizedsamples_SQL = " Select count(sampleno) from HistoryjobSample " & " where  partparacode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'" & " and  jobserialno = " & Trim(CStr(l_lclJobSerialNumber)) & " and HomogenizationInd = 'Y'"
				
			Case "ON" 'Makes the SQL string for JOB screen
				Homogenizedsamples_SQL = " Select count(sampleno) from jobsample " & " where  partparacode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'" & " and  jobserialno = " & Trim(CStr(l_lclJobSerialNumber)) & " and HomogenizationInd = 'Y'"
			Case Else 'Makes the SQL string for JOBTREND screen
                Homogenizedsamples_SQL = " Select count(sampleno) from jobsample " & " where  partparacode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'" & " and jobserialno = " & Trim(CStr(l_lclJobSerialNumber)) & " and HomogenizationInd = 'Y'"
                ' Same multi-day window as the first query, appended after the homogenization
                ' condition.
                If gblFromDates <> gblToDates Then
                    Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and ((sampledate = " & ModCommon.ChangeDateFormat(gblFromDates)
                    If gblBackEnd = "ACCESS" Then
                        Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & " cdate(format(sampletime,'" & s_lclTimeStr & "')) >= " & " cdate('" & s_lclTimeStart & "')) or (sampledate = " & ModCommon.ChangeDateFormat(gblToDates) & " and " & " cdate(format(sampletime,'" & s_lclTimeStr & "')) <= " & " cdate('" & s_lclTimeEnd & "'))"
                    ElseIf gblBackEnd = "ORACLE" Then
                        Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & " to_date('01/01/2002'||sampletime, '" & "dd/mm/yyyy hh:mi:ss pm" & "') >= " & " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & " 'dd/mm/yyyy hh:mi:ss am')) or " & " (sampledate = " & ModCommon.ChangeDateFormat(gblToDates) & " and " & " to_date('01-01-2002'||sampletime, " & " 'dd/mm/yyyy hh:mi:ss pm') <= " & " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & " 'dd/mm/yyyy hh:mi:ss am')) "
                    Else
                        If gblBackEnd = "DB2" Then
                            Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & DB2TimeBulider("sampletime", s_StartTimeStamp) & ")"
                            Homogenizedsamples_SQL = Homogenizedsamples_SQL & " OR (" & "sampledate" & " = " & ModCommon.ChangeDateFormat(gblToDates)
                            Homogenizedsamples_SQL = Homogenizedsamples_SQL & " And " & DB2TimeBulider("sampletime", s_EndTimeStamp) & ")"
                        Else
                            Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & " convert(datetime,sampletime,109) >= " & " convert(datetime,'" & s_lclTimeStart & "',109)) or (sampledate = " & ModCommon.ChangeDateFormat(gblToDates) & " and " & " convert(datetime,sampletime,109) <= " & " convert(datetime,'" & s_lclTimeEnd & "',109))"
                        End If
                    End If
                    Homogenizedsamples_SQL = Homogenizedsamples_SQL & " or (sampledate > " & ModCommon.ChangeDateFormat(gblFromDates) & " and sampledate < " & ModCommon.ChangeDateFormat(gblToDates) & "))"
                End If
                ' Same single-day window as the first query.
                If gblFromDates = gblToDates Then
                    Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and sampledate = " & ModCommon.ChangeDateFormat(gblFromDates)
                    If gblBackEnd = "ACCESS" Then
                        Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & " cdate(format(sampletime, '" & s_lclTimeStr & "')) >= " & " cdate('" & s_lclTimeStart & "') and " & " cdate(format(sampletime,'" & s_lclTimeStr & "')) <= cdate('" & s_lclTimeEnd & "')"
                    ElseIf gblBackEnd = "ORACLE" Then
                        Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & " to_date('01/01/2002'||sampletime, '" & "dd/mm/yyyy hh:mi:ss pm" & "') >= " & " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & " 'dd/mm/yyyy hh:mi:ss am') and " & " to_date('01-01-2002'||sampletime, " & " 'dd/mm/yyyy hh:mi:ss pm') <= " & " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & " 'dd/mm/yyyy hh:mi:ss am') "
                    Else
                        If gblBackEnd = "DB2" Then
                            Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & DB2TimeBulider("sampletime", s_StartTimeStamp)
                            Homogenizedsamples_SQL = Homogenizedsamples_SQL & " And " & DB2TimeBulider("sampletime", s_EndTimeStamp)
                        Else
                            Homogenizedsamples_SQL = Homogenizedsamples_SQL & " and " & " convert(datetime,sampletime, 109) >= " & " convert(datetime,'" & s_lclTimeStart & "',109) and" & " convert(datetime,sampletime,109) <= " & " convert(datetime,'" & s_lclTimeEnd & "',109)"
                        End If
                    End If
                End If
        End Select
		
		
		' Runs the homogenized count through the same shared connection.
		l_HomogenizedSamples_RS = db.Execute(Homogenizedsamples_SQL)
		
		' As with the first count, the stored total changes only when the recordset reports rows.
		If l_HomogenizedSamples_RS.RecordCount > 0 Then
			If IsDBNull(l_HomogenizedSamples_RS.Fields(0).Value) OrElse CStr(l_HomogenizedSamples_RS.Fields(0).Value) = "" Then
				
				i_lclHomogenizedSamples = 0
			Else
				i_lclHomogenizedSamples = l_HomogenizedSamples_RS.Fields(0).Value
			End If
		End If
		
		' Both recordsets are closed and released on the success path.
		l_SampleNo_RS.Close()
		l_HomogenizedSamples_RS.Close()
		l_SampleNo_RS = Nothing
		l_HomogenizedSamples_RS = Nothing
		' Stops here so the success path does not fall into the error handler.
		Exit Sub
		
ErrHandler: 
		' The error is reported through DisplayError with its number and description.
		Call DisplayError(Err.Number, Err.Description, "", "")
		' The open-state checks matter because the failure may come before either query has opened
		' its recordset, and closing a recordset that is not open would raise a new error inside
		' the handler.
		If Not l_SampleNo_RS Is Nothing AndAlso l_SampleNo_RS.State = ADODB.ObjectStateEnum.adStateOpen Then l_SampleNo_RS.Close()
		If Not l_HomogenizedSamples_RS Is Nothing AndAlso l_HomogenizedSamples_RS.State = ADODB.ObjectStateEnum.adStateOpen Then l_HomogenizedSamples_RS.Close()
		
	End Sub
End Class
