' Reads reading rows from a MySQL or Oracle table with a date-and-time filter, and saves process
' capability figures for a job parameter. It also does small JobParameter lookups, loads a
' parameter list from a text file and plays or stops a looping buzzer sound.
' GetDataFromTableMirabexMySQLDb runs two queries: one reads the table's columns, and the second
' reads the rows after the cutoff. It leaves its result in DsSetSellanexLorrevel for callers.
' SaveCpkForYTM reads many form-level fields of the current job and parameter, so these must be
' set before it is called. BuzzerSound keeps b_lclBuzzerPlay in step with the sound actually
' playing.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------
    '   Variables Used For Calculation
    '------------------------------------------------------

    ''' <summary>
    ''' Holds the rows from the last GetDataFromTableMirabexMySQLDb call.
    ''' </summary>
    Private DsSetSellanexLorrevel As DataSet

    ''' <summary>
    ''' Builds and runs a select of all columns of s_TableName for readings newer than s_Date, for
    ''' MySQL when g_Telrevex is False and Oracle when True. i_DateColIndex and i_TimeColIndex are
    ''' 1-based column positions.
    ''' </summary>
    Private Sub GetDataFromTableMirabexMySQLDb(ByVal s_TableName As String, ByVal s_Date As String, ByVal i_DateColIndex As Integer, ByVal i_TimeColIndex As Integer)
        Dim i_lcl_Index As Integer
        Dim s_lclSQL As String = ""
        Dim s_lcl_FoamatedDateTimeStr_ReadingColName As String = ""
        Dim s_lclDateForQueryFilter As String = ""
        Dim s_lclFormatedDateTimeStr_SDEVSellanexLorrevel As String = ""
        Dim s_lclProcessTimeMsg As String = ""
        Dim s_lcl_TimeStr As String = ""
        i_lcl_Index = 0
        Try
            DsSetSellanexLorrevel = New DataSet
            DsSetSellanexLorrevel.Dispose()
            If g_Telrevex = False Then
                ' On MySQL, DESCRIBE returns one row per column with its name in "Field", so row i
                ' is column i+1. This is why the 1-based indexes are reduced by one when they are
                ' used as row positions below.
                s_lclSQL = "DESCRIBE " & s_TableName & ";"
            Else
                If g_Telrevex = True Then
                    ' On Oracle only the result's Columns collection is used for names. An empty
                    ' table returns no row here, though, so it goes to the "no rows" branch and no
                    ' reading query is run.
                    s_lclSQL = "select * from " & s_TableName & " where ROWNUM=1"
                End If
            End If
            ' This first result only holds the table layout. It is replaced at the end by the
            ' reading rows.
            DsSetSellanexLorrevel = DataSetReturnSellanexLorrevel(s_lclSQL)
            If (DsSetSellanexLorrevel.Tables(0).Rows.Count > 0) Then
                If g_Telrevex = True Then
                    ' Oracle column list is the plain names joined by commas, e.g. columns Id, Dt,
                    ' Tm give "Id,Dt,Tm".
                    For i_lcl_Index = 0 To DsSetSellanexLorrevel.Tables(0).Columns.Count - 1
                        If s_lcl_FoamatedDateTimeStr_ReadingColName <> "" Then
                            s_lcl_FoamatedDateTimeStr_ReadingColName = s_lcl_FoamatedDateTimeStr_ReadingColName & "," & DsSetSellanexLorrevel.Tables(0).Columns(i_lcl_Index).ToString & ""
                        Else
                            s_lcl_FoamatedDateTimeStr_ReadingColName = "" & DsSetSellanexLorrevel.Tables(0).Columns(i_lcl_Index).ToString & ""
                        End If
                    Next
                Else
                    If g_Telrevex = False Then
                        ' MySQL column list backquotes every field except the time column, which
                        ' is wrapped as Format(name,2). For example, fields Id, Dt, Tm with
                        ' i_TimeColIndex 3 give "`Id`,`Dt`,Format(Tm,2)".
                        For i_lcl_Index = 0 To DsSetSellanexLorrevel.Tables(0).Rows.Count - 1
                            If s_lcl_FoamatedDateTimeStr_ReadingColName <> "" Then
                                ' The first name found takes the Else branch with no leading
                                ' comma. Every later name is added after a comma.
                                If i_lcl_Index = i_TimeColIndex - 1 And g_Telrevex = False Then
                                    s_lcl_FoamatedDateTimeStr_ReadingColName = s_lcl_FoamatedDateTimeStr_ReadingColName & "," & "Format(" & DsSetSellanexLorrevel.Tables(0).Rows(i_lcl_Index).Item("Field").ToString & ",2)"
                                Else

                                    s_lcl_FoamatedDateTimeStr_ReadingColName = s_lcl_FoamatedDateTimeStr_ReadingColName & "," & "`" & DsSetSellanexLorrevel.Tables(0).Rows(i_lcl_Index).Item("Field").ToString & "`"
                                End If
                            Else
                                If i_lcl_Index = i_TimeColIndex - 1 Then
                                    s_lcl_FoamatedDateTimeStr_ReadingColName = "Format(" & DsSetSellanexLorrevel.Tables(0).Rows(i_lcl_Index).Item("Field").ToString & ",2)"
                                Else
                                    s_lcl_FoamatedDateTimeStr_ReadingColName = "`" & DsSetSellanexLorrevel.Tables(0).Rows(i_lcl_Index).Item("Field").ToString & "`"
                                End If
                            End If
                        Next
                    End If
                End If

                If g_Telrevex = True Then
                    s_lcl_FoamatedDateTimeStr_ReadingColName = Replace(s_lcl_FoamatedDateTimeStr_ReadingColName, "`", "")
                End If
                If g_Telrevex = False Then
                    ' Builds one MySQL datetime text from the date part of the date column and the
                    ' time column. The time is shown with two decimals and its '.' replaced by
                    ' ':', so a stored 14.3 becomes "14.30" and then "14:30". The result has the
                    ' '%Y-%m-%d %T' shape and is used in the select list, the WHERE and the ORDER
                    ' BY.
                    s_lclFormatedDateTimeStr_SDEVSellanexLorrevel = "DATE_FORMAT(CONCAT_WS(' ',Date(" & DsSetSellanexLorrevel.Tables(0).Rows(i_DateColIndex - 1).Item("Field").ToString & ")"
                    s_lclFormatedDateTimeStr_SDEVSellanexLorrevel = s_lclFormatedDateTimeStr_SDEVSellanexLorrevel & ", ' ',Replace(  Format(" & DsSetSellanexLorrevel.Tables(0).Rows(i_TimeColIndex - 1).Item("Field").ToString & ",2),'.',':'))"
                    s_lclFormatedDateTimeStr_SDEVSellanexLorrevel = s_lclFormatedDateTimeStr_SDEVSellanexLorrevel & " ,'%Y-%m-%d %T') "
                Else
                    If g_Telrevex = True Then
                        ' When date and time share one Oracle column, that column is compared
                        ' directly. Otherwise the two columns are joined with a space and parsed
                        ' as 'YY-mm-dd HH24.mi'. That value then goes through a 12-hour text form
                        ' and back to a date.
                        If i_TimeColIndex = i_DateColIndex Then
                            s_lclFormatedDateTimeStr_SDEVSellanexLorrevel = "" & DsSetSellanexLorrevel.Tables(0).Columns(i_TimeColIndex - 1).ToString & ""
                        Else
                            s_lclFormatedDateTimeStr_SDEVSellanexLorrevel = "to_date(to_char(to_date(CONCAT(CONCAT(" & DsSetSellanexLorrevel.Tables(0).Columns(i_DateColIndex - 1).ToString & "  ,' ')," & DsSetSellanexLorrevel.Tables(0).Columns(i_TimeColIndex - 1).ToString & "),'YY-mm-dd HH24.mi')," & "'dd/mm/yyyy hh:mi:ss pm'),'dd/mm/yyyy hh:mi:ss pm')"
                        End If
                    End If
                End If
                ' The time of day is taken from s_Date before s_Date is rewritten below, and any
                ' '.' in it becomes ':'.
                s_lcl_TimeStr = VB6.Format(s_Date, "hh:mm AM/PM")
                s_lcl_TimeStr = Replace(s_lcl_TimeStr, ".", ":")
                ' An empty s_Date falls back to now minus s_SELLANEXLorrevelDaysForFilter days, e.g.
                ' 7 gives readings from the last week, and the cutoff used is logged to the
                ' process-time file.
                If s_Date <> "" Then
                    ' Only the date part goes through ChangeDateFormat. Its quotes are then
                    ' removed and the saved time is appended, giving one date-time string to
                    ' reformat.
                    s_Date = Replace(ChangeDateFormat(DateValue(s_Date)), "'", "") & " " & s_lcl_TimeStr

                    ' With an ACCESS back end the '#' date delimiters are removed so VB6.Format
                    ' can read the value.
                    If gblBackEnd = "ACCESS" Then s_Date = Replace(s_Date, "#", "")
                    s_Date = VB6.Format(s_Date, "mm-dd-yyyy hh:mm AM/PM")
                    If g_Telrevex = False Then
                        ' Both sides of the later '>' are then '%Y-%m-%d %T' text. Text in that
                        ' shape sorts in the same order as time, so the string compare picks later
                        ' readings.
                        s_Date = "DATE_FORMAT(STR_TO_DATE('" & s_Date & "','%m-%d-%Y %h:%i %p'),'%Y-%m-%d %T')"
                    Else
                        If g_Telrevex = True Then
                            ' Oracle drops AM/PM and parses the value with an HH24 pattern. It is
                            ' then put through the same 12-hour round trip as the column
                            ' expression so both sides match.
                            s_Date = VB6.Format(s_Date, "mm-dd-yyyy hh:mm")
                            s_Date = "to_date(to_char(to_date('" & s_Date & "','mm-dd-yyyy HH24:mi:ss'),'dd/mm/yyyy hh:mi:ss pm'),'dd/mm/yyyy hh:mi:ss pm')"
                        End If
                    End If

                Else
                    ' Negating the day count makes DateAdd step back in time from the current
                    ' moment.
                    s_Date = DateAdd("D", (s_SELLANEXLorrevelDaysForFilter * -1), Date.Now)
                    s_Date = VB6.Format(s_Date, "mm-dd-yyyy hh:mm AM/PM")
                    If g_Telrevex = False Then
                        s_Date = "DATE_FORMAT(STR_TO_DATE('" & s_Date & "','%m-%d-%Y %h:%i %p'),'%Y-%m-%d %T')"
                    Else
                        If g_Telrevex = True Then
                            s_Date = VB6.Format(s_Date, "mm-dd-yyyy hh:mm")
                            s_Date = "to_date(to_char(to_date('" & s_Date & "','mm-dd-yyyy HH24:mi:ss'),'dd/mm/yyyy hh:mi:ss pm'),'dd/mm/yyyy hh:mi:ss pm')"
                        End If
                    End If
                    s_lclProcessTimeMsg = objLanguage.Getresstring(4376) & s_Date
                    WritrProcessTime(Application.StartupPath.ToString, "ProcessTime", s_lclProcessTimeMsg)
                End If
                ' When date and time are separate columns, the combined datetime is added as an
                ' extra output column. When they are one column, that column is already in the
                ' list.
                If i_TimeColIndex <> i_DateColIndex Then
                    s_lcl_FoamatedDateTimeStr_ReadingColName = s_lcl_FoamatedDateTimeStr_ReadingColName & "," & s_lclFormatedDateTimeStr_SDEVSellanexLorrevel
                End If
                s_lclSQL = "Select " & s_lcl_FoamatedDateTimeStr_ReadingColName & " from " & s_TableName & ""
                ' Only rows strictly after the cutoff are returned, so a reading stamped exactly
                ' at the cutoff is left out.
                s_lclSQL = s_lclSQL & " Where " & s_lclFormatedDateTimeStr_SDEVSellanexLorrevel & " > " & s_Date & ""
                s_lclSQL = s_lclSQL & " Order by "
                If g_Telrevex = False Then
                    ' The MySQL ORDER BY repeats the same combined expression inline, so rows come
                    ' back in ascending reading time.
                    s_lclSQL = s_lclSQL & " DATE_FORMAT(CONCAT_WS(' ',Date( " & DsSetSellanexLorrevel.Tables(0).Rows(i_DateColIndex - 1).Item("Field").ToString & "), "
                    s_lclSQL = s_lclSQL & " ' ',Replace(  Format(" & DsSetSellanexLorrevel.Tables(0).Rows(i_TimeColIndex - 1).Item("Field").ToString & ",2),'.',':')) ,'%Y-%m-%d %T')"
                Else
                    If g_Telrevex = True Then
                        s_lclSQL = s_lclSQL & " " & s_lclFormatedDateTimeStr_SDEVSellanexLorrevel & ""
                    End If
                End If
                ' The reading rows replace the schema result, and callers read them from
                ' DsSetSellanexLorrevel.
                DsSetSellanexLorrevel = New DataSet
                DsSetSellanexLorrevel = DataSetReturnSellanexLorrevel(s_lclSQL)
            Else
                ' The layout query found no rows, so the table name and a message are logged. The
                ' DataSet still holds that empty layout result.
                WritrProcessTime(Application.StartupPath.ToString, "ProcessTime", s_TableName & objLanguage.GetResString(4373))
            End If
        Catch ex As Exception
            ' Errors are only shown, not rethrown, so DsSetSellanexLorrevel may still hold the
            ' schema result afterwards.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub ChkBuzzer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBuzzer.CheckedChanged
        ' Unchecking the box stops the buzzer. Checking it starts nothing here.
        If ChkBuzzer.Checked = False Then
            BuzzerSound(False)
        End If
    End Sub
    Private Sub FraGrid_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FraGrid.KeyDown
    End Sub
    ''' <summary>
    ''' Copies the current parameter's settings and its stored Cp, Cpk, Pp and Ppk into
    ''' cClsCalculation. It then runs CalculateLastSampleNo twice: once with the current date as
    ''' both range ends, saved to TCp, TCpk, TPp and TPpk, and once with the month-year text, saved
    ''' to MCp, MCpk, MPp and MPpk.
    ''' </summary>
    Private Sub SaveCpkForYTM()
        Dim lclSql As String = ""
        Dim d_lclCpVal As Double
        Dim d_lclCpkVal As Double
        Dim d_lclPpVal As Double
        Dim d_lclPpkVal As Double
        Dim lclDate As Date
        Dim s_lclMonthYr As String = ""
        Err.Clear()
        On Error GoTo ErrHandler
        ' If any step fails, the handler only shows the error. A failure in the first update means
        ' the month figures are never calculated or saved.
        d_lclCpVal = 0
        d_lclCpkVal = 0
        d_lclPpVal = 0
        d_lclPpkVal = 0
        cClsCalculation.OneSideInd = s_lclOneSidedIndicator
        cClsCalculation.D2 = d_lclD2
        cClsCalculation.CalculationMethod = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).s_CalculationMethod
        cClsCalculation.PrecisionInd = i_lclPrecisionInd
        cClsCalculation.SampleSize = j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_SampleSize
        cClsCalculation.Cp = d_lclCpValue
        cClsCalculation.Cpk = d_lclCpkValue
        cClsCalculation.Pp = d_lclPpValue
        cClsCalculation.Ppk = d_lclPpkValue


        lclDate = Date.Now
        cClsCalculation.CalculateLastSampleNo(l_lclJobSerialNumber, s_lclParameterCode, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_CpkPpkLastSamples, lclDate, lclDate, True, i_lclCurrentRow, "US", d_lclUSL, d_lclLSL, False, 0, 0, False, True)
        d_lclCpVal = cClsCalculation.LastCpValue
        d_lclCpkVal = cClsCalculation.LastCpkValue
        d_lclPpVal = cClsCalculation.LastPpValue
        d_lclPpkVal = cClsCalculation.LastPpkValue
        lclSql = "Update JobParameter Set TCp = " & d_lclCpVal & " ,TCpk = " & d_lclCpkVal & ",TPp = " & d_lclPpVal & ",TPpk =" & d_lclPpkVal & ""
        lclSql = lclSql & " Where JobserialNo = " & l_lclJobSerialNumber
        ' Quotes in the parameter code are doubled so the code stays inside the SQL literal.
        lclSql = lclSql & " And PartParaCode = '" & Replace(s_lclParameterCode, "'", "''") & "'"
        ExecuteNonQueryForDML(lclSql)

        ' Month-year text such as a three-letter month, a dash and a four-digit year. It is passed
        ' as both range ends, and the second-to-last flag is now True instead of False.
        s_lclMonthYr = VB6.Format(lclDate, "MMM-yyyy")
        cClsCalculation.CalculateLastSampleNo(l_lclJobSerialNumber, s_lclParameterCode, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).l_SampleCount, j_lclJobs(i_lcljobIndex).JobPrameters(i_lclParaIndex).i_CpkPpkLastSamples, s_lclMonthYr, s_lclMonthYr, True, i_lclCurrentRow, "US", d_lclUSL, d_lclLSL, False, 0, 0, True, True)
        d_lclCpVal = cClsCalculation.LastCpValue
        d_lclCpkVal = cClsCalculation.LastCpkValue
        d_lclPpVal = cClsCalculation.LastPpValue
        d_lclPpkVal = cClsCalculation.LastPpkValue

        lclSql = "Update JobParameter Set MCp = " & d_lclCpVal & " ,MCpk = " & d_lclCpkVal & ",MPp = " & d_lclPpVal & ",MPpk =" & d_lclPpkVal & ""
        lclSql = lclSql & " Where JobserialNo = " & l_lclJobSerialNumber
        lclSql = lclSql & " And PartParaCode = '" & Replace(s_lclParameterCode, "'", "''") & "'"
        ExecuteNonQueryForDML(lclSql)

        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, Me.Name, "SaveCpkForYTM()")
    End Sub
    ''' <summary>
    ''' Returns True only when at least one JobParameter row for this job and code has all four of
    ''' Cp, Cpk, Pp and Ppk filled. The result starts as False, so an error or a zero count gives
    ''' False.
    ''' </summary>
    Private Function ChkRecordExistsInCntrlLimitRivision(ByVal l_JobSerialNo As Long, ByVal s_PartParaCode As String) As Boolean
        Dim lclSqlStr As String = ""
        Dim lcl_DsSet As DataSet
        ChkRecordExistsInCntrlLimitRivision = False
        Err.Clear()
        On Error GoTo ErrHandler
        lclSqlStr = "Select Count(JobSerialNo)   From JobParameter Where JobSerialNo= " & l_JobSerialNo & " "
        lclSqlStr = lclSqlStr & " And PartParaCode = '" & Replace(s_PartParaCode, "'", "''") & "'"
        lclSqlStr = lclSqlStr & " And Cp Is Not Null And Cpk Is Not Null"
        lclSqlStr = lclSqlStr & " And Pp Is Not Null And Ppk Is Not Null"
        lclSqlStr = lclSqlStr & " "
        lcl_DsSet = DataSetReturn(lclSqlStr)
        If lcl_DsSet.Tables(0).Rows.Count > 0 Then
            ' A Count query gives one row, and its single value is the number of matching rows.
            If CDbl(lcl_DsSet.Tables(0).Rows(0).Item(0).ToString) > 0 Then
                ChkRecordExistsInCntrlLimitRivision = True
            End If
        End If
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, Me.Name, "ChkRecordExistsInCntrlLimitRivision()")
    End Function
    Private Function GetChartForParameter(ByVal l_JobSrNo As Long, ByVal s_PartParaCode As String) As String
        Dim lclSqlStr As String = ""
        Dim lcl_DsSet As DataSet
        Dim s_lclChart As String = ""
        Err.Clear()
        On Error GoTo ErrHandler
        ' Joins WoQapParameter to JobParameter on work order number, work order date, part,
        ' process and parameter code. This fetches the chart set for this job's parameter.
        lclSqlStr = "Select Chart from WoQapParameter WQP,JobParameter JP"
        lclSqlStr = lclSqlStr & " Where WQP.WorkOrderNo = JP.WorkOrderNo"
        lclSqlStr = lclSqlStr & " And WQP.WorkOrderDate =JP.WorkOrderDate"
        lclSqlStr = lclSqlStr & " and WQP.PartNo =JP.PartNo"
        lclSqlStr = lclSqlStr & " And WQP.ProcessCode =JP.ProcessCode"
        lclSqlStr = lclSqlStr & " And WQP.PartParaCode =JP.PartParaCode"
        lclSqlStr = lclSqlStr & " And JP.PartParaCode = '" & Replace(s_PartParaCode, "'", "''") & "'"
        lclSqlStr = lclSqlStr & " And JP.Jobserialno= " & l_JobSrNo & ""
        lcl_DsSet = DataSetReturn(lclSqlStr)
        If lcl_DsSet.Tables(0).Rows.Count > 0 Then
            ' Only the first matching row is read. With no match the result stays empty.
            s_lclChart = lcl_DsSet.Tables(0).Rows(0).Item("Chart").ToString
            ' One specific stored chart code is returned as "PCT". Any other value is returned as
            ' stored.
            If s_lclChart = "11121111" Then
                s_lclChart = "PCT"
            End If
        End If
        GetChartForParameter = s_lclChart
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, Me.Name, "GetChartForParameter()")
    End Function
    ''' <summary>
    ''' Returns the parameter's Quantity through an Integer local, or 0 when there is no row or the
    ''' value is null.
    ''' </summary>
    Private Function GetQtyFreqFromJobParameter(ByVal l_JobSeriano As Long, ByVal s_PartParaCode As String) As Double
        Dim lclSqlStr As String = ""
        Dim lcl_DsSet As DataSet
        Dim i_lclQty As Integer = 0
        Err.Clear()
        On Error GoTo ErrHandler
        lclSqlStr = "Select Quantity From JobParameter Where JobSerialNo = " & l_JobSeriano & " and PartParaCode = '" & Replace(s_PartParaCode, "'", "''") & "'"
        lcl_DsSet = DataSetReturn(lclSqlStr)
        If lcl_DsSet.Tables(0).Rows.Count > 0 Then
            If IsDBNull((lcl_DsSet.Tables(0).Rows(0).Item("Quantity"))) = False Then
                i_lclQty = lcl_DsSet.Tables(0).Rows(0).Item("Quantity").ToString
            Else
                i_lclQty = 0
            End If
        End If
        lcl_DsSet.Dispose()
        GetQtyFreqFromJobParameter = i_lclQty
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, Me.Name, "GetQtyFreqFromJobParameter()")
    End Function
    ''' <summary>
    ''' Returns the parameter's SampleUnit text, or an empty string when there is no row or the
    ''' value is null.
    ''' </summary>
    Private Function GetSampleUnitFromJobParameter(ByVal l_JobSeriano As Long, ByVal s_PartParaCode As String) As String
        Dim lclSqlStr As String = ""
        Dim lcl_DsSet As DataSet
        Dim s_lclSampleUnit As String = ""
        Err.Clear()
        On Error GoTo ErrHandler
        lclSqlStr = "Select SampleUnit From JobParameter Where JobSerialNo = " & l_JobSeriano & " and PartParaCode = '" & Replace(s_PartParaCode, "'", "''") & "'"
        lcl_DsSet = DataSetReturn(lclSqlStr)
        If lcl_DsSet.Tables(0).Rows.Count > 0 Then
            If IsDBNull((lcl_DsSet.Tables(0).Rows(0).Item("SampleUnit"))) = False Then
                s_lclSampleUnit = lcl_DsSet.Tables(0).Rows(0).Item("SampleUnit").ToString
            Else
                s_lclSampleUnit = ""
            End If
        End If
        lcl_DsSet.Dispose()
        GetSampleUnitFromJobParameter = s_lclSampleUnit
        Exit Function
ErrHandler:
        DisplayError(Err.Number, Err.Description, Me.Name, "GetQtyFreqFromJobParameter()")
    End Function
    ''' <summary>
    ''' b_lclBuzzerPlay records whether the loop is playing. Repeated True calls therefore do not
    ''' restart the sound, and False only calls Stop while it plays.
    ''' </summary>
    Private Sub BuzzerSound(ByVal b_Flag As Boolean)
        Err.Clear()
        On Error GoTo ErrHandler
        If b_lclBuzzerPlay = False And b_Flag = True Then
            ' BackgroundLoop repeats buzzer.wav from the program folder without blocking the form
            ' until Audio.Stop is called.
            My.Computer.Audio.Play(Application.StartupPath & "\buzzer.wav", AudioPlayMode.BackgroundLoop)
            b_lclBuzzerPlay = True
        End If
        If b_lclBuzzerPlay = True And b_Flag = False Then
            My.Computer.Audio.Stop()
            b_lclBuzzerPlay = False
        End If
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, Me.Name, "GetQtyFreqFromJobParameter()")
    End Sub

    Private Sub btnStopBuzzer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopBuzzer.Click
        BuzzerSound(False)
    End Sub
    ''' <summary>
    ''' Loads the parameter names from "Mirabex ParaList.inf" in the program folder into
    ''' arr_ListPfParaForAbs.
    ''' </summary>
    Private Sub FillParaListForABS()
        Err.Clear()
        On Error GoTo errHandlerAction
        Dim i_counter As Integer
        Dim objFileSystemObject As Object
        Dim objTextStream As Object
        Dim s_lclSQL As String
        Dim s_lclIniFilePath As String
        Dim s_lclIniFileName As String
        Dim str As String
        s_lclSQL = ""
        s_lclIniFilePath = ""
        str = ""
        i_counter = 0
        s_lclIniFileName = "Mirabex ParaList.inf"
        ' The list is replaced before the file check, so a missing file leaves it empty rather
        ' than holding older entries.
        arr_ListPfParaForAbs = New ArrayList
        objFileSystemObject = CreateObject("Scripting.FileSystemObject")
        s_lclIniFilePath = Application.StartupPath & "\" & s_lclIniFileName
        If objFileSystemObject.FileExists(s_lclIniFilePath) = False Then
            ' A missing file shows the multilingual message and leaves the method with no entries
            ' loaded.
            RaiseErrorsMultiLang(4261, "", "", 0, 0, "", "")
            Exit Sub
        End If
        If objFileSystemObject.FileExists(s_lclIniFilePath) Then
            objTextStream = objFileSystemObject.OpenTextFile(s_lclIniFilePath)
            i_counter = 1
            Do Until objTextStream.AtEndOfStream
                str = objTextStream.ReadLine
                If InStr(1, str, "") = 0 Then Continue Do
                ' Keeps the text after the first comma, trimmed, e.g. "3, Bore Dia" adds "Bore
                ' Dia". A line with no comma makes InStr return 0, so the whole line is kept.
                str = Mid(str, InStr(1, str, ",") + 1, Len(str))
                arr_ListPfParaForAbs.Add(str.ToString.Trim)
                i_counter = i_counter + 1
            Loop
            ' The text stream is closed only on a normal finish. An error while reading goes to
            ' the handler without closing it.
            objTextStream.Close()
        End If
        Exit Sub
errHandlerAction:
        DisplayError(Err.Number, Err.Description, Me.Text, "FillParaListForABS()")
    End Sub
End Class
