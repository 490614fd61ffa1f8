' Grid events and the timed data fetch for the readings form, with state shared through form-level
' fields. DisplaySampleOrReading walks the grid rows. For each row it calls CheckCpCpkOrPpPpk,
' which writes the JobParameter inspection flag into s_lclCentPercentInsp, and then
' SampleOrReading, which reads that flag to choose between a reading count and a maximum sample
' number. So the flag must be cleared and checked before each SampleOrReading call. Grid handlers
' block sorting and editing and show machine or spec-limit tooltips. The timer tick picks a reader
' from global source flags and minutes since d_lclFetchTime, and keeps the timer and Close button
' disabled while a read runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.Odbc
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
#Region "Entity List"

#End Region
#Region "Variable Declaration"

#End Region


    '*******************************************************************************
    'Purpose        : This Function is used to Display the Sample Nos Or Rading Nos
    '                 For The SCL And Manual SPC Jobs In The Sample Or Reading Column
    'Parameter      : None
    'Returns        : None
    '*******************************************************************************
    Private Sub DisplaySampleOrReading()

        ' An error in any row stops the loop, so later rows keep their old SampleNo and the header
        ' is left unchanged.
        On Error GoTo ErrHandler

        Dim ctr As Short
        Dim i As Short = 0
        Dim i_JobIndex As Short = 0
        Dim s_ParamCode As String = 0
        Dim i_ParaIndex As Short = 0

        ' Rows are read from 1 to RowCount; with an empty grid the loop body never runs.
        For ctr = 1 To grdReadings.RowCount

            ' The hidden JobIndex and ParaIndex columns index into j_lclJobs and its JobPrameters
            ' array to find the parameter code for the row.
            i_JobIndex = CShort(grdReadings.get_CellValue(CInt(ctr), "JobIndex"))

            i_ParaIndex = CShort(grdReadings.get_CellValue(CInt(ctr), "ParaIndex"))

            s_ParamCode = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).s_Code

            ' Cleared for each row because CheckCpCpkOrPpPpk leaves the field untouched when no
            ' JobParameter row matches. Without this, a previous row's "Y" or "N" would carry
            ' over. With "", SampleOrReading takes neither branch and returns Nothing.
            s_lclCentPercentInsp = ""

            'To Chek If It Is Cpk Job Or Ppk Job
            CheckCpCpkOrPpPpk(CInt(grdReadings.get_CellValue(CInt(ctr), "JobserialNos")), s_ParamCode)

            'To Display Sample Or Reading Nos
            grdReadings.set_CellValue(CInt(ctr), "SampleNo", SampleOrReading(CInt(grdReadings.get_CellValue(CInt(ctr), "JobserialNos")), s_ParamCode, s_lclCentPercentInsp))

            ' i counts the rows flagged as hundred percent inspection.
            If (s_lclCentPercentInsp = "Y") Then
                i = (CShort(i + 1))
            End If

        Next

        ' The header text is replaced only when every row is flagged "Y". For example, 3 rows all
        ' "Y" give i = 3 = RowCount. An empty grid also matches, since 0 = 0.
        If i = grdReadings.RowCount Then grdReadings.set_ColHeaderText("SampleNo", objLanguage.GetResString(2848))

        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
    '****************************************************************************************
    'Purpose           : This Function Will Return The Max. No Of Jobs
    'Parameter         : Output Parameter Max No Of Jobs
    'Returns           : None
    '****************************************************************************************
    Private Function MaxJobReading(ByRef l_JobSrlNo As Integer, ByRef s_ParameterCode As String, ByRef l_SampleNo As Integer) As Integer

        ' Returns the highest non-homogenized SampleNo at or above l_SampleNo for the job and
        ' parameter. An error before the assignment below leaves the result at 0.
        On Error GoTo ErrHandler

        Dim rsJobReading As DataSet
        Dim i_SampleNo As Integer
        Dim s_Sql As String = ""

        i_SampleNo = 0

        ' Rows are sorted descending so that the first row holds the largest SampleNo.
        s_Sql = "Select (JR.SampleNo) from JobReading JR where  JR.JobSerialNo = " & l_JobSrlNo & ""

        'Build Dynamic Sql For Getting The Maximun Sample Number
        s_Sql = s_Sql & " and  JR.PartParaCode = '" & Replace(Trim(s_ParameterCode), "'", "''") & "' And Jr.SampleNo >= " & l_SampleNo & ""

        ' Readings with HomogenizationInd set to anything other than null or 'N' are ignored.
        s_Sql = s_Sql & " and (JR.HomogenizationInd Is Null Or JR.HomogenizationInd='N') Order By JR.SampleNo Desc"

        'Create A Dynamic Resultset
        rsJobReading = DataSetReturn(s_Sql)

        ' With l_SampleNo = 5 and stored samples 9, 7 and 5, the first row gives 9. With no
        ' matching rows, 5 is returned unchanged. A null or empty first value gives 1.
        If rsJobReading.Tables(0).Rows.Count > 0 Then

            If IsDBNull(rsJobReading.Tables(0).Rows(0).Item(0)) Or rsJobReading.Tables(0).Rows(0).Item(0).ToString() = "" Then
                i_SampleNo = 1
            Else
                ' Option Strict Off lets the string convert implicitly to Integer.
                i_SampleNo = rsJobReading.Tables(0).Rows(0).Item(0).ToString()
            End If

        Else
            i_SampleNo = l_SampleNo
        End If
        'Assign The Return Value
        MaxJobReading = CInt(i_SampleNo)

        'Clean The Recordset Object
        rsJobReading.Dispose()

        Exit Function

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

        Exit Function
    End Function
    '*******************************************************************************
    'Purpose        : This Function is used to Check if the Job Is Cpk Or Ppk Job
    'Parameter      : Input Parameter Job Serial No And Paramerer Code
    'Returns        : None
    '*******************************************************************************
    Private Sub CheckCpCpkOrPpPpk(ByRef i_JobSerialNo As Integer, ByRef s_ParameterName As String)

        ' The result is not returned. It is stored in the form field s_lclCentPercentInsp, and
        ' only when a JobParameter row exists.
        On Error GoTo ErrHandler

        Dim rsJob As DataSet
        Dim s_Sql As String = ""

        ' Apostrophes in the parameter code are doubled so the SQL literal stays intact.
        s_Sql = "Select CentPercentInspInd from JobParameter where jobserialno=" & i_JobSerialNo & " and PartParaCode='" & Replace(s_ParameterName, "'", "''") & "'"

        rsJob = DataSetReturn(s_Sql)

        If rsJob.Tables(0).Rows.Count > 0 Then
            s_lclCentPercentInsp = rsJob.Tables(0).Rows(0).Item("CentPercentInspInd").ToString()
        End If

        rsJob.Dispose()

        s_Sql = ""

        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
    '*******************************************************************************
    'Purpose        : This Function is used to Display the Sample Number Or 
    '                 Reading Number On The Grid Based On The Job Type
    'Parameter      : Input(J_SRNo,Prd_Param_Code) And Output(Smpl_No/Rdng_No)
    'Returns        : None
    '*******************************************************************************
    Private Function SampleOrReading(ByRef i_JobSerialNo As Integer, ByRef s_PartParaCode As String, ByRef s_CentPercentInsp As String)

        ' The return type is implicitly Object. A "Y" flag gives the number of JobReading rows,
        ' "N" gives the maximum SampleNo, and any other value returns Nothing with rs left as
        ' Nothing.
        On Error GoTo ErrHandler

        Dim da As OdbcDataAdapter
        Dim s_Sql As String
        Dim rs As DataSet

        Dim cmdHistory As OdbcCommand
        Dim prmHistory As OdbcParameter
        Dim prmIdentity As OdbcParameter
        Dim pParaId As OdbcParameter

        'Create A Dynamic Resultset
        If s_CentPercentInsp = "Y" Then

            ' The SQL Server back end uses stored procedures with the job serial, parameter code
            ' and a History input of 0. Other back ends run inline SQL against JobReading.
            If gblBackEnd = "SQLSERVER" Then

                cmdHistory = New OdbcCommand("{call spSampleOrReadingCount(?,?,?)}", Cnn)
                cmdHistory.CommandType = CommandType.StoredProcedure

                prmIdentity = New OdbcParameter("@JobSrNo", Odbc.OdbcType.Double)
                prmIdentity.Value = i_JobSerialNo
                prmIdentity.Direction = ParameterDirection.Input
                cmdHistory.Parameters.Add(prmIdentity)

                pParaId = New OdbcParameter("@PartParaCode", Odbc.OdbcType.VarChar)
                pParaId.Value = s_PartParaCode
                pParaId.Direction = ParameterDirection.Input
                cmdHistory.Parameters.Add(pParaId)

                prmHistory = New OdbcParameter("@History", Odbc.OdbcType.Int)
                prmHistory.Value = 0
                prmHistory.Direction = ParameterDirection.Input
                cmdHistory.Parameters.Add(prmHistory)

                ' The procedure runs here and runs again through da.Fill below; only the Fill
                ' result is read.
                cmdHistory.ExecuteNonQuery()

                da = New OdbcDataAdapter(cmdHistory)

                rs = New DataSet
                rs.Clear()

                da.Fill(rs)
            Else

                ' The count comes back as a string. For example, 12 readings give "12".
                s_Sql = "Select count(*) as ReadingCount from JobReading JR where JR.JobSerialno=" & i_JobSerialNo & " and  JR.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "'"

                rs = DataSetReturn(s_Sql)

            End If

            If rs.Tables(0).Rows.Count > 0 Then
                SampleOrReading = rs.Tables(0).Rows(0).Item(0).ToString()
            End If

        ElseIf s_CentPercentInsp = "N" Then

            If gblBackEnd = "SQLSERVER" Then

                cmdHistory = New OdbcCommand("{call spSampleOrReadingMax(?,?,?)}", Cnn)
                cmdHistory.CommandType = CommandType.StoredProcedure

                prmIdentity = New OdbcParameter("@JobSrNo", Odbc.OdbcType.Double)
                prmIdentity.Value = i_JobSerialNo
                prmIdentity.Direction = ParameterDirection.Input
                cmdHistory.Parameters.Add(prmIdentity)

                pParaId = New OdbcParameter("@PartParaCode", Odbc.OdbcType.VarChar)
                pParaId.Value = s_PartParaCode
                pParaId.Direction = ParameterDirection.Input
                cmdHistory.Parameters.Add(pParaId)

                prmHistory = New OdbcParameter("@History", Odbc.OdbcType.Int)
                prmHistory.Value = 0
                prmHistory.Direction = ParameterDirection.Input
                cmdHistory.Parameters.Add(prmHistory)

                cmdHistory.ExecuteNonQuery()

                da = New OdbcDataAdapter(cmdHistory)

                rs = New DataSet
                rs.Clear()

                da.Fill(rs)

                ' In the SQL Server path a null maximum is skipped here, but the check after the
                ' If block reassigns the value anyway.
                If rs.Tables(0).Rows.Count > 0 Then
                    If Not IsDBNull(rs.Tables(0).Rows(0).Item(0)) Then
                        SampleOrReading = rs.Tables(0).Rows(0).Item(0)
                    End If
                End If

            Else
                s_Sql = "Select Max(SampleNo) as MaxSampleNo from JobReading JR where JR.JobSerialno=" & i_JobSerialNo & " and  JR.PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "'"
                rs = DataSetReturn(s_Sql)
            End If

            ' This runs for both back ends. A null MAX, meaning no readings exist, becomes an
            ' empty string through DBNull's ToString.
            If rs.Tables(0).Rows.Count > 0 Then
                SampleOrReading = rs.Tables(0).Rows(0).Item(0).ToString()
            End If

        End If

        ' rs is Nothing when the flag was neither "Y" nor "N", so the guard avoids disposing a
        ' null reference.
        If rs IsNot Nothing Then rs.Dispose()

        Exit Function

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

        Exit Function
    End Function
    '****************************************************************************************
    'Purpose           : This Sub Will Protect Sorting Of Grid On 
    'Parameter         : ColumnName As String
    '****************************************************************************************
    Private Sub grdReadings_ColHeaderClick(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_ColHeaderClickEvent) Handles grdReadings.ColHeaderClick

        On Error GoTo ErrHandler

        'Protects User From Sorting The Grid
        eventArgs.bDoDefault = False

        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
    '****************************************************************************************
    'Purpose           : This Sub Will Display A Machine Tooltip On Mouse Moment On The Grid
    'Parameter         : None
    '****************************************************************************************
    Private Sub grdReadings_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_MouseMoveEvent) Handles grdReadings.MouseMoveEvent

        On Error GoTo ErrHandler

        Dim l_RowNo, l_ColNo As Integer
        Dim ssql As String = ""
        Dim s_Param As String = ""
        Dim s_MachCode As String = ""
        Dim s_ToolTip As String = ""

        Dim l_JobNo As Integer = 0
        Dim d_lcl_LSL As Double = 0
        Dim d_lcl_USL As Double = 0
        Dim rsMInPutPara As DataSet

        ' CellFromPoint fills l_RowNo and l_ColNo through ByRef outputs. Only positive row numbers
        ' on column 2 or 5 produce a tooltip; anything else clears it.
        grdReadings.CellFromPoint(CInt(eventArgs.x), CInt(eventArgs.y), l_RowNo, l_ColNo)

        If l_ColNo = 2 And l_RowNo > 0 Then

            ' Column 2 holds the machine code, and MachineDesc turns it into the tooltip text.
            s_MachCode = CStr(grdReadings.get_CellValue(l_RowNo, 2))

            s_ToolTip = MachineDesc(s_MachCode)

            ToolTip1.SetToolTip(grdReadings, s_ToolTip)

        ElseIf l_ColNo = 5 And l_RowNo > 0 Then

            ' This path queries the database on each mouse-move event over column 5.
            l_JobNo = CInt(grdReadings.get_CellValue(l_RowNo, "JobserialNos"))

            ' RetrieveParameter converts the grid's Parameter text into the code used in
            ' JobParameter.
            s_Param = RetrieveParameter(grdReadings.get_CellValue(l_RowNo, "Parameter"))

            ' Only variable-type parameters (PartParaType 'V') have limits shown. An attribute
            ' parameter returns no row and leaves the previous tooltip in place.
            ssql = "Select USLValue, LSLValue from JobParameter where jobserialno=" & l_JobNo & " and PartParaCode='" & Replace(s_Param, "'", "''") & "' and PartParaType = 'V'"

            rsMInPutPara = DataSetReturn(ssql)

            If rsMInPutPara.Tables(0).Rows.Count > 0 Then

                ' FormatNumber keeps four decimals before the value is stored as Double. For
                ' example, "10.12344" becomes 10.1234.
                d_lcl_LSL = FormatNumber(rsMInPutPara.Tables(0).Rows(0).Item("LSLvalue").ToString(), 4)

                d_lcl_USL = FormatNumber(rsMInPutPara.Tables(0).Rows(0).Item("USLValue").ToString(), 4)

                ToolTip1.SetToolTip(grdReadings, objLanguage.GetResString(2937) & "  " & d_lcl_LSL & "   " & objLanguage.GetResString(3122) & "  " & d_lcl_USL)
            End If

            rsMInPutPara.Dispose()

        Else
            ToolTip1.SetToolTip(grdReadings, "")
        End If

        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, Me.Name, "grdReadings_MouseMove()")

    End Sub
    '****************************************************************************************
    'Purpose           : This SHUOLD NOT TO ALLOW EDIT MODE ON GRID
    'Parameter         : Column Events
    '****************************************************************************************
    Private Sub grdReadings_RequestEditEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_RequestEditEvent) Handles grdReadings.RequestEditEvent

        On Error GoTo ErrHandler

        ' Setting bCancel stops the grid from entering edit mode for any cell.
        eventArgs.bCancel = True

        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub
    '****************************************************************************************
    'Purpose           : This Sub Will Execute At Every Tick Of The Timer Based On 
    '                    The Data Fetch Frequency.
    'Parameter         : None
    '****************************************************************************************
    Private Sub tmrSFrequency_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrSFrequency.Tick

        On Error GoTo ErrHandler

        ' Unless the Excel SCL mode is on, the share path array is cut to a single element. That
        ' ensures index 0 exists for the folder check in the common-file branch.
        If g_ExcelSCL = False Then

            ReDim Preserve s_lclShareFolderPath(0)

        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Heat treatment reads run on the first pass (b_lclFormLoad) or once the minutes since
        ' d_lclFetchTime reach i_lclRequestTime. For example, with a request time of 10, a last
        ' fetch at 09:00 and a tick at 09:10, 10 >= 10, so the read runs.
        If g_HeatTreatment Then

            If DateDiff(DateInterval.Minute, d_lclFetchTime, VB.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) >= i_lclRequestTime Or b_lclFormLoad Then

                'Parameter in tmrBlink.Enabled .it is a means of Blink Timmer
                tmrBlink.Enabled = False

                'Parameter in Label usd to make blink Lable invisible 
                lblServer.Visible = False

                'InitialsiIng The no. of days to zero before connecting to mysql as number of days here denotes no. of days for each parameter to check whether new reading has come into the HT Database
                i_lclTotalNoOfDay = 0

                'Parameter in tmrSFrequency.Enabled .it is a means of Toggling between Sampling Frequency.
                tmrSFrequency.Enabled = False


                ' Close and Furnace Stop stay disabled during ReadHTData so neither can act in the
                ' middle of a read.
                cmdClose.Enabled = False

                cmdFurnaceStop.Enabled = False

                'for reading new data for Every furnace
                ReadHTData()

                'after reading Data for Every furnace Fromload is make false indicates data read after one loop cycle
                'bformload.vb=False Means Not Data read at first time


                If b_lclFormLoad = True Then
                    b_lclFormLoad = False
                End If

                ' The timer is restarted only when no stop was requested. After a stop,
                ' b_lclFormLoad is set back to True so the next start is treated as a first pass,
                ' and Scan is re-enabled.
                cmdClose.Enabled = True

                'after  stopping button the B_lclstopdumpingb_lclStopDumping variable will be Ture otherswise False
                If b_lclStopDumping Then

                    'stoping the Automatic Sampling 
                    tmrSFrequency.Enabled = False

                    'this variys for stop dumping...After stopping Data Dumping it iws keep True.
                    b_lclStopDumping = False

                    'stopping the automatic sampling process
                    b_lclFormLoad = True

                    cmdScan.Enabled = True

                Else

                    'start the automatic frequency
                    tmrSFrequency.Enabled = True

                End If

                cmdFurnaceStop.Enabled = True

            End If

        Else

            ' The common CSV file is read only in automatic mode and only when no other source
            ' (Sanand, MySQL, Telrevex, OPC, WhirlPool) is selected.
            If d_lclFetchTime <> "01/01/01" And g_SellanexCommonFile = True And b_lclAutomatic = True And g_SELLANEXSanand = False And g_MirabexMySQL = False And g_Telrevex = False And g_OPCServer = False And g_WhirlPool = False Then

                ' The common file is read only when the fetch interval has elapsed and either a
                ' CSV folder or the first share folder is set. d_lclFetchTime is taken after the
                ' read, so the next interval is measured from when the read finishes.
                If DateDiff(DateInterval.Minute, d_lclFetchTime, VB.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) >= i_lclDataFetchFreq And (s_lclCSVFolderPath <> "" Or s_lclShareFolderPath(0) <> "") Then

                    tmrSFrequency.Enabled = False

                    cmdClose.Enabled = False

                    ReadSellanexCSVFile()

                    cmdClose.Enabled = True

                    d_lclFetchTime = Now

                    ' The timer resumes only when the read reports the file as dumped; otherwise
                    ' automatic fetching stays stopped.
                    If b_lclCSVFileDumped Then

                        tmrSFrequency.Enabled = True

                    End If

                End If

            ElseIf g_SELLANEXSanand Or g_MirabexMySQL Or g_Telrevex Or g_WhirlPool Then

                ' Not (minutes < frequency) is the same as minutes >= frequency. With a frequency
                ' of 5, a 4-minute gap skips the read and a 5-minute gap runs it.
                If Not (DateDiff(DateInterval.Minute, d_lclFetchTime, VB.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < i_lclDataFetchFreq) Then

                    d_lclProcessStartTime = Date.Now()
                    ' A separator line is logged first, then the end time and the duration, so
                    ' each cycle appears as a block in the ProcessTime log.
                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", "********************************************")

                    tmrSFrequency.Enabled = False

                    cmdClose.Enabled = False

                    ReadSellanexCSVFile()

                    cmdClose.Enabled = True

                    ' Whatever ReadSellanexCSVFile did to the timer, it is disabled here and
                    ' re-enabled unconditionally below.
                    tmrSFrequency.Enabled = False

                    d_lclFetchTime = Now()

                    d_lclProcessEndTime = Date.Now()
                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.GetResString(4248) & d_lclProcessEndTime)

                    ' The addition binds before the string concatenation, so the logged figure is
                    ' the elapsed seconds plus one. For example, a start at 10:00:00 and an end at
                    ' 10:00:02 log "3 Sec.".
                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.GetResString(4247) & DateDiff("S", d_lclProcessStartTime, d_lclProcessEndTime) + 1 & " Sec.")
                    tmrSFrequency.Enabled = True

                    ' Scan stays disabled after an automatic cycle from these sources.
                    cmdScan.Enabled = False

                End If

            ElseIf g_MirabexPFocus Then

                ' The ElseIf order makes this branch run only when none of the earlier source
                ' flags are set, though it uses the same reader and logging as the branch above.
                If Not (DateDiff(DateInterval.Minute, d_lclFetchTime, VB.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < i_lclDataFetchFreq) Then

                    d_lclProcessStartTime = Date.Now()
                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", "********************************************")

                    tmrSFrequency.Enabled = False

                    cmdClose.Enabled = False

                    ReadSellanexCSVFile()

                    cmdClose.Enabled = True

                    d_lclFetchTime = Now()

                    d_lclProcessEndTime = Date.Now()
                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.GetResString(4248) & d_lclProcessEndTime)

                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.GetResString(4247) & DateDiff("S", d_lclProcessStartTime, d_lclProcessEndTime) + 1 & " Sec.")
                    tmrSFrequency.Enabled = True

                    cmdScan.Enabled = False

                End If

            ElseIf g_OPCServer Then

                ' The OPC source is reached only when all earlier flags are false, and it reads
                ' through ReadDataFromOPCServer instead of the CSV reader.
                If Not (DateDiff(DateInterval.Minute, d_lclFetchTime, VB.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < i_lclDataFetchFreq) Then

                    d_lclProcessStartTime = Date.Now()
                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", "********************************************")

                    tmrSFrequency.Enabled = False

                    cmdClose.Enabled = False

                    ReadDataFromOPCServer()

                    cmdClose.Enabled = True

                    d_lclFetchTime = Now()

                    d_lclProcessEndTime = Date.Now()
                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.GetResString(4248) & d_lclProcessEndTime)

                    WritrProcessTime(Application.StartupPath.ToString(), "ProcessTime", objLanguage.GetResString(4247) & DateDiff("S", d_lclProcessStartTime, d_lclProcessEndTime) + 1 & " Sec.")
                    tmrSFrequency.Enabled = True

                    cmdScan.Enabled = False

                End If

            End If

        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow

        ' A termination request is honoured only after the current tick's read has finished.
        If b_lclTerminate Then
            Me.Close()
        End If

        ' CheckSampleFrequency runs when b_lclAutomatic and g_CriticalParaMonitor are equal,
        ' whether both are True or both are False.
        If b_lclAutomatic = g_CriticalParaMonitor Then
            CheckSampleFrequency()
        Else
            Exit Sub
        End If

        Exit Sub

ErrHandler:
        ' Close is always restored after an error. The timer is restarted only if
        ' b_lclCSVFileDumped is set, so an error in a branch that disabled the timer can leave
        ' automatic fetching off.
        cmdClose.Enabled = True
        If b_lclCSVFileDumped Then

            tmrSFrequency.Enabled = True

        End If

        DisplayError(Err.Number, Err.Description, "", "")

    End Sub

End Class
