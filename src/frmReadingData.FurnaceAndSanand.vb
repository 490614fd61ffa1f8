' Manages a furnace stop/start toggle, a blinking server label and the reading of rows from a
' Sellanex Sanand source table into saved readings. cmdFurnaceStop_Click lets a stop proceed only
' when CheckDumpedForAllPara agrees, opens FrmFurnace as a dialog and then reads b_lclCancel,
' which the Cancel property writes. CheckFurnaceStatus sets the same button caption from the
' newest FurnaceStartStop row. GetDataFromTableSellanexSanandDb fills the shared
' DsSetSellanexSanand and filters its default view to rows after a given time.
' SaveReadingForSellanexSanand turns one DataView row into job readings, and UpdateScanDataTable
' stores the last scan time for each table.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports System.Threading

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared result of GetDataFromTableSellanexSanandDb. It is replaced on every read, and the
    ''' filtered rows are found through Tables(0).DefaultView.
    ''' </summary>
    Dim DsSetSellanexSanand As DataSet
    Private Sub tmrBlink_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrBlink.Tick
        ' Static keeps the value between ticks, and it starts at 0.
        Static i As Short

        On Error GoTo TmrBlinkError
        ' Flips between 0 and 1 on each tick (0 gives 1, 1 gives 0), so the label alternates
        ' between the two colour rows of ForeColors and BackColors.
        i = 1 - i
        lblServer.ForeColor = System.Drawing.ColorTranslator.FromOle(ForeColors(i, 0))
        lblServer.BackColor = System.Drawing.ColorTranslator.FromOle(BackColors(i, 0))


        Exit Sub
TmrBlinkError:
        ModCommon.DisplayError(Err.Number, Err.Description)
    End Sub

    Private Sub cmdFurnaceStop_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
    Handles cmdFurnaceStop.Click

        Dim b_lcl As Boolean
        Dim db_lcl As ADODB.Connection
        Dim rs_lcl As ADODB.Recordset


        On Error GoTo CommandButtonError

        ' Records whether the scan timer was running so it can be restored if the user backs out.
        ' The timer is then stopped so that no scan fires while the dialog is open.
        b_lcl = False
        If (tmrSFrequency.Enabled = True) Then b_lcl = True


        tmrSFrequency.Enabled = False
        ' The caption decides the direction. Resource 4062 on the button means a stop is being
        ' requested, and any other caption means a start.
        If (cmdFurnaceStop.Text = objLanguage.GetResString(4062)) Then



            ' A stop is allowed only when every job in the grid has no LastAccessDate for this
            ' station.
            If CheckDumpedForAllPara = True Then
                FrmFurnace.FurnaceStatus = True
                FrmFurnace.ShowDialog()
                ' b_lclCancel is written through the Cancel property. False means the dialog was
                ' confirmed, so the caption switches to the start text 4063.
                If (b_lclCancel = False) Then
                    cmdFurnaceStop.Text = objLanguage.GetResString(4063)
                Else
                    ' On cancel, scanning resumes if it was running before. cmdScan stays disabled
                    ' while the timer runs and is enabled when the timer is off.
                    If b_lcl = True Then
                        cmdScan.Enabled = False
                        tmrSFrequency.Enabled = True
                    Else
                        cmdScan.Enabled = True
                    End If

                End If

            Else
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgBefFurStopDumpedForAllPara, , , , , , )
                ' Only a timer that was running is restarted. When it was off, cmdScan keeps its
                ' current state.
                If b_lcl = True Then
                    cmdScan.Enabled = False
                    tmrSFrequency.Enabled = True
                End If

                Exit Sub
            End If
        Else
            ' Start path. On confirmation the caption returns to the stop text and manual scanning
            ' is enabled again.
            FrmFurnace.FurnaceStatus = False
            FrmFurnace.ShowDialog()
            If (b_lclCancel = False) Then
                cmdFurnaceStop.Text = objLanguage.GetResString(4062)
                cmdScan.Enabled = True
            End If
        End If

        Exit Sub
CommandButtonError:
        ModCommon.DisplayError(Err.Number, Err.Description)
    End Sub

    ''' <summary>
    ''' Write-only setter for b_lclCancel, which cmdFurnaceStop_Click reads right after
    ''' FrmFurnace.ShowDialog returns.
    ''' </summary>
    Public WriteOnly Property Cancel() As Boolean
        Set(ByVal Value As Boolean)

            On Error GoTo CancelError
            b_lclCancel = Value
            Exit Property
CancelError:
            ModCommon.DisplayError(Err.Number, Err.Description)

        End Set
    End Property
    Private Sub CheckFurnaceStatus()

        Dim strsql_lcl As String

        Dim rs_lcl As DataSet

        On Error GoTo CheckSellanexSanadDbError
        strsql_lcl = ""
        ' Only the first row of this ordering is inspected, and it decides the button caption.
        strsql_lcl = "Select * from FurnaceStartStop order by FurnaceStopDate desc"

        rs_lcl = ModCommon.DataSetReturn(strsql_lcl)

        ' An empty table means no stop has ever been recorded, so the button offers a stop.
        If rs_lcl.Tables(0).Rows.Count > 0 Then

            ' No stop yet, or the last stop already restarted: a stop comes next. Null columns
            ' read as "" through ToString.
            If rs_lcl.Tables(0).Rows(0).Item("FurnaceStopDate").ToString = "" And rs_lcl.Tables(0).Rows(0).Item("FurnaceStartDate").ToString = "" Or _
             rs_lcl.Tables(0).Rows(0).Item("FurnaceStartDate").ToString <> "" Then
                cmdFurnaceStop.Text = objLanguage.GetResString(4062)
            Else

                ' Stop date set but no start date means the furnace is stopped, so scanning stays
                ' off.
                If rs_lcl.Tables(0).Rows(0).Item("FurnaceStartDate").ToString = "" Then
                    cmdFurnaceStop.Text = objLanguage.GetResString(4063)
                    cmdScan.Enabled = False
                End If

            End If

        Else

            cmdFurnaceStop.Text = objLanguage.GetResString(4062)
        End If

        rs_lcl.Dispose()

        Exit Sub
CheckSellanexSanadDbError:
        ModCommon.DisplayError(Err.Number, Err.Description)
    End Sub
    ''' <summary>
    ''' Returns FurnaceStartDate, not a stop date, taken from the row with the latest
    ''' FurnaceStopDate. The result is "" when the table is empty or that column is null. On an
    ''' error the handler shows the message and the function returns Nothing.
    ''' </summary>
    Private Function FurnaceStopDateTime() As String

        Dim strsql_lcl As String
        Dim s_date As String
        Dim rs_lcl As DataSet

        On Error GoTo FurnaceError
        strsql_lcl = ""
        s_date = ""
        strsql_lcl = "Select * from FurnaceStartStop order by FurnaceStopDate Desc"

        rs_lcl = ModCommon.DataSetReturn(strsql_lcl)
        If rs_lcl.Tables(0).Rows.Count > 0 Then

            s_date = rs_lcl.Tables(0).Rows(0).Item("FurnaceStartDate").ToString

        End If
        rs_lcl.Dispose()
        Return s_date
FurnaceError:
        ModCommon.DisplayError(Err.Number, Err.Description)
    End Function
    ''' <summary>
    ''' Collects the distinct job serial numbers shown in the grid and returns True only if every
    ''' matching JobParameter row for this station has an empty LastAccessDate. One filled date, or
    ''' no matching rows, gives False.
    ''' </summary>
    Private Function CheckDumpedForAllPara() As Boolean
        Dim strsql_lcl As String
        Dim rs_lcl As DataSet
        Dim i As Integer
        Dim i_lclJobIndex As Short
        Dim jj As Short
        Dim l_lclSerailNo As Integer
        Dim s_lclSerialno As String
        Dim bl_filter As Boolean

        On Error GoTo CheckDumpedError
        strsql_lcl = ""
        s_lclSerialno = ""
        i_lclJobIndex = 0
        jj = 0
        l_lclSerailNo = 0
        bl_filter = False

        ' Grid rows are read from 1 up to RowCount. Each row's JobIndex selects an entry of
        ' j_lclJobs.
        For jj = 1 To grdReadings.RowCount
            i_lclJobIndex = CShort(grdReadings.CellValue(jj, "JobIndex"))

            l_lclSerailNo = j_lclJobs(i_lclJobIndex).l_JobSerialNumber

            If s_lclSerialno = "" Then
                s_lclSerialno = CStr(l_lclSerailNo)

            Else
                ' Both the list and the candidate are wrapped in commas so that whole numbers are
                ' compared. With the list "15,7", checking 5 searches ",15,7," for ",5," and finds
                ' nothing, so 5 is appended and the list becomes "15,7,5".
                If InStr(1, "," & s_lclSerialno & ",", "," & CStr(l_lclSerailNo) & ",") = 0 Then
                    s_lclSerialno = s_lclSerialno & "," & CStr(l_lclSerailNo)
                End If

            End If


        Next

        strsql_lcl = "Select LastAccessDate from JobParameter where JobSerialNo in (" & s_lclSerialno & ") and "
        ' The station is the Stationplus user name for Windows logins and the local host name
        ' otherwise. Embedded quotes are doubled.
        strsql_lcl = strsql_lcl & " Stationno = '" & Replace(CStr(IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName)), "'", "''") & "'"

        rs_lcl = ModCommon.DataSetReturn(strsql_lcl)
        For i = 0 To rs_lcl.Tables(0).Rows.Count - 1

            ' The first row with a filled LastAccessDate ends the loop with False. Rows that are
            ' all empty leave True.
            If rs_lcl.Tables(0).Rows(i).Item("LastAccessDate").ToString = "" Then
                bl_filter = True
            Else
                bl_filter = False
                Exit For
            End If

        Next

        rs_lcl.Dispose()
        Return bl_filter
CheckDumpedError:
        ModCommon.DisplayError(Err.Number, Err.Description)
    End Function
    ''' <summary>
    ''' Sets the form captions from resource strings. Heat treatment mode uses its own title and
    ''' hour labels. Otherwise cmdScan gets a caption only in Sellanex common-file mode, and its
    ''' text depends on g_ExcelSCL.
    ''' </summary>
    Private Sub GetLabels()

        Dim s_Caption As String
        Dim l_RetVal As Integer

        If (g_HeatTreatment) Then

            Me.Text = objLanguage.GetResString(4030)
            cmdScan.Text = objLanguage.GetResString(3981)

            lblDisplayHr.Text = objLanguage.GetResString(4035)
            lblArchivePathHrs.Text = objLanguage.GetResString(4057)

        Else
            Me.Text = objLanguage.GetResString(3984)
            If (g_SellanexCommonFile And g_ExcelSCL = False) Then
                cmdScan.Text = objLanguage.GetResString(3940)
            ElseIf (g_SellanexCommonFile And g_ExcelSCL) Then
                cmdScan.Text = objLanguage.GetResString(3981)
            End If

        End If

        cmdClose.Text = objLanguage.GetResString(3181)
        btnStopBuzzer.Text = objLanguage.GetResString(4471)
        ChkBuzzer.Text = objLanguage.GetResString(4556)


    End Sub
    ''' <param name="s_TableName">Table Name from which data has to be read</param>
    Private Sub GetDataFromTableSellanexSanandDb(ByVal s_TableName As String, ByVal s_Date As String, ByVal i_DateColIndex As Integer)


        ' sp_Columns returns one row per column in ordinal order. i_DateColIndex is a zero-based
        ' position in that list, and it picks the column that is wrapped in Convert(..., 120) and
        ' aliased back to its own name. For example, columns A, Stamp and B with index 1 give
        ' "A,Convert(VARCHAR(24), Stamp, 120) Stamp,B".
        Dim strsql_lcl As String
        Dim strcol_lcl, strsearch_lcl As String
        Dim s_FilterString, s_ProcessTime, s_Time As String
        Dim i_count As Integer

        strsql_lcl = ""
        strcol_lcl = ""
        s_ProcessTime = ""
        s_FilterString = ""
        s_Time = ""
        i_count = 0

        Try
            DsSetSellanexSanand = New DataSet
            DsSetSellanexSanand.Dispose()
            ' The table name is bracketed, and any "]" is doubled so that the name cannot close
            ' the bracket early.
            strsql_lcl = "sp_Columns [" & Replace(s_TableName, "]", "]]") & "]"

            DsSetSellanexSanand = ModCommon.DataSetReturnSellanexSanand(strsql_lcl)

            If DsSetSellanexSanand.Tables(0).Rows.Count > 0 Then
                For i_count = 0 To DsSetSellanexSanand.Tables(0).Rows.Count - 1

                    If i_count = i_DateColIndex Then
                        If i_count > 0 Then
                            strcol_lcl = strcol_lcl & ",Convert(VARCHAR(24), " & DsSetSellanexSanand.Tables(0).Rows(i_count).Item("COLUMN_NAME").ToString & ", 120) " & DsSetSellanexSanand.Tables(0).Rows(i_count).Item("COLUMN_NAME").ToString

                        Else
                            strcol_lcl = "Convert(VARCHAR(24), " & DsSetSellanexSanand.Tables(0).Rows(i_count).Item("COLUMN_NAME").ToString & ", 120) " & DsSetSellanexSanand.Tables(0).Rows(i_count).Item("COLUMN_NAME").ToString
                        End If
                    Else


                        If strcol_lcl <> "" Then
                            strcol_lcl = strcol_lcl & "," & DsSetSellanexSanand.Tables(0).Rows(i_count).Item("COLUMN_NAME").ToString
                        Else
                            strcol_lcl = DsSetSellanexSanand.Tables(0).Rows(i_count).Item("COLUMN_NAME").ToString & ""
                        End If
                    End If
                Next
                'Convert  the time to 24 hours format 
                'convert P.M --10:30:00 to 22:30:00
                s_Time = VB6.Format(s_Date, "hh:mm:ss AM/PM")
                s_Time = Replace(s_Time, ".", ":")

                ' A given date is rebuilt from its date part, through ChangeDateFormat, plus the
                ' 24-hour time computed above. It is then formatted as yyyy-mm-dd hh:mm:ss to
                ' match the style-120 text of the date column.
                If s_Date <> "" Then

                    s_Date = ModCommon.ChangeDateFormat(DateValue(s_Date))
                    s_Date = Replace(s_Date, "'", "") & " " & s_Time
                    s_Date = VB6.Format(s_Date, "yyyy-mm-dd hh:mm:ss")
                Else

                    ' With no last scan time, the window starts s_SELLANEXSanandDaysForFilter days
                    ' before now. A value of 7 reads one week back.
                    s_Date = DateAdd("D", CDbl(s_SELLANEXSanandDaysForFilter) * -1, Date.Now)

                    s_Date = ModCommon.ChangeDateFormat(s_Date)


                    s_Date = Replace(s_Date, "'", "")
                    s_Date = VB6.Format(s_Date, "yyyy-mm-dd hh:mm:ss")

                    ' The computed start of the window is written to the ProcessTime file so that
                    ' the chosen range can be seen.
                    s_ProcessTime = objLanguage.Getresstring(4376) & s_Date
                    ModCommon.WritrProcessTime(Application.StartupPath.ToString, "ProcessTime", s_ProcessTime)
                End If
                ' Every row is fetched and ordered by the date column. Limiting rows to the scan
                ' window happens in the view filter, not in SQL.
                strsql_lcl = "Select " & strcol_lcl & " from [" & Replace(s_TableName, "]", "]]") & "] " & " Order by " & DsSetSellanexSanand.Tables(0).Rows(i_DateColIndex).Item("COLUMN_NAME").ToString & ""

                DsSetSellanexSanand = New DataSet
                DsSetSellanexSanand = ModCommon.DataSetReturnSellanexSanand(strsql_lcl)

                If s_Date <> "" Then

                    ' The filter compares the converted text column with s_Date as strings.
                    ' Because both sides use yyyy-mm-dd hh:mm:ss, text order matches time order,
                    ' so only rows newer than s_Date stay visible.
                    DsSetSellanexSanand.Tables(0).DefaultView.RowFilter = "" & DsSetSellanexSanand.Tables(0).Columns(i_DateColIndex).ColumnName & " > '" & s_Date & "'"
                End If

            Else

                ' sp_Columns returns no rows for an unknown table, so only the process-time file
                ' records the miss and DsSetSellanexSanand keeps the empty column list.
                ModCommon.WritrProcessTime(Application.StartupPath.ToString, "ProcessTime", s_TableName & objLanguage.GetResString(4373))

            End If

        Catch ex As Exception
            ' The error is shown but not rethrown. Callers go on with whatever DsSetSellanexSanand
            ' holds.
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Builds one merged list of the mapped sequence numbers of all job parameters, reads the
    ''' column headers for row i_RownIndex of DtView through CSVColumnData, passes each job to
    ''' ProcessCSVFileData and then refreshes the display.
    ''' </summary>
    Private Sub SaveReadingForSellanexSanand(ByVal DtView As DataView, ByVal i_RownIndex As Integer)

        Dim b_logic As Boolean
        Dim s_ColumnHeaders() As String
        Dim s_lcl_AlarmSetting As String
        Dim b_Colheader As Boolean
        Dim l_StartIndex, l_StopIndex As Short
        Dim ab_JobMapp() As Short
        Dim l_JobParamLen As Short
        Dim l_CntMapp As Short
        Dim l_CntJobParam As Short
        Dim l_CntDisp As Short
        Dim b_Saved As Boolean
        Dim s_lclBatch, s_lclcolor, s_lclSampleNo As String
        Dim s_lclParaName As String
        Dim sglPreviousdata As Single
        Dim s_StaticSize, s_lcl_TuyereNo, s_lcl_FaceNumber, s_lcl_FaceSide, s_lcl_HeatNo, s_lclSizeClass As String
        Dim s_ActivityDate, dbl_lclDensity As String

        Dim rsTempJobParameters_lcl As DataSet
        Dim bGetC As Boolean
        Dim strFormatedTime As String
        Dim Newdate As Date
        Dim s_lcl_ShiftName, s_lcl_Parameter, S_lcl_DefectType As String
        Dim l_lclJobIndex As Integer

        Dim s_lcl_Text As String
        Dim i As Short
        Dim s_datecol As String
        Dim bLastAccessDay As Boolean
        Dim CFromIndex, CToIndex, l_lcltempCnt, l_lclNewColCnt, l_lclPrvColCnt As Short
        Dim rsJobParameters_lcl As DataSet


        l_lclJobIndex = 0
        bLastAccessDay = False

        ' l_StopIndex and l_JobParamLen are fresh locals that are both 0 here, so the file-status
        ' label and progress bar are always shown.
        If (l_StopIndex = 0 Or l_JobParamLen = l_StopIndex) Then

            Me.lblFileStatus.Visible = True
            Me.PBarFileStatus.Visible = True
        End If

        l_StopIndex = l_StopIndex + 1
        ReDim ab_JobMapp(0)
        l_CntMapp = 0

        For l_CntJobParam = 0 To i_lcljobCount - 1
            b_logic = False
            ' Mapping runs only for the Sellanex Sanand, Mirabex MySQL or Telrevex sources. With
            ' none of them set, bLastAccessDay stays False, no headers are read and nothing is
            ' displayed.
            If g_SELLANEXSanand Or g_MirabexMySQL = True Or g_Telrevex Then b_logic = True
            If (b_logic = True) Then

                bLastAccessDay = True
                l_JobParamLen = UBound(j_lclJobs(l_CntJobParam).JobPrameters)
                ' The first job sizes the array to l_JobParamLen slots, and each later job extends
                ' it by its own length. For job lengths 3 and 2, ReDim(2) gives 3 slots and ReDim
                ' Preserve(4) gives 5.
                If (UBound(ab_JobMapp) >= 0) And (l_CntMapp <> 0) Then
                    ReDim Preserve ab_JobMapp(UBound(ab_JobMapp) + l_JobParamLen)

                Else
                    ReDim ab_JobMapp(l_JobParamLen - 1)
                End If

                For l_CntDisp = 0 To l_JobParamLen - 1

                    ' A sequence number that is already present is not stored again. Its slot
                    ' keeps the value 0.
                    For l_lcltempCnt = 0 To UBound(ab_JobMapp)

                        If ab_JobMapp(l_lcltempCnt) = j_lclJobs(l_CntJobParam).JobPrameters(l_CntDisp).i_MappedSeqNo Then
                            b_Saved = True
                            Exit For
                        End If
                    Next
                    If b_Saved = False Then

                        ab_JobMapp(l_CntMapp) = j_lclJobs(l_CntJobParam).JobPrameters(l_CntDisp).i_MappedSeqNo
                    End If
                    b_Saved = False
                    ' The counter advances for every parameter, duplicates included, so each job's
                    ' slots stay in job order.
                    l_CntMapp = l_CntMapp + 1
                Next l_CntDisp
                l_StartIndex = l_CntJobParam
            End If
        Next

        If (bLastAccessDay = True) Then
            s_ColumnHeaders = CSVColumnData(ab_JobMapp, "", DtView, i_RownIndex, "")

        End If

        For l_CntJobParam = 0 To i_lcljobCount - 1

            l_JobParamLen = UBound(j_lclJobs(l_CntJobParam).JobPrameters)

            ' Every job receives the same merged mapping and header array.
            Call ProcessCSVFileData(l_CntJobParam, l_JobParamLen, "", ab_JobMapp, "", s_ColumnHeaders)
            ' Telrevex by parameter name: that one call finds the row's parameter among all jobs.
            If g_Telrevex And Not g_TelrevexVertical Then Exit For

        Next


        ' In Excel SCL mode, a batch number equal to resource 3985 is logged as a blank component
        ' number.
        If g_ExcelSCL = True And Trim(s_lclCSVBatchNo) = objLanguage.GetResString(3985) Then

            WriteLogFilesInLogFolder("Component Number is blank in the file " & "", "")
        End If
        ' The engine CSV source clears the batch number after processing.
        If g_SellanexEngineCSVFile = True Then
            s_lclCSVBatchNo = ""
        End If
        s_ActivityDate = VB6.Format(Now.Date, "MMM") & VB6.Format(Now.Date, "yyyy")
        If bLastAccessDay = True Then
            DisplaySampleOrReading()
        End If
    End Sub


    Private Sub UpdateScanDataTable(ByVal s_TableName As String, ByVal s_Date As String)

        Dim strsql As String
        Dim s_Time As String
        Dim sScanTime As String
        Try

            ' Only the Sellanex Sanand source rebuilds the time as in
            ' GetDataFromTableSellanexSanandDb. Other sources store s_Date as passed.
            If g_SELLANEXSanand = True Then
                s_Time = VB6.Format(s_Date, "hh:mm:ss AM/PM")
                s_Time = Replace(s_Time, ".", ":")

                s_Date = ModCommon.ChangeDateFormat(DateValue(s_Date))
                sScanTime = Replace(s_Date, "'", "") & " " & s_Time
            Else
                sScanTime = s_Date
            End If

            ' Updates the row for this table name only. If no row matches, the UPDATE changes
            ' nothing and no row is added. Quotes in both values are doubled.
            strsql = "Update ScanTableData Set LastScantime = '" & Replace(sScanTime, "'", "''") & "'"
            strsql = strsql & " Where TableNames = '" & Replace(s_TableName, "'", "''") & "'"

            ModCommon.ExecuteNonQueryForDML(strsql)


        Catch ex As Exception
            ModCommon.DisplayError(Err.Number, Err.Description)
        End Try

    End Sub

End Class
