' Builds a SQL query for one job serial number and part parameter code, runs it, loads the
' returned Reading values into an array and stores their standard deviation in
' d_lclStandardDeviation. The query text is chosen first by gblChartType, then by
' b_lclHistoryChart, which picks live or history reading tables, and finally by gblBackEnd, which
' picks the dialect used to compare reading times. The job number, part code, date range and time
' bounds all come from shared members that must be set before the call. A runtime error jumps to a
' handler that reports it and closes the recordset if it is still open.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Friend Class clsGeneral

    'Reading variable

    Public Sub CalculateStddeviation()
        'To store Reading value
        Dim s_lclReading() As Double
        ' This instance is replaced by the recordset that db.Execute returns, so the handler can
        ' test it for being open.
        Dim Rs_lclReading As New ADODB.Recordset
        Dim s_lclSQl As String

        ' Resets the Err object so the handler reports only errors raised inside this method.
        Err.Clear()
        On Error GoTo ErrHand

        ' Each branch assigns the whole query to s_lclSQl; the branches differ in source tables,
        ' in where the homogenization filter is applied and in whether a date/time window is
        ' added.
        Select Case gblChartType
            ' Reads HistoryJobReading joined to HistoryJobSample on job, part code and sample
            ' number, and drops readings whose sample is flagged homogenized; rows come back
            ' ordered by sample, then by reading serial number.
            Case "HISTR" ' History job
                ' The part code has its single quotes doubled so it stays one SQL string literal;
                ' the job serial number goes in without quotes, as a numeric value.
                s_lclSQl = " Select HJR.Reading, HJR.ReadingSerialNo" & _
                        " from HistoryJobReading HJR, HistoryJobSample HJS" & _
                        " where HJR.JobSerialno= " & l_lclJobSerialNumber & _
                        " and HJR.PartParaCode = '" & Replace(s_lclPartParaCode, "'", "''") & "'" & _
                        " and  HJR.JobSerialNo = HJS.JobSerialNo and " & _
                        " HJR.PartParaCode = HJS.PartParaCode" & _
                    " and  (HJS.HomogenizationInd is Null or HJS.HomogenizationInd = 'N') " & _
                    "And  HJR.SampleNo = HJS.SampleNo order by " & _
                      " HJR.SampleNo, HJR.ReadingSerialNo"
            ' Uses the same join and sample-level homogenization filter on the live JobReading and
            ' JobSample tables, but with no date or time window and no ORDER BY.
            Case "ON" ' on line analysis
                s_lclSQl = " select JR.reading, JR.readingserialno" & _
                         " from JobReading JR, JobSample JS " & _
                         " where JR.JobSerialno= " & l_lclJobSerialNumber & _
                         " and JR.partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "'" & _
                     " and  (JS.HomogenizationInd is null" & _
                    " or JS.HomogenizationInd = 'N') and " & _
                        " JR.JobSerialno = JS.JobSerialno and JR.partparacode = JS.partparacode " & _
                        " and JR.sampleno=JS.sampleno"
            ' Any other chart type adds a reading date and time window built from gblFromDates,
            ' gblToDates and the start and end times, with b_lclHistoryChart choosing the live
            ' tables here or the history tables in the Else part.
            Case Else
                If b_lclHistoryChart = False Then
                    s_lclSQl = "select JR.Reading, JR.readingserialno " & _
                          "from JobReading JR, JobSample JS  " & _
                            "where JR.JobSerialno= " & l_lclJobSerialNumber & _
                             " and  JR.partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "'" & _
                                " and  JR.JobSerialno = JS.JobSerialno and JR.partparacode = JS.partparacode " & _
                                " and JR.sampleno=JS.sampleno "
                    ' For a multi-day range the clause has three OR'd parts: the first day from
                    ' the start time on, the last day up to the end time, and every whole day
                    ' strictly between. Example: Monday 08:00 to Wednesday 17:00 keeps Monday
                    ' readings at or after 08:00, Wednesday readings at or before 17:00, and all
                    ' Tuesday readings.
                    If gblFromDates <> gblToDates Then
                        ' Opens two parentheses: the outer one wraps all three OR parts so they
                        ' combine correctly with the preceding AND conditions, and the inner one
                        ' wraps the first-day part; the clause appended after this Select closes
                        ' the outer one.
                        s_lclSQl = s_lclSQl & " and ((JR.ReadingDate = " & ChangeDateFormat(gblFromDates)
                        Select Case gblBackEnd
                            Case "ACCESS"
                                ' Access formats ReadingTime with s_lclTimeStr and converts it
                                ' with cdate, so it compares as a time against cdate of the bound
                                ' strings.
                                s_lclSQl = s_lclSQl & " and  cdate(format(JR.ReadingTime,'" & s_lclTimeStr & "')) >= " & _
                                           " cdate('" & s_lclTimeStart & "')) or (JR.ReadingDate = " & ChangeDateFormat(gblToDates) _
                                         & " and  cdate(format(JR.ReadingTime,'" & s_lclTimeStr & "')) <= " & _
                                            " cdate('" & s_lclTimeEnd & "'))"
                            Case "ORACLE"
                                ' Oracle prepends the same fixed date literal to both the column
                                ' and the bound before to_date, so only the time of day decides
                                ' the comparison.
                                s_lclSQl = s_lclSQl & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & _
                                        " 'dd/mm/yyyy hh:mi:ss am')) or " & _
                                           " (JR.ReadingDate = " & ChangeDateFormat(gblToDates) & _
                                        " and  to_date('01-01-2002'||ReadingTime, " & _
                                         " 'dd/mm/yyyy hh:mi:ss pm') <= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & _
                                        " 'dd/mm/yyyy hh:mi:ss am')) "

                            Case "DB2"
                                ' The DB2 time conditions come from DB2TimeBulider with the start
                                ' and end timestamps; the appended ")" closes the group in the
                                ' same place the other back ends do.
                                s_lclSQl = s_lclSQl & " and " & DB2TimeBulider("ReadingTime", s_StartTimeStamp) & ")"
                                s_lclSQl = s_lclSQl & " OR (JR.ReadingDate = " & ChangeDateFormat(gblToDates)
                                s_lclSQl = s_lclSQl & " And " & DB2TimeBulider("ReadingTime", s_EndTimeStamp) & ")"
                            Case Else
                                ' Other back ends use T-SQL convert to datetime with style 109 on
                                ' both the column and the bound.
                                s_lclSQl = s_lclSQl & " and  convert(datetime,JR.ReadingTime,109)" & _
                                        " >=  convert(datetime,'" & s_lclTimeStart & "',109))  or" & _
                                        " (JR.ReadingDate = " & ChangeDateFormat(gblToDates) & _
                                        " and  convert(datetime,JR.ReadingTime,109) <= " & _
                                        " convert(datetime,'" & s_lclTimeEnd & "',109))"
                        End Select
                        ' Whole days between the two dates need no time test; the final "))"
                        ' closes this part and the outer group.
                        s_lclSQl = s_lclSQl & " or (JR.ReadingDate > " & ChangeDateFormat(gblFromDates) & _
                                " and JR.ReadingDate < " & _
                                    ChangeDateFormat(gblToDates) & "))"
                    End If
                    ' For a single day, the date must match and the time must lie between start
                    ' and end inclusive, with no OR grouping.
                    If gblFromDates = gblToDates Then
                        s_lclSQl = s_lclSQl & " and JR.ReadingDate = " & ChangeDateFormat(gblFromDates)

                        Select Case gblBackEnd
                            Case "ACCESS"
                                s_lclSQl = s_lclSQl & " and  cdate(format(JR.ReadingTime, '" & s_lclTimeStr & "')) >= " & _
                                            " cdate('" & s_lclTimeStart & "') and " & _
                                            " cdate(format(JR.ReadingTime,'" & s_lclTimeStr & "')) <= " & _
                                            "cdate('" & s_lclTimeEnd & "')"
                            Case "ORACLE"
                                s_lclSQl = s_lclSQl & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & _
                                        " 'dd/mm/yyyy hh:mi:ss am') and " & _
                                        " to_date('01-01-2002'||ReadingTime, " & _
                                         " 'dd/mm/yyyy hh:mi:ss pm') <= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & _
                                         " 'dd/mm/yyyy hh:mi:ss am') "
                            Case "DB2"
                                s_lclSQl = s_lclSQl & " and " & DB2TimeBulider("ReadingTime", s_StartTimeStamp)
                                s_lclSQl = s_lclSQl & " And " & DB2TimeBulider("ReadingTime", s_EndTimeStamp)
                            Case Else
                                s_lclSQl = s_lclSQl & " and  convert(datetime,JR.ReadingTime,109)" & _
                                            " >=  convert(datetime,'" & s_lclTimeStart & "',109) and " & _
                                            " convert(datetime,JR.ReadingTime,109) <= " & _
                                            " convert(datetime,'" & s_lclTimeEnd & "',109)"
                        End Select
                    End If

                    ' Here the homogenization filter is applied to the reading row (JR) rather
                    ' than to the sample row used by the other chart types.
                    s_lclSQl = s_lclSQl & " AND (JR.HomogenizationInd is null or JR.HomogenizationInd = 'N')"
                Else
                    ' Has the same query shape as the live branch above, but on HistoryJobReading
                    ' and HistoryJobSample; the time logic is duplicated, so keep both branches in
                    ' step.
                    s_lclSQl = "select JR.Reading, JR.readingserialno " & _
                          "from HistoryJobReading JR, HistoryJobSample JS  " & _
                            "where JR.JobSerialno= " & l_lclJobSerialNumber & _
                             " and  JR.partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "'" & _
                                " and  JR.JobSerialno = JS.JobSerialno and JR.partparacode = JS.partparacode " & _
                                " and JR.sampleno=JS.sampleno "
                    ' Applies the same three-part multi-day window as the live branch.
                    If gblFromDates <> gblToDates Then
                        s_lclSQl = s_lclSQl & " and ((JR.ReadingDate = " & ChangeDateFormat(gblFromDates)
                        Select Case gblBackEnd
                            Case "ACCESS"
                                s_lclSQl = s_lclSQl & " and  cdate(format(JR.ReadingTime,'" & s_lclTimeStr & "')) >= " & _
                                           " cdate('" & s_lclTimeStart & "')) or (JR.ReadingDate = " & ChangeDateFormat(gblToDates) _
                                         & " and  cdate(format(JR.ReadingTime,'" & s_lclTimeStr & "')) <= " & _
                                            " cdate('" & s_lclTimeEnd & "'))"
                            Case "ORACLE"
                                s_lclSQl = s_lclSQl & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & _
                                        " 'dd/mm/yyyy hh:mi:ss am')) or " & _
                                           " (JR.ReadingDate = " & ChangeDateFormat(gblToDates) & _
                                        " and  to_date('01-01-2002'||ReadingTime, " & _
                                         " 'dd/mm/yyyy hh:mi:ss pm') <= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & _
                                        " 'dd/mm/yyyy hh:mi:ss am')) "

                            Case "DB2"
                                s_lclSQl = s_lclSQl & " and " & DB2TimeBulider("ReadingTime", s_StartTimeStamp) & ")"
                                s_lclSQl = s_lclSQl & " OR (JR.ReadingDate = " & ChangeDateFormat(gblToDates)
                                s_lclSQl = s_lclSQl & " And " & DB2TimeBulider("ReadingTime", s_EndTimeStamp) & ")"
                            Case Else
                                s_lclSQl = s_lclSQl & " and  convert(datetime,JR.ReadingTime,109)" & _
                                        " >=  convert(datetime,'" & s_lclTimeStart & "',109))  or" & _
                                        " (JR.ReadingDate = " & ChangeDateFormat(gblToDates) & _
                                        " and  convert(datetime,JR.ReadingTime,109) <= " & _
                                        " convert(datetime,'" & s_lclTimeEnd & "',109))"
                        End Select
                        s_lclSQl = s_lclSQl & " or (JR.ReadingDate > " & ChangeDateFormat(gblFromDates) & _
                                    " and JR.ReadingDate < " & _
                                        ChangeDateFormat(gblToDates) & "))"
                    End If
                    ' Applies the same single-day window as the live branch.
                    If gblFromDates = gblToDates Then
                        s_lclSQl = s_lclSQl & " and JR.ReadingDate = " & ChangeDateFormat(gblFromDates)

                        Select Case gblBackEnd
                            Case "ACCESS"
                                s_lclSQl = s_lclSQl & " and  cdate(format(JR.ReadingTime, '" & s_lclTimeStr & "')) >= " & _
                                            " cdate('" & s_lclTimeStart & "') and " & _
                                            " cdate(format(JR.ReadingTime,'" & s_lclTimeStr & "')) <= " & _
                                            "cdate('" & s_lclTimeEnd & "')"
                            Case "ORACLE"
                                s_lclSQl = s_lclSQl & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeStart & "', " & _
                                        " 'dd/mm/yyyy hh:mi:ss am') and " & _
                                        " to_date('01-01-2002'||ReadingTime, " & _
                                         " 'dd/mm/yyyy hh:mi:ss pm') <= " & _
                                        " to_date('01/01/2002'||'" & s_lclTimeEnd & "', " & _
                                         " 'dd/mm/yyyy hh:mi:ss am') "
                            Case "DB2"
                                s_lclSQl = s_lclSQl & " and " & DB2TimeBulider("ReadingTime", s_StartTimeStamp)
                                s_lclSQl = s_lclSQl & " And " & DB2TimeBulider("ReadingTime", s_EndTimeStamp)
                            Case Else
                                s_lclSQl = s_lclSQl & " and  convert(datetime,JR.ReadingTime,109)" & _
                                            " >=  convert(datetime,'" & s_lclTimeStart & "',109) and " & _
                                            " convert(datetime,JR.ReadingTime,109) <= " & _
                                            " convert(datetime,'" & s_lclTimeEnd & "',109)"
                        End Select
                    End If
                    ' Applies the reading-level homogenization filter, as in the live branch.
                    s_lclSQl = s_lclSQl & " AND (JR.HomogenizationInd is null or JR.HomogenizationInd = 'N')"
                End If
        End Select

        'Get the Reading from database
        Rs_lclReading = db.Execute(s_lclSQl)

        'Transfer reading to variable
        If Rs_lclReading.RecordCount > 0 Then
            ' ReDim with RecordCount as the upper bound gives RecordCount + 1 slots (indexes 0 to
            ' RecordCount); only the first RecordCount are filled, and the count passed below is
            ' RecordCount, not the array length.
            ReDim s_lclReading(Rs_lclReading.RecordCount)
            While Not Rs_lclReading.EOF
                ' AbsolutePosition is 1-based, so subtracting 1 puts the first row at index 0; for
                ' example, three rows fill indexes 0, 1 and 2.
                s_lclReading(Rs_lclReading.AbsolutePosition - 1) = Rs_lclReading.Fields("Reading").Value
                Rs_lclReading.MoveNext()
            End While
        End If

        'Call the standard deviation
        If Rs_lclReading.RecordCount > 0 Then
            ' Runs only when rows exist; with no rows, d_lclStandardDeviation is not assigned and
            ' keeps its previous value.
            d_lclStandardDeviation = cCommon.StandardDeviation(s_lclReading, Rs_lclReading.RecordCount)
        End If

        ' Releases the recordset on the success path, because Exit Sub skips the handler's close.
        Rs_lclReading.Close()
        Rs_lclReading = Nothing

        ' Without this exit, control would fall through into ErrHand and call DisplayError even on
        ' success.
        Exit Sub
ErrHand:
        DisplayError(Err.Number, Err.Description, "", "")
        ' Closes the recordset only if it exists and its State has the adStateOpen bit set, since
        ' the failure may have happened before an open recordset was returned; the error is not
        ' passed on to the caller.
        If Rs_lclReading IsNot Nothing AndAlso (Rs_lclReading.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then
            Rs_lclReading.Close()
        End If
    End Sub
End Class
