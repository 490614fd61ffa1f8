Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.Odbc
Imports System.IO
''' <summary>
''' Globals, mode flags, job structures, connections and helpers shared by every form and class.
''' The mode flags come from the program's settings (GetMultiSingleMode1) before any connection
''' opens.
''' </summary>
Module ModCommon

#Region "Mode flags and globals"
    ''' <summary>
    ''' Every mode flag starts False and is only ever set to True by GetMultiSingleMode1. Calling it
    ''' again therefore adds flags but never clears one that is already on.
    ''' </summary>
    Public g_SellanexCommonFile As Boolean
    Public g_SellanexCsvFile As Boolean
    Public g_SellanexEngineCSVFile As Boolean
    Public g_ExcelSCL As Boolean
    Public g_HeatTreatment As Boolean
    Public g_SELLANEXSanand As Boolean
    Public g_SELLANEXLorrevel As Boolean
    Public g_MirabexMySQL As Boolean
    Public g_MirabexPFocus As Boolean
    Public g_MirabexTrend As Boolean
    Public g_MirabexCompressorAssembly As Boolean
    Public g_Telrevex As Boolean
    Public g_TelrevexVertical As Boolean
    Public g_OPCServer As Boolean
    Public g_WhirlPool As Boolean
    Public g_Jalrozo As Boolean
    Public g_Ofm As Boolean
    Public g_CpCpk As Boolean
    Public g_CalCtrlLimit As Boolean
    Public g_IsLimit As Boolean
    Public g_Zendator As Boolean
    Public g_IsSolbetix As Boolean
    Public g_IsDravorio As Boolean
    Public g_WindowsUser As Boolean
    Public g_LGNetwork As Boolean
    Public g_CriticalParaMonitor As Boolean
    Public g_ValdenexSingapore As Boolean
    Public g_TELTAREL As Boolean
    Public g_TELTARELValtatix As Boolean
    Public g_Omron As Boolean
    Public g_LastMonthDataFlag As Boolean

    ''' <summary>
    ''' GetMultiSingleMode1 overwrites this with the machine name followed directly by the user
    ''' name.
    ''' </summary>
    Public g_StationplusUser As String = ""
    Public g_PartCode As String = ""
    Public g_WoJobCombine As String = ""
    ''' <summary>
    ''' This is only the starting value. GetMultiSingleMode1 replaces it with the current culture's
    ''' decimal separator, so it can become "," on a station with a comma culture.
    ''' </summary>
    Public g_DecimalSep As String = "."
    Public g_ScreenActiveForm As String = ""
    Public g_FromSample As Integer
    Public g_ToSample As Integer
    Public g_MonthForcalCulation As String = ""
    Public g_YearForcalCulation As String = ""
    Public g_MonthsForCntrlLimitCal As Integer
    Public g_MonthsForCpkCalculation As Integer
    Public g_MonthYearForCntrlLmtCal As String = ""
    Public g_MonthYearForCpkCal As String = ""

    ''' <summary>
    ''' CheckConnectionSetting replaces this with the upper-cased BackEnd setting. ChangeDateFormat
    ''' treats "ACCESS" and "ORACLE" specially; every other value, this default included, gets
    ''' quoted ISO-style literals.
    ''' </summary>
    Public gblBackEnd As String = "SQLSERVER"
    Public gblServer As String = ""
    Public gblServerName As String = ""
    Public gblCompanyName As String = ""
    Public gblLocalHostName As String = ""
    Public gblHostnameWinHandle As String = ""
    Public gblLoggedInUser As String = ""
    Public gblDatePreSuffix As String = "'"
    Public gblActiveForm As String = ""
    Public gblChartType As String = ""
    Public gblFromDates As Date
    Public gblToDates As Date
    Public gblMirabexMySQLTablName As String = ""
    ''' <summary>
    ''' These sequence and column numbers are copied unchanged from the Plant* settings by
    ''' GetMultiSingleMode1. Nothing in this module checks their range.
    ''' </summary>
    Public gblMirabexMySQLPartSeq As Integer
    Public gblMirabexMySQLProcessSeq As Integer
    Public gblMirabexMySQLDateSeq As Integer
    Public gblMirabexMySQLTimeSeq As Integer
    Public gblMirabexMySQLComponentSeq As Integer
    Public gblVeldalixMappedParameterCol As Integer
    Public gblVeldalixMappedReadingCol As Integer
    ''' <summary>
    ''' Both filter-day values are loaded from the same PlantDaysForFilter setting, so they always
    ''' start out equal.
    ''' </summary>
    Public s_SELLANEXSanandDaysForFilter As Integer
    Public s_SELLANEXLorrevelDaysForFilter As Integer

    ''' <summary>Degrees, minutes and seconds text left by ConvertDecToAngle.</summary>
    Public S_ConvertDegree As String = ""
    Public objExcelApp As Object
    Public objLanguage As New LanguageText

    ''' <summary>The main database, for ADO recordsets and for ADO.NET.</summary>
    Public db As ADODB.Connection
    ''' <summary>
    ''' This is opened by DBADONetConnection with the same string as db. DataSetReturn,
    ''' ExecuteNonQueryForDML, ExecuteReaderSelect and CalNUpdateControlLimit all run on it, so that
    ''' function must have succeeded before any of them is called.
    ''' </summary>
    Public Cnn As OdbcConnection
    ''' <summary>The plant database of the SELLANEX Sanand, Mirabex MySQL and Telrevex modes.</summary>
    Public CnnPlant As Common.DbConnection
    ''' <summary>
    ''' This is set only by DBADONetSELLANEXSanandConnection. DataSetReturnSellanexSanand and
    ''' DataSetReturnSellanexLorrevel pass it to FillDataSet to create their adapter, so the plant
    ''' connection must have been opened first.
    ''' </summary>
    Private f_lclPlantProvider As Common.DbProviderFactory

    ''' <summary>Shows a message box and returns its answer; tests put a recorder in its place.</summary>
    Public ShowMessage As Func(Of String, MsgBoxStyle, MsgBoxResult) = Function(s_Text, l_Style) MsgBox(s_Text, l_Style, My.Application.Info.Title)

    ''' <summary>
    ''' Both connection strings stay empty until CheckConnectionSetting runs. The main string is
    ''' handed to both the ODBC connection and the ADO connection, so it must be in a form each of
    ''' them accepts.
    ''' </summary>
    Private s_lclConnection As String = ""
    Private s_lclPlantConnection As String = ""
    ''' <summary>
    ''' This caches the answer of PrevInstance. Nothing means the processes have not yet been
    ''' scanned; after the first call the same answer is returned for the rest of the process's
    ''' life.
    ''' </summary>
    Private b_lclOtherInstance As Boolean?
#End Region

#Region "Types"
    ' Message ids for RaiseErrorsMultiLang; each value is the id of its text in Resources\Language.txt.
    Public Enum PROQMSErrorsMultiLang
        ''' <summary>
        ''' The ids run consecutively from 5001 to 5043. They are looked up as keys of
        ''' objLanguage.Texts, so a value with no matching line in Language.txt shows an empty text.
        ''' </summary>
        AnyOtherError = 5001
        ErrFieldEmpty = 5002
        ErrFormulaeNotDNPattern = 5003
        ErrInProperDataForChiSquareTest = 5004
        ErrInvalidCharacter = 5005
        ErrInvalidvalueFormulae = 5006
        ErrInvalidvalueString = 5007
        ErrMaxlengthStr = 5008
        ErrNegativeValuesNotAllowed = 5009
        ErrNoProbe = 5010
        ErrOnlyIntegerAllowed = 5011
        ErrPrevInstanceMessage = 5012
        ErrUnMatchFieldAndVal = 5013
        ErrZipped = 5014
        MsgBefFurStopDumpedForAllPara = 5015
        MsgBeyondLimits = 5016
        MsgBeyondSpecificationLimits = 5017
        MsgCNoDeleteRec = 5018
        MsgCNotDeleteRecordExistsScreen = 5019
        MsgCNotModifyRecordExistsScreen = 5020
        MsgEnteredFurStartDateAlExist = 5021
        MsgEnteredFurStopDateAlExist = 5022
        MsgExcelError = 5023
        MsgFolderIsNotMappedInShareScreen = 5024
        MsgFurStartDateTimeShdBeGtThan = 5025
        MsgFurStopDateTimeShdBeGtThan = 5026
        MsgGtThanPrevFurStartDateTime = 5027
        MsgGtThanPrevFurStopDateTime = 5028
        MsgMeasurementStartIncomplete = 5029
        MsgNoAccessRights = 5030
        MsgNoJobsForMonitoring = 5031
        MsgnotDeleteTableName = 5032
        MsgNotFoundTrimPCS = 5033
        MsgOnlyNumericVal = 5034
        MsgPlEnsureFolderIsShare = 5035
        MsgReportForVariableParameterNonPreCtrl = 5036
        MsgShareFolderNameShdBeCmm1Cmm2 = 5037
        MsgShareFolderNotFound = 5038
        MsgShdNotBeGtThanCrDate = 5039
        MsgShdNotBeGtThanCrTime = 5040
        MsgStopDataDumping = 5041
        MsgUpdateBestSample = 5042
        MsgZipForPreviousMonth = 5043
    End Enum

    ''' <summary>
    ''' This holds one sample's summary: its number, its date and time as text, and its X-bar, range
    ''' and standard deviation.
    ''' </summary>
    Public Structure SampleData
        Dim l_SampleNo As Integer
        Dim s_SampleDate As String
        Dim s_SampleTime As String
        Dim d_SampleXBar As Double
        Dim d_SampleRange As Double
        Dim d_SampleStdDev As Double
    End Structure

    ''' <summary>
    ''' This is the per-parameter state of a running job: specification and control limits, running
    ''' sums, capability indices and reading arrays. The array fields are Nothing until they are
    ''' sized, so code must ReDim them before indexing.
    ''' </summary>
    Public Structure JobParameters
        Dim s_Code As String
        Dim s_ParameterDesc As String
        Dim s_SerialNo As String
        Dim s_Category As String
        Dim s_Chart As String
        Dim s_OnlineChart As String
        Dim s_Formulae As String
        Dim s_UOM As String
        Dim s_InterFaceCode As String
        Dim s_InstrumentNo As String
        Dim s_InstrumentAddress As String
        Dim s_AckChannelNo As String
        Dim s_100PercentInsp As String
        Dim s_OneSidedInd As String
        Dim s_CalculationMethod As String
        Dim s_RepeateRecalculation As String
        Dim s_DataExistInCntrlRevisionTbl As String
        Dim s_MonthYearForCal As String
        Dim s_MonthYearForCpkCal As String
        Dim s_SampleUnit As String
        Dim i_SampleSize As Integer
        Dim i_SampleFrequency As Integer
        Dim i_ReadingNumber As Integer
        Dim i_ReadingNumberToXBar As Integer
        Dim i_PrecisionInd As Integer
        Dim i_GridRow As Integer
        Dim i_MappedSeqNo As Integer
        Dim i_FromSample As Integer
        Dim i_RefJobSrNo As Integer
        Dim i_CpkPpkLastSamples As Integer
        Dim i_MonthsForCntrLimit As Integer
        Dim i_MonthsForCpk As Integer
        Dim l_SampleNumber As Integer
        Dim l_SampleCount As Integer
        Dim l_HomogenizedSampleCount As Integer
        Dim l_RecalculationSampleNo As Integer
        Dim d_LSLvalue As Double
        Dim d_USLvalue As Double
        Dim d_Nominalvalue As Double
        Dim d_Settingvalue As Double
        Dim d_UCLx As Double
        Dim d_LCLx As Double
        Dim d_UCLr As Double
        Dim d_LCLr As Double
        Dim d_UCLs As Double
        Dim d_LCLs As Double
        Dim d_sdUCLX As Double
        Dim d_sdLCLX As Double
        Dim d_UCLxMedian As Double
        Dim d_LCLxMedian As Double
        Dim d_UCLXMR As Double
        Dim d_LCLXMR As Double
        Dim d_UCLMRValue As Double
        Dim d_LCLMRValue As Double
        Dim d_MRBar As Double
        Dim d_MRBarSum As Double
        Dim d_YellowLSLRangeU As Double
        Dim d_YellowUSLRangeL As Double
        Dim d_XBarSum As Double
        Dim d_XBarSums As Double
        Dim d_RangeSum As Double
        Dim d_SDSum As Double
        Dim d_CurrentXBar As Double
        Dim d_LastReading As String
        Dim d_Variations As Double
        Dim d_QtyFrequecny As Double
        Dim d_CP As Double
        Dim d_Cpk As Double
        Dim d_PP As Double
        Dim d_Ppk As Double
        Dim d_LastCp As Double
        Dim d_LastCpk As Double
        Dim d_LastPp As Double
        Dim d_LastPpk As Double
        Dim v_lclStartTime As Object
        Dim d_arrReadings() As Double
        Dim d_arrMRValue() As Double
        Dim d_arrMedianValue() As Double
        Dim s_ReadingDate() As String
        Dim s_ReadingTime() As String
        Dim i_SampleReadingNoForChart() As Integer
        Dim l_SampleNoForChart() As Integer
        Dim JobSampleData() As SampleData
        ''' <summary>The last readings of the Mirabex trend, "reading|date|time|..." each.</summary>
        Dim Arr_ReadingList As ArrayList
    End Structure

    ''' <summary>
    ''' This is one monitored job: its work order, part, process and machine, with one JobParameters
    ''' entry per measured parameter in JobPrameters.
    ''' </summary>
    Public Structure Jobs
        Dim l_JobSerialNumber As Integer
        Dim s_WorkOrderNumber As String
        Dim s_WorkOrderDate As String
        Dim s_PartCode As String
        Dim s_ProcessCode As String
        Dim s_MachineNo As String
        Dim s_JobStartDate As String
        Dim s_JobStartTime As String
        Dim s_Batchno As String
        Dim s_SingleInstrument As String
        Dim s_SingleSwitch As String
        Dim s_OPCServerUrl As String
        Dim i_lclInitParacount As Integer
        Dim JobPrameters() As JobParameters
    End Structure

    ''' <summary>
    ''' The fields follow the field order of the Win32 LOGFONT structure, with the face name held as
    ''' a .NET String.
    ''' </summary>
    Public Structure LOGFONT
        Dim lfHeight As Integer
        Dim lfWidth As Integer
        Dim lfEscapement As Integer
        Dim lfOrientation As Integer
        Dim lfWeight As Integer
        Dim lfItalic As Byte
        Dim lfUnderline As Byte
        Dim lfStrikeOut As Byte
        Dim lfCharSet As Byte
        Dim lfOutPrecision As Byte
        Dim lfClipPrecision As Byte
        Dim lfQuality As Byte
        Dim lfPitchAndFamily As Byte
        Dim lfFaceName As String
    End Structure

    ''' <summary>
    ''' Each of these three one-field structures wraps a single file name. They are nested as arrays
    ''' inside AllFstFile, ScanFstFile and UnscanFstFile, one outer entry per share folder.
    ''' </summary>
    Public Structure AllTwoFile
        Dim s_AllFile As String
    End Structure
    Public Structure ScanTwoFile
        Dim s_ScanFile As String
    End Structure
    Public Structure UnscanTwoFile
        Dim s_UnscanFile As String
    End Structure
    ''' <summary>All files of one share folder.</summary>
    Public Structure AllFstFile
        Dim s_AllTwoArrayFile() As AllTwoFile
    End Structure
    ''' <summary>Files of one share folder already scanned.</summary>
    Public Structure ScanFstFile
        Dim s_ScanTwoArrayFile() As ScanTwoFile
    End Structure
    ''' <summary>Files of one share folder left unscanned.</summary>
    Public Structure UnscanFstFile
        Dim s_UnscanTwoArrayFile() As UnscanTwoFile
    End Structure

    ''' <summary>The text resources of the program, read from Language.txt.</summary>
    Public Class LanguageText
        ''' <summary>
        ''' Each id maps to a two-element array. Element 0 is the style column of Language.txt,
        ''' which RaiseErrorsMultiLang reads, and element 1 is the text.
        ''' </summary>
        Friend Texts As New Dictionary(Of Integer, String())
        Public Function GetResString(ByVal l_Id As Integer) As String
            ' An unknown id gives an empty string rather than an exception, so callers can
            ' concatenate the result without checking it.
            If Texts.ContainsKey(l_Id) Then Return Texts(l_Id)(1)
            Return ""
        End Function
    End Class
#End Region

#Region "Settings, start and connections"
    ''' <summary>
    ''' Sets the mode flags and the values that go with them from the program's settings. The
    ''' setting Modes names the flags that are on, without their g_ prefix, separated by commas.
    ''' </summary>
    Public Sub GetMultiSingleMode1()
        ' The loop variable is declared outside the For Each and reused for every comma-separated
        ' entry.
        Dim s_lclMode As String
        ' Each entry is trimmed and upper-cased before matching, so " mirabexTrend" turns on
        ' g_MirabexTrend. Unknown names and the single empty entry produced by a blank setting
        ' match no Case and are ignored.
        For Each s_lclMode In Split(My.Settings.Modes, ",")
            Select Case UCase(Trim(s_lclMode))
                Case "SELLANEXCOMMONFILE" : g_SellanexCommonFile = True
                Case "SELLANEXCSVFILE" : g_SellanexCsvFile = True
                Case "SELLANEXENGINECSVFILE" : g_SellanexEngineCSVFile = True
                Case "EXCELSCL" : g_ExcelSCL = True
                Case "HEATTREATMENT" : g_HeatTreatment = True
                Case "SELLANEXSANAND" : g_SELLANEXSanand = True
                Case "SELLANEXLORREVEL" : g_SELLANEXLorrevel = True
                Case "MIRABEXMYSQL" : g_MirabexMySQL = True
                Case "MIRABEXPFOCUS" : g_MirabexPFocus = True
                Case "MIRABEXTREND" : g_MirabexTrend = True
                Case "MIRABEXCOMPRESSORASSEMBLY" : g_MirabexCompressorAssembly = True
                Case "TELREVEX" : g_Telrevex = True
                Case "TELREVEXVERTICAL" : g_TelrevexVertical = True
                Case "OPCSERVER" : g_OPCServer = True
                Case "WHIRLPOOL" : g_WhirlPool = True
                Case "JALROZO" : g_Jalrozo = True
                Case "OFM" : g_Ofm = True
                Case "CPCPK" : g_CpCpk = True
                Case "CALCTRLLIMIT" : g_CalCtrlLimit = True
                Case "ISLIMIT" : g_IsLimit = True
                Case "ZENDATOR" : g_Zendator = True
                Case "ISSOLBETIX" : g_IsSolbetix = True
                Case "ISDRAVORIO" : g_IsDravorio = True
                Case "WINDOWSUSER" : g_WindowsUser = True
                Case "LGNETWORK" : g_LGNetwork = True
                Case "CRITICALPARAMONITOR" : g_CriticalParaMonitor = True
                Case "VALDENEXSINGAPORE" : g_ValdenexSingapore = True
                Case "TELTAREL" : g_TELTAREL = True
                Case "TELTARELVALTATIX" : g_TELTARELValtatix = True
                Case "OMRON" : g_Omron = True
                Case "LASTMONTHDATAFLAG" : g_LastMonthDataFlag = True
            End Select
        Next
        ' Everything below is copied whatever the modes are, so plant-related globals are filled
        ' even when no plant mode is on.
        g_WoJobCombine = My.Settings.WoJobCombine
        gblServer = My.Settings.ServerId
        ' gblServer and gblServerName both take the same ServerId setting.
        gblServerName = My.Settings.ServerId
        gblMirabexMySQLTablName = My.Settings.PlantTableName
        gblMirabexMySQLPartSeq = My.Settings.PlantPartSeq
        gblMirabexMySQLProcessSeq = My.Settings.PlantProcessSeq
        gblMirabexMySQLDateSeq = My.Settings.PlantDateSeq
        gblMirabexMySQLTimeSeq = My.Settings.PlantTimeSeq
        gblMirabexMySQLComponentSeq = My.Settings.PlantComponentSeq
        gblVeldalixMappedParameterCol = My.Settings.PlantParameterCol
        gblVeldalixMappedReadingCol = My.Settings.PlantReadingCol
        s_SELLANEXSanandDaysForFilter = My.Settings.PlantDaysForFilter
        s_SELLANEXLorrevelDaysForFilter = My.Settings.PlantDaysForFilter
        g_DecimalSep = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' The two names are joined with no separator: machine "ST1" and user "op" give "ST1op".
        g_StationplusUser = Environment.MachineName & Environment.UserName
        gblLoggedInUser = Environment.UserName
    End Sub

    ''' <summary>Reads the connection settings: the back end and the two connection strings.</summary>
    Public Sub CheckConnectionSetting()
        ' The value is upper-cased so that a setting written as "Access" or "oracle" still matches
        ' the Select Case in ChangeDateFormat.
        gblBackEnd = UCase(My.Settings.BackEnd)
        s_lclConnection = My.Settings.ConnectionString
        s_lclPlantConnection = My.Settings.PlantConnectionString
    End Sub

    ''' <summary>Opens the main database for ADO.NET (Cnn) and ADO (db); False when it cannot.</summary>
    Public Function DBADONetConnection() As Boolean
        ' Any failure in the two Open calls jumps to ErrHandler. There the error is logged and
        ' shown, and False is returned instead of an exception reaching the caller.
        On Error GoTo ErrHandler
        ' The same string feeds both connections, so one setting drives both the ADO.NET and the
        ' ADO access paths.
        Cnn = New OdbcConnection(s_lclConnection)
        Cnn.Open()
        db = New ADODB.Connection
        db.Open(s_lclConnection)
        Return True
ErrHandler:
        DisplayError(Err.Number, Err.Description, "ModCommon", "DBADONetConnection")
        Return False
    End Function

    ''' <summary>Opens the plant database of the SELLANEX Sanand, Mirabex MySQL and Telrevex modes.</summary>
    Public Function DBADONetSELLANEXSanandConnection() As Boolean
        On Error GoTo ErrHandler
        ' The exact name "MySqlConnector" uses that library's factory directly. Any other name
        ' must be registered with DbProviderFactories; otherwise GetFactory throws and the handler
        ' returns False.
        f_lclPlantProvider = If(My.Settings.PlantProvider = "MySqlConnector", MySqlConnector.MySqlConnectorFactory.Instance, Common.DbProviderFactories.GetFactory(My.Settings.PlantProvider))
        CnnPlant = f_lclPlantProvider.CreateConnection()
        CnnPlant.ConnectionString = s_lclPlantConnection
        CnnPlant.Open()
        Return True
ErrHandler:
        DisplayError(Err.Number, Err.Description, "ModCommon", "DBADONetSELLANEXSanandConnection")
        Return False
    End Function

    ''' <summary>Loads the program's texts from its Language.txt resource (id|style|text).</summary>
    Public Sub Language()
        Dim s_lclLine As String
        Dim s_lclParts() As String
        ' The texts come from a resource embedded in the assembly under "ProRead.Language.txt". If
        ' the name does not match, the stream is Nothing and the StreamReader constructor throws;
        ' this Sub has no handler, so the exception reaches its caller.
        Using r_lclReader As New StreamReader(GetType(ModCommon).Assembly.GetManifestResourceStream("ProRead.Language.txt"))
            Do
                s_lclLine = r_lclReader.ReadLine()
                If s_lclLine Is Nothing Then Exit Do
                ' The limit of 3 keeps any further pipes inside the text: "5012|Critical|a | b"
                ' gives id 5012, style "Critical" and text "a | b". Lines with fewer than three
                ' fields or a non-numeric id are skipped, and a repeated id overwrites the earlier
                ' one.
                s_lclParts = Split(s_lclLine, "|", 3)
                If UBound(s_lclParts) = 2 AndAlso IsNumeric(s_lclParts(0)) Then
                    objLanguage.Texts(CInt(s_lclParts(0))) = New String() {s_lclParts(1), s_lclParts(2)}
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' This is libc readlink, declared for the Linux /proc lookup in PrevInstance. It fills the
    ''' buffer with the link target without a terminating null and returns the byte count, or -1 on
    ''' failure.
    ''' </summary>
    Private Declare Function readlink Lib "libc" (ByVal s_Path As String, ByVal b_Buffer() As Byte, ByVal l_Size As Integer) As Integer

    ''' <summary>
    ''' True when another copy of this program file runs. Under Mono a copy names itself after its
    ''' program but other copies are named after Mono, so there another process of the same Mono
    ''' must have this program's file on its command line (a relative path taken against its
    ''' working directory).
    ''' </summary>
    Public Function PrevInstance() As Boolean
        ' The result is compared against this assembly's own file path, not only the process name,
        ' because under Mono every copy runs under the Mono executable.
        Dim p_lclCurrent As Process = Process.GetCurrentProcess()
        Dim p_lclOther As Process
        Dim s_lclFile As String = GetType(ModCommon).Assembly.Location
        Dim b_lclCwd(4095) As Byte
        Dim s_lclCwd, s_lclArg As String
        ' A cached answer skips the process scan, so the expensive /proc reads happen once per
        ' run.
        If b_lclOtherInstance.HasValue Then Return b_lclOtherInstance.Value
        ' The flag is set to False before scanning, so processes that fail with a caught exception
        ' leave the answer False.
        b_lclOtherInstance = False
        For Each p_lclOther In Process.GetProcesses()
            Try
                ' The current process is skipped by its Id; the empty Then branch exists only to
                ' do that.
                If p_lclOther.Id = p_lclCurrent.Id Then
                ElseIf Not File.Exists("/proc/" & p_lclOther.Id & "/cmdline") Then
                    ' Without a /proc cmdline file, for example on Windows, only process names are
                    ' compared.
                    If p_lclOther.ProcessName = p_lclCurrent.ProcessName Then b_lclOtherInstance = True
                Else
                    ' Math.Max turns readlink's -1 into a length of 0. An unreadable working
                    ' directory therefore gives an empty string, which the check below rejects.
                    s_lclCwd = System.Text.Encoding.UTF8.GetString(b_lclCwd, 0, Math.Max(readlink("/proc/" & p_lclOther.Id & "/cwd", b_lclCwd, 4096), 0))
                    ' The arguments in cmdline are separated by NUL characters. The trailing NUL
                    ' yields an empty last entry, which the s_lclArg <> "" test skips.
                    For Each s_lclArg In Split(File.ReadAllText("/proc/" & p_lclOther.Id & "/cmdline"), vbNullChar)
                        ' Path.Combine returns an absolute argument unchanged and resolves a
                        ' relative one against the other process's working directory: cwd
                        ' "/opt/app" with argument "ProRead.exe" gives "/opt/app/ProRead.exe". The
                        ' host executable must also match, so another Mono runtime does not count.
                        If s_lclArg <> "" AndAlso s_lclCwd <> "" AndAlso Path.GetFullPath(Path.Combine(s_lclCwd, s_lclArg)) = s_lclFile _
                            AndAlso p_lclOther.MainModule.FileName = p_lclCurrent.MainModule.FileName Then b_lclOtherInstance = True
                    Next
                End If
            Catch ex As InvalidOperationException
                ' The process ended while it was looked at, so it is no other copy.
            Catch ex As IOException
            End Try
        Next
        ' The value is stored in b_lclOtherInstance before returning, so later calls return it
        ' directly.
        Return b_lclOtherInstance.Value
    End Function

    ''' <summary>Keeps this station's host name and the name joined with the window handle.</summary>
    Public Sub LocalHostName(ByVal l_WinHandle As Integer)
        ' The window handle is appended as decimal digits with no separator: host "ST1" and handle
        ' 1234 give "ST11234".
        gblLocalHostName = Environment.MachineName
        gblHostnameWinHandle = gblLocalHostName & l_WinHandle
    End Sub

    ''' <summary>Reads the first Company row: the company's name.</summary>
    Public Sub GetCompanyInfo()
        ' This needs Cnn to be open. With no Company row, gblCompanyName keeps its previous value.
        Dim ds_lclCompany As DataSet = DataSetReturn("Select CompanyName from Company")
        If ds_lclCompany.Tables(0).Rows.Count > 0 Then gblCompanyName = ds_lclCompany.Tables(0).Rows(0)(0).ToString
    End Sub

    ''' <summary>Opens the help file beside the program at the topic given, when there is one.</summary>
    Public Sub DisplayHelp(ByVal l_Topic As Integer, ByVal f_Parent As Control)
        ' The help file is looked for only in the program's own folder.
        Dim s_lclHelp As String = Path.Combine(My.Application.Info.DirectoryPath, "ProRead.chm")
        ' The topic number is passed as text with HelpNavigator.TopicId. A missing help file makes
        ' this Sub do nothing at all.
        If File.Exists(s_lclHelp) Then Help.ShowHelp(f_Parent, s_lclHelp, HelpNavigator.TopicId, CStr(l_Topic))
    End Sub
#End Region

#Region "Errors and messages"
    ''' <summary>Logs an error to ErrorLog.txt beside the program and shows it.</summary>
    Public Sub DisplayError(ByVal l_ErrNo As Integer, ByVal s_ErrDesc As String, Optional ByVal s_Module As String = "", Optional ByVal s_Procedure As String = "")
        ' The text is "number description", with " (module procedure)" added only when either name
        ' is given, for example "13 Type mismatch (ModCommon DBADONetConnection)".
        Dim s_lclText As String = l_ErrNo & " " & s_ErrDesc & IIf(s_Module & s_Procedure <> "", " (" & s_Module & " " & s_Procedure & ")", "")
        Try
            ' Each entry is a timestamp and the text on one line, then the stack trace of the
            ' current Err exception, which is empty when there is none. Any write failure is
            ' swallowed so that logging can never stop the message from showing.
            File.AppendAllText(Path.Combine(My.Application.Info.DirectoryPath, "ErrorLog.txt"), Format(Now, "dd-MMM-yyyy HH:mm:ss") & " " & s_lclText & vbCrLf & Err.GetException()?.StackTrace & vbCrLf)
        Catch
        End Try
        ' Going through ShowMessage lets tests record the text and style instead of opening a box.
        ShowMessage(s_lclText, MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' Shows the message of a PROQMSErrorsMultiLang value (a Language.txt id) between the texts
    ''' given before and after it; "Yes/No" in place of the text after asks a question. Returns
    ''' the answer's number as text (6 Yes, 7 No).
    ''' </summary>
    Public Function RaiseErrorsMultiLang(ByVal l_Message As Integer, Optional ByVal s_Before As String = "", Optional ByVal s_After As String = "", Optional ByVal l_Value1 As Object = 0, Optional ByVal l_Value2 As Object = 0, Optional ByVal s_Extra1 As String = "", Optional ByVal s_Extra2 As String = "") As String
        ' The style defaults to Information. Only the style text "YesNo" changes it.
        Dim l_lclStyle As MsgBoxStyle = MsgBoxStyle.Information
        Dim s_lclStyle As String = ""
        ' The style comes from column 0 of the message's Language.txt line; an unknown id leaves
        ' it empty.
        If objLanguage.Texts.ContainsKey(l_Message) Then s_lclStyle = objLanguage.Texts(l_Message)(0)
        ' "Yes/No" in s_After is a switch, not text to display: it is cleared and forces a Yes/No
        ' question whatever the resource style says.
        If s_After = "Yes/No" Then
            s_After = ""
            s_lclStyle = "YesNo"
        End If
        ' Only an actual enum value appends its text. The default 0 is a boxed Integer, not
        ' PROQMSErrorsMultiLang, so nothing is added then.
        If TypeOf l_Value1 Is PROQMSErrorsMultiLang Then s_After = s_After & objLanguage.GetResString(l_Value1)
        ' Any style other than "YesNo" falls back to an Information box with only OK.
        If s_lclStyle = "YesNo" Then l_lclStyle = MsgBoxStyle.YesNo Or MsgBoxStyle.Question
        ' The MsgBoxResult is returned as its number in text form: Yes gives "6", No "7" and OK
        ' "1". Callers therefore compare strings.
        Return CStr(CInt(ShowMessage(s_Before & objLanguage.GetResString(l_Message) & s_After, l_lclStyle)))
    End Function
#End Region

#Region "Queries"
    ''' <summary>Runs a select on the main database and returns its rows in table 0.</summary>
    Public Function DataSetReturn(ByVal s_Sql As String, ByVal ParamArray o_Values() As Object) As DataSet
        ' The values bind in order to the "?" markers of the SQL, since ODBC parameters are
        ' positional. The count and order of values must match the markers.
        Return FillDataSet(s_Sql, Cnn, OdbcFactory.Instance, o_Values)
    End Function

    ''' <summary>
    ''' Plant queries take no parameter values, so any variable part must already be in s_Sql.
    ''' </summary>
    Public Function DataSetReturnSellanexSanand(ByVal s_Sql As String) As DataSet
        Return FillDataSet(s_Sql, CnnPlant, f_lclPlantProvider)
    End Function

    ''' <summary>
    ''' This does exactly what DataSetReturnSellanexSanand does, on the same plant connection.
    ''' </summary>
    Public Function DataSetReturnSellanexLorrevel(ByVal s_Sql As String) As DataSet
        Return FillDataSet(s_Sql, CnnPlant, f_lclPlantProvider)
    End Function

    ''' <summary>
    ''' FillDataSet is shared by the main and plant queries. The adapter comes from the provider
    ''' factory, so its type always matches the connection it is given.
    ''' </summary>
    Private Function FillDataSet(ByVal s_Sql As String, ByVal c_Connection As Common.DbConnection, ByVal f_Provider As Common.DbProviderFactory, Optional ByVal o_Values() As Object = Nothing) As DataSet
        Dim ds_lclData As New DataSet
        Dim p_lclParameter As Common.DbParameter
        Using a_lclAdapter As Common.DbDataAdapter = f_Provider.CreateDataAdapter()
            a_lclAdapter.SelectCommand = c_Connection.CreateCommand()
            a_lclAdapter.SelectCommand.CommandText = s_Sql
            If o_Values IsNot Nothing Then
                For Each o_lclValue As Object In o_Values
                    ' Parameters are unnamed and appended in the order given, which matches
                    ' positional "?" markers.
                    p_lclParameter = a_lclAdapter.SelectCommand.CreateParameter()
                    p_lclParameter.Value = o_lclValue
                    a_lclAdapter.SelectCommand.Parameters.Add(p_lclParameter)
                Next
            End If
            a_lclAdapter.Fill(ds_lclData)
        End Using
        ' A statement that returns no result set still yields a Tables(0), so callers can read
        ' Tables(0).Rows.Count without a check.
        If ds_lclData.Tables.Count = 0 Then ds_lclData.Tables.Add()
        Return ds_lclData
    End Function

    ''' <summary>Runs an insert, update or delete on the main database.</summary>
    Public Function ExecuteNonQueryForDML(ByVal s_Sql As String) As Integer
        ' This returns the affected-row count reported by the driver.
        Using c_lclCommand As New OdbcCommand(s_Sql, Cnn)
            Return c_lclCommand.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Runs a select and returns its reader standing on the first row.</summary>
    Public Function ExecuteReaderSelect(ByVal s_Sql As String) As OdbcDataReader
        ' Read is called once, so the caller can read the first row's columns straight away.
        Dim r_lclReader As OdbcDataReader
        Using c_lclCommand As New OdbcCommand(s_Sql, Cnn)
            r_lclReader = c_lclCommand.ExecuteReader()
        End Using
        ' The result of Read is discarded. When the query returns no rows, the reader has no
        ' current row and reading a column throws; callers should check HasRows. The caller owns
        ' the reader and must close it.
        r_lclReader.Read()
        Return r_lclReader
    End Function

    ''' <summary>A date as a literal of the back end, quotes included; the time only when it has one.</summary>
    Public Function ChangeDateFormat(ByVal d_Date As Object) As String
        ' The value goes through CDate, so a date string in the current culture's format is also
        ' accepted.
        Dim d_lclDate As Date = CDate(d_Date)
        ' The time part is written only when it is not exactly midnight, so a pure date compares
        ' against date columns without a time.
        Dim s_lclFormat As String = IIf(d_lclDate.TimeOfDay.Ticks = 0, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss")
        Select Case gblBackEnd
            Case "ACCESS"
                ' Access takes #-delimited month-first literals, again adding the time only when
                ' one is present.
                Return "#" & Format(d_lclDate, IIf(d_lclDate.TimeOfDay.Ticks = 0, "MM/dd/yyyy", "MM/dd/yyyy HH:mm:ss")) & "#"
            Case "ORACLE"
                ' Oracle always receives the time, even at midnight, through an explicit to_date
                ' mask that matches the Format pattern.
                Return "to_date('" & Format(d_lclDate, "dd/MM/yyyy HH:mm:ss") & "','dd/mm/yyyy hh24:mi:ss')"
            Case Else
                Return "'" & Format(d_lclDate, s_lclFormat) & "'"
        End Select
    End Function

    ''' <summary>A number as SQL text, with a decimal point whatever the regional setting.</summary>
    Public Function ReplaceCommaByDecimal(ByVal d_Value As Object) As String
        ' CStr follows the current culture, so 1.5 becomes "1,5" under a comma culture; the
        ' replacement turns it back into "1.5" for SQL.
        Return Replace(CStr(d_Value), ",", ".")
    End Function

    ''' <summary>DB2's comparison of a time column with the time part of a timestamp.</summary>
    Public Function DB2TimeBulider(ByVal s_Field As String, ByVal s_TimeStamp As String) As String
        ' Both arguments are inserted verbatim, so s_TimeStamp must already be a timestamp string
        ' that DB2 can parse.
        Return "TIME(" & s_Field & ") = TIME('" & s_TimeStamp & "')"
    End Function

    ''' <summary>Appends a timed line to Path\Folder\ddMyyyy.txt, making the folder when missing.</summary>
    Public Sub WritrProcessTime(ByVal s_Path As String, ByVal s_Folder As String, ByVal s_Text As String)
        ' The file name is day, month and four-digit year with no zero padding: day 5 of month 3
        ' gives "53" followed by the year and ".txt".
        Dim s_lclFolder As String = Path.Combine(s_Path, s_Folder)
        ' CreateDirectory does nothing when the folder already exists, so it can be called before
        ' every write.
        Directory.CreateDirectory(s_lclFolder)
        File.AppendAllText(Path.Combine(s_lclFolder, Microsoft.VisualBasic.DateAndTime.Day(Today) & Month(Today) & Year(Today) & ".txt"), Format(Now, "dd-MMM-yyyy hh:mm:ss tt") & " " & s_Text & vbCrLf)
    End Sub
#End Region

#Region "Parameters and readings"
    ''' <summary>Leaves a decimal angle in S_ConvertDegree as degrees, minutes and seconds.</summary>
    Public Sub ConvertDecToAngle(ByVal d_Value As Double)
        ' The work is done on the absolute value and the sign is added back at the end: -12.5125
        ' gives degrees 12, minutes 30 (0.5125×60 = 30.75) and seconds 45 (0.75×60), shown as
        ' -12°30'45".
        Dim d_lclAbs As Double = Math.Abs(d_Value)
        Dim l_lclDegree As Integer = Int(d_lclAbs)
        Dim l_lclMinute As Integer = Int((d_lclAbs - l_lclDegree) * 60)
        ' Seconds are rounded, not truncated, so a value just below a whole minute can round up to
        ' 60.
        Dim l_lclSecond As Integer = Math.Round(((d_lclAbs - l_lclDegree) * 60 - l_lclMinute) * 60)
        ' Carries are applied in order: seconds of 60 become a minute, then minutes of 60 become a
        ' degree. For 10.99999 the seconds round to 60, the minutes reach 60, and the result is
        ' 11°0'0".
        If l_lclSecond = 60 Then l_lclMinute += 1 : l_lclSecond = 0
        If l_lclMinute = 60 Then l_lclDegree += 1 : l_lclMinute = 0
        S_ConvertDegree = IIf(d_Value < 0, "-", "") & l_lclDegree & Chr(176) & l_lclMinute & "'" & l_lclSecond & """"
    End Sub

    ''' <summary>The precision (decimal places) of a job's parameter.</summary>
    Public Function GetPrecisionInd(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String) As Integer
        ' The parameter is matched through all five columns shared by JobParameter and
        ' WoQapParameter. A missing row or a null precision gives 0 decimal places.
        Dim ds_lclData As DataSet = DataSetReturn("Select WP.PrecisionInd from JobParameter JP, WoQapParameter WP where JP.JobSerialNo = ? and JP.PartParaCode = ? and JP.PartParaCode = WP.PartParaCode and JP.WorkOrderNo = WP.WorkOrderNo and JP.WorkOrderDate = WP.WorkOrderDate and JP.PartNo = WP.PartNo and JP.ProcessCode = WP.ProcessCode", l_JobSerialNo, s_PartParaCode)
        If ds_lclData.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(ds_lclData.Tables(0).Rows(0)(0)) Then Return ds_lclData.Tables(0).Rows(0)(0)
        Return 0
    End Function

    ''' <summary>A machine's description, for the grid's tooltip.</summary>
    Public Function MachineDesc(ByVal s_MachineCode As String) As String
        ' A machine that is not found, or has a null description, gives an empty string.
        Dim ds_lclData As DataSet = DataSetReturn("Select MachineDesc from Machine where MachineNo = ?", s_MachineCode)
        If ds_lclData.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(ds_lclData.Tables(0).Rows(0)(0)) Then Return ds_lclData.Tables(0).Rows(0)(0)
        Return ""
    End Function

    ''' <summary>The URL of a machine's OPC XML-DA server: its own, else the one of the settings.</summary>
    Public Function GetMachineNoOPCServerUrl(ByVal s_MachineNo As String) As String
        ' A missing machine row or an empty OPCServerUrl falls back to the web-service URL in the
        ' settings.
        Dim ds_lclData As DataSet = DataSetReturn("Select OPCServerUrl from Machine where MachineNo = ?", s_MachineNo)
        If ds_lclData.Tables(0).Rows.Count > 0 AndAlso ds_lclData.Tables(0).Rows(0)(0).ToString <> "" Then Return ds_lclData.Tables(0).Rows(0)(0)
        Return My.Settings.ProRead_OPCServerRefrence_OPC_XML_DA_WrapperService
    End Function

    ''' <summary>
    ''' The query that sums X-bar, range and standard deviation over the first N valid samples of
    ''' a job's parameter, with the count of samples summed as its fourth column.
    ''' </summary>
    Public Function SumXRSDBar(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String, ByVal i_Samples As Integer) As String
        ' This only builds the SQL text; callers run it. The limit is on SampleNo, not on a count,
        ' and homogenized samples are excluded, so with N = 25 and two of samples 1–25 marked 'Y',
        ' count(*) returns 23. Quotes in the code are doubled.
        Return "Select sum(XBar), sum(SampleRange), sum(StdDeviation), count(*) from JobSample where JobSerialNo = " & l_JobSerialNo & _
            " and PartParaCode = '" & Replace(s_PartParaCode, "'", "''") & "' and SampleNo <= " & i_Samples & _
            " and (HomogenizationInd is null or HomogenizationInd = 'N')"
    End Function

    ''' <summary>The last eight readings of a job's parameter, oldest first, as "reading|date|time|sampleNo".</summary>
    Public Function FillReadingArray(ByVal l_JobSerialNo As Integer, ByVal s_PartParaCode As String) As ArrayList
        Dim l_lclList As New ArrayList
        ' Rows come newest first. The loop takes the first min(8, count) rows and walks them
        ' backwards, so the list ends up oldest first. With 10 rows, i runs from 7 down to 0.
        Dim ds_lclData As DataSet = DataSetReturn("Select Reading, ReadingDate, ReadingTime, SampleNo from JobReading where JobSerialNo = ? and PartParaCode = ? order by SampleNo desc, ReadingSerialNo desc", l_JobSerialNo, s_PartParaCode)
        Dim i As Integer
        For i = Math.Min(8, ds_lclData.Tables(0).Rows.Count) - 1 To 0 Step -1
            With ds_lclData.Tables(0).Rows(i)
                l_lclList.Add(.Item(0) & "|" & Format(.Item(1), "dd-MMM-yyyy") & "|" & .Item(2) & "|" & .Item(3))
            End With
        Next
        Return l_lclList
    End Function

    ''' <summary>
    ''' Repetitive recalculation every i_ReCalcAfter samples: the control limits of a job's
    ''' parameter from its latest complete block of that many valid samples, written to
    ''' JobParameter. Returns the block's R-bar and X-double-bar for the revision table.
    ''' </summary>
    Public Sub CalNUpdateControlLimit(ByVal l_JobSrNo As Integer, ByVal s_PartParaCode As String, ByVal i_SampleSize As Short, ByVal i_ReCalcAfter As Short, ByVal i_PrecisionInd As Short, ByVal d_A2 As Double, ByVal d_D3 As Double, ByVal d_D4 As Double, ByVal d_B3 As Double, ByVal d_B4 As Double, ByVal d_A3 As Double, ByRef d_UCL As Double, ByRef d_LCL As Double, ByRef d_UCLr As Double, ByRef d_LCLr As Double, ByRef d_UCLxS As Double, ByRef d_LCLxS As Double, ByRef d_UCLs As Double, ByRef d_LCLs As Double, ByRef d_RBar As Double, ByRef d_XDBar As Double)
        ' The filter and its two parameters are shared by both queries, so JobSerialNo and
        ' PartParaCode must stay the first two values passed.
        Dim s_lclWhere As String = " where JobSerialNo = ? and PartParaCode = ? and (HomogenizationInd is null or HomogenizationInd = 'N')"
        Dim ds_lclData As DataSet = DataSetReturn("Select SampleNo from JobSample" & s_lclWhere & " order by SampleNo", l_JobSrNo, s_PartParaCode)
        Dim l_lclBlock As Integer
        Dim d_lclSBar As Double
        ' A non-positive interval would make the block computation divide by zero, so the Sub
        ' exits and leaves every ByRef output unchanged.
        If i_ReCalcAfter <= 0 Then Exit Sub
        ' This is the largest multiple of the interval not above the valid-sample count. With 23
        ' samples and an interval of 10, it gives 20, so rows 10–19 (the 11th to 20th valid
        ' samples) form the block and the newest three wait for the next block. Fewer samples than
        ' the interval give 0, and the Sub exits.
        l_lclBlock = (ds_lclData.Tables(0).Rows.Count \ i_ReCalcAfter) * i_ReCalcAfter
        If l_lclBlock = 0 Then Exit Sub
        ' The bounds are SampleNo values read from the list. Homogenized samples lying between
        ' them are still excluded by the shared filter.
        ds_lclData = DataSetReturn("Select avg(XBar), avg(SampleRange), avg(StdDeviation) from JobSample" & s_lclWhere & _
            " and SampleNo >= ? and SampleNo <= ?", l_JobSrNo, s_PartParaCode, ds_lclData.Tables(0).Rows(l_lclBlock - i_ReCalcAfter)(0), ds_lclData.Tables(0).Rows(l_lclBlock - 1)(0))
        With ds_lclData.Tables(0).Rows(0)
            d_XDBar = .Item(0)
            d_RBar = .Item(1)
            ' A null average deviation becomes 0. The S-based limits then collapse to X-double-bar
            ' for the mean and to 0 for the deviation chart.
            d_lclSBar = IIf(IsDBNull(.Item(2)), 0, .Item(2))
        End With
        ' X-bar limits are X-double-bar ± A2·R-bar, rounded to the precision. With X-double-bar
        ' 10, R-bar 0.5, A2 0.577 and 2 decimals, UCL is 10.2885, rounded to 10.29, and LCL is
        ' 9.7115, rounded to 9.71.
        d_UCL = Math.Round(d_XDBar + d_A2 * d_RBar, i_PrecisionInd)
        d_LCL = Math.Round(d_XDBar - d_A2 * d_RBar, i_PrecisionInd)
        ' Range limits are D4·R-bar and D3·R-bar.
        d_UCLr = Math.Round(d_D4 * d_RBar, i_PrecisionInd)
        d_LCLr = Math.Round(d_D3 * d_RBar, i_PrecisionInd)
        ' The X-bar limits on the S basis use A3·S-bar; the deviation-chart limits below use B4
        ' and B3.
        d_UCLxS = Math.Round(d_XDBar + d_A3 * d_lclSBar, i_PrecisionInd)
        d_LCLxS = Math.Round(d_XDBar - d_A3 * d_lclSBar, i_PrecisionInd)
        d_UCLs = Math.Round(d_B4 * d_lclSBar, i_PrecisionInd)
        d_LCLs = Math.Round(d_B3 * d_lclSBar, i_PrecisionInd)
        ' Only the X-bar, range and deviation limits are stored. The S-based X limits, R-bar and
        ' X-double-bar go back to the caller through ByRef only.
        Using c_lclUpdate As New OdbcCommand("Update JobParameter set LclXBar = ?, UclXBar = ?, Uclr = ?, Lclr = ?, lcls = ?, ucls = ? where JobSerialNo = ? and PartParaCode = ?", Cnn)
            ' The array order must match the markers exactly: LCL, UCL, UCLr, LCLr, LCLs, UCLs,
            ' then the job number and parameter code for the where clause.
            For Each o_lclValue As Object In New Object() {d_LCL, d_UCL, d_UCLr, d_LCLr, d_LCLs, d_UCLs, l_JobSrNo, s_PartParaCode}
                ' The names are empty because ODBC binds by position, not by name.
                c_lclUpdate.Parameters.AddWithValue("", o_lclValue)
            Next
            c_lclUpdate.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Reads the first sheet of an instrument's Excel file ("READ") into table 0, one row a sheet row.</summary>
    Public Function Parse(ByVal s_FileName As String, ByVal s_Mode As String) As DataSet
        Dim ds_lclData As New DataSet
        Dim t_lclSheet As DataTable = ds_lclData.Tables.Add()
        ' Excel is driven by late-bound COM automation, so Excel must be installed on the station.
        ' Each call starts its own instance, which is quit at the end.
        Dim o_lclExcel As Object = CreateObject("Excel.Application")
        Dim o_lclBook As Object = o_lclExcel.Workbooks.Open(s_FileName)
        Dim o_lclSheet As Object = o_lclBook.Worksheets(1)
        Dim o_lclRow As DataRow
        Dim r, c As Integer
        ' There is one Object-typed column per used-range column, named Column1, Column2 and so
        ' on.
        For c = 1 To o_lclSheet.UsedRange.Columns.Count
            t_lclSheet.Columns.Add("Column" & c, GetType(Object))
        Next
        For r = 1 To o_lclSheet.UsedRange.Rows.Count
            o_lclRow = t_lclSheet.NewRow()
            For c = 1 To t_lclSheet.Columns.Count
                ' Empty cells return Nothing and are left as DBNull in the row.
                If o_lclSheet.Cells(r, c).Value IsNot Nothing Then o_lclRow(c - 1) = o_lclSheet.Cells(r, c).Value
            Next
            t_lclSheet.Rows.Add(o_lclRow)
        Next
        ' The workbook is closed without saving, so the instrument file is never changed.
        o_lclBook.Close(False)
        o_lclExcel.Quit()
        Return ds_lclData
    End Function
#End Region

End Module
