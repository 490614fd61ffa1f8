' Declares the state and Win32 entry points for a Windows Forms window that shows readings, and
' gives the window its constructor and disposal logic. The WithEvents control fields let handler
' methods bind to control events through Handles clauses, and the timers drive periodic work on
' the UI thread. The many private fields are shared state that the form's methods read and write
' between events, so they keep their values for the whole life of the form. Construction runs the
' base Form constructor and then InitializeComponent, and Dispose releases the components
' container before the base form cleans up.
#Region "Imports"
Imports System.IO
Imports ADODB
Imports System.Threading
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

#Region "Components Declarations"
    ''' <summary>
    ''' Container for non-control components. Dispose releases it only when it is not Nothing,
    ''' because the field stays Nothing if nothing was ever added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared without WithEvents, so no handler can bind to its events with a Handles clause.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Both Windows.Forms.Timer fields raise Tick on the UI thread, so their handlers can update
    ''' grids and labels directly without marshaling calls through Invoke.
    ''' </summary>
    Public WithEvents tmrToFillGrid As System.Windows.Forms.Timer
    Public WithEvents cmdFurnaceStop As System.Windows.Forms.Button
    ''' <summary>
    ''' RectangleShape comes from the Visual Basic Power Packs library, so that assembly must be
    ''' referenced for the form to compile and run.
    ''' </summary>
    Public WithEvents shpGreen As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Public WithEvents shpYellow As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Public WithEvents shpRed As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Public WithEvents lblWithinControl As System.Windows.Forms.Label
    Public WithEvents lblOutOfControl As System.Windows.Forms.Label
    Public WithEvents lblOutOfSpec As System.Windows.Forms.Label
    Public WithEvents fraLegend As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' FileListBox is the VB6 compatibility control, which lists the files in a directory that
    ''' match a pattern.
    ''' </summary>
    Public WithEvents FLstCSV As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Public WithEvents tmrSFrequency As System.Windows.Forms.Timer
    Public WithEvents txtArchPath As System.Windows.Forms.TextBox
    Public WithEvents txtDisplayHr As System.Windows.Forms.TextBox
    Public WithEvents cmdClose As System.Windows.Forms.Button
#End Region

#Region "Check Boxes"
    ''' <summary>
    ''' Friend rather than Public, so only code in the same assembly can reach this check box and
    ''' the button below it.
    ''' </summary>
    Friend WithEvents ChkBuzzer As System.Windows.Forms.CheckBox
#End Region

#Region "Buttons Controls"
    Friend WithEvents btnStopBuzzer As System.Windows.Forms.Button
#End Region

#Region "Variables Declaration"
    ''' <summary>
    ''' Access right that lets a process handle be waited on. OpenProcess must be called with it
    ''' before WaitForSingleObject can use the returned handle.
    ''' </summary>
    Private Const SYNCHRONIZE As Integer = 1048576
    Private Const INFINITE As Integer = 65535
    Private Const WAIT_OBJECT_0 As Short = 0
    ''' <summary>
    ''' Possible return values of WaitForSingleObject: 0 when the object became signaled, 258 when
    ''' the wait time ran out first.
    ''' </summary>
    Private Const WAIT_TIMEOUT As Integer = 258

    Private Const MirabexTrendPoint As Integer = 7

    ''' <summary>
    ''' Dynamic arrays like this one are Nothing until they are given a size with ReDim, so calling
    ''' UBound or indexing them before that throws.
    ''' </summary>
    Private j_lclJobs() As Jobs
    ''' <summary>
    ''' Created with the form. A VB Collection is indexed from 1, so its first item is
    ''' cl_datarecd(1), not cl_datarecd(0).
    ''' </summary>
    Private cl_datarecd As New Collection

    Private s_lclCurrentParaCode As String
    Private s_lclStationNo As String
    Private s_lclCalculateSpecifyInd As String
    Private s_lclPrecisionInd As String
    Private s_lclReadingDate As String
    Private s_lclReadingTime As String

    ''' <summary>
    ''' Boolean fields start as False, so every flag below is off until some method sets it.
    ''' </summary>
    Private b_lclFormLoad As Boolean
    Private b_lclInitGrid As Boolean
    Private b_lclFirstTimeLoad As Boolean
    Private b_lclMannedStation As Boolean
    Private b_lclAutomatic As Boolean
    Private b_SaveReading As Boolean
    Private b_FormClose As Boolean
    Private b_lclSaveReadingOn As Boolean
    Private b_isProtoControl As Boolean
    Private b_lclchkDate As Boolean
    Private b_lclTerminate As Boolean
    Private b_lclDumpReading As Boolean
    Private b_lclCorrectiveActionTaken As Boolean
    Private b_lclSuccess As Boolean
    Private b_lclLoopEnd As Boolean
    Private b_lclSingleSwitch As Boolean
    Private b_lclSingleInstrument As Boolean

    Private l_JobSerialNo As Integer
    Private b_lclSkipNext As Boolean
    Private b_lclLoad As Boolean
    Private l_lclSampleCount As Integer
    Private l_lclSampleNos As Integer
    Private l_lclSampleNo As Integer
    Private l_lclSampleNoAddView As Integer
    Private l_lclJobSerialNumber As Integer
    Private l_lclLastSReadingsForPpk As Integer
    Private l_lclLastSSamplesForCpk As Integer
    Private l_lclLastCpkSampleNo As Integer
    Private l_lclNoOfReadings As Integer
    Private l_lclComponentNo As Integer
    Private l_chkJobSrlNo As Integer
    Private l_lclNoOfReadings1 As Integer

    ''' <summary>
    ''' Short fields hold values only from -32768 to 32767. VB checks for overflow by default, so
    ''' assigning 40000 to one raises an OverflowException instead of wrapping around.
    ''' </summary>
    Private i_lclTrendNo As Short
    Private i_lclParaCount As Short
    Private i_lclMultiple As Short
    Private i_lclReadingNumber As Short
    Private i_lclDataRecdCount As Short
    Private i_lclChartIndex As Short
    Private i_lcljobCount As Short
    Private i_lcljobIndex As Short
    Private i_lcljobIdxSingleSwitch As Short
    Private i_lclChartCount As Short
    Private i_lclParaIndex As Short
    Private i_lclReadingSrNo As Short
    Private i_lclRowIndex As Short
    Private i_lclSampleSize As Short
    Private i_lclPrecisionInd As Short
    Private i_lclHomogenizedSamples As Short
    Private i_lclReCalcLimitAfterSamples As Short
    Private i_lclInstrumentNo As Short
    Private i_lclCnt As Short
    Private i_lclReadingCnt As Short
    Private i_lclActivexExeCnt As Short
    Private i_lclNoOfClasses As Short
    Private i_lclPercent As Short

    Private s_lclSupervisorName As String
    Private s_lclType As String
    Private s_lclAckParallelPort As String
    Private s_lclAckDLLName As String
    Private s_lclOneSidedIndicator As String
    Private s_lclRepetativeReCalc As String
    Private s_lclMachineNo As String
    Private s_lclJobStartDate As String
    Private s_lclJobStartTime As String
    Private s_lclParameterCode As String
    Private s_lclWorkOrderNumber As String
    Private s_lclWorkOrderDate As String
    Private s_lclBatchNo As String
    Private s_lclPartcode As String
    Private s_lclProcessCode As String
    Private s_lcl100PercentInsp As String
    Private s_lclDisposalActionTakenInd As String
    Private s_lclSetFault As String
    Private s_lclPPkLastSReadings As String
    Private s_lclCpkLastSSamples As String
    Private s_lclInstrumentNo() As String
    Private s_lclCurrentChart As String
    Private s_lclOneSideInd As String
    Private s_lclMaxDate As String
    Private s_lclLevels As String
    Private s_lclLSLUSLor75 As String
    Private s_lclTimeTest As String
    Private s_lclMcNo As String
    Private s_lclPartNo As String

    Private i_lclSampleSizeForGrid As Short
    Private i_lclNoOfSamples As Short
    Private b_lclFormResize As Boolean
    Private s_lclSampleDateOnHint As String
    Private s_lclSampleTimeOnHint As String
    Private s_lclSampleNo As String
    Private i_lclNoofChartPoints As Short
    Private s_lclParameterName As String
    Private b_lclNavigate As Boolean
    Private i_lclNavigate As Short
    ''' <summary>
    ''' Sized with upper bound 40, so it holds 41 Single values at indices 0 to 40.
    ''' </summary>
    Private s_lclarrCurveVal() As Single = New Single(40) {}
    Private s_lclIncrementValue As Single
    Private d_lclStdDev As Double
    Private d_lclDPM As Double
    Private i_lclLessThanLSLReading As Short
    Private i_lclGreaterThanUSLReading As Short
    Private d_lclSkewness1 As Double
    Private d_lclKurtosis1 As Double
    Private b_lclRemainingReadings As Boolean
    Private b_lclNavigateNext As Boolean
    Private i_lclNavigateNext As Short
    Private i_lclAbsolutePosition As Short
    Private i_lclParaIndexControlChart As Short
    Private i_lclJobIndexControlChart As Short
    Private s_lclParameterCodeControlChart As String
    Private l_lclJobSerialNoControlChart As Integer
    Private l_lclNoOfReadingsControlChart As Integer

    Private i_lclAutomaticReadingCol As Short
    Private b_lclKeyPressed As Boolean
    Private b_lclOneReading As Boolean
    Private b_lclFirstTime As Boolean
    Private d_lclRBar As Double
    Private d_lclRBarSum As Double
    Private d_lclXDoubleBarSum As Double
    Private d_lclLCLrInitValue As Double
    Private d_lclUCLxInitValue As Double
    Private d_lclLCLxInitValue As Double
    Private d_lclUCLrInitValue As Double
    Private d_lclNominalValue As Double
    Private i_lclAbsolutePositionXCHT As Short
    Private i_lclNoOfReadings1 As Short
    Private d_lclReading As Double
    Private d_lclLSL As Double
    Private d_lclUSL As Double
    Private d_lclLCL As Double
    Private d_lclUCL As Double
    Private d_lclUCLr As Double
    Private d_lclLCLr As Double
    Private d_lclLCLs As Double
    Private d_lclUCLs As Double
    Private d_lclSettingValue As Double
    Private d_lclMean As Double
    Private d_lclRange As Double
    Private d_lclXBarSum As Double
    Private d_lclXDoubleBar As Double
    Private d_lclRangeSum As Double
    Private d_lclRangeBar As Double
    Private d_lclCurrentStdDev As Double
    Private d_lclSDSum As Double
    Private d_lclSDBar As Double
    Private d_lclStandardDeviation As Double
    Private d_lclCpStandardDeviation As Double
    Private d_lclSDForLastSReadings As Double
    Private d_lclCpValue As Double
    Private d_lclCpkValue As Double
    Private d_lclPpValue As Double
    Private d_lclPpkValue As Double
    Private d_lclCpLower As Double
    Private d_lclCpUpper As Double
    Private d_lclPpLower As Double
    Private d_lclPpUpper As Double
    Private d_lclVariation As Double
    Private d_lclLastCpValue As Double
    Private d_lclLastCpkValue As Double
    Private d_lclLastPpValue As Double
    Private d_lclLastPpkValue As Double
    Private d_lclA2 As Double
    Private d_lclD3 As Double
    Private d_lclD4 As Double
    Private d_lclD2 As Double
    Private d_lclB3 As Double
    Private d_lclB4 As Double
    Private d_lclE2 As Double
    ''' <summary>
    ''' Declared as Double even though its prefix matches the String fields, so it holds a number.
    ''' </summary>
    Private s_lclA3 As Double
    Private s_lclA2Median As Double
    Private d_lclUCLxS As Double
    Private d_lclLCLxS As Double
    Private OriginalChartHeight As Double
    Private OriginalChartWidth As Double
    Private d_lclLowerTol As Double
    Private d_lclUpperTol As Double
    Private d_lclUCLXBar As Double
    Private d_lclLCLXBar As Double
    Private d_lclMeanOnLine As Double
    Private d_lclBestSample As Double
    ''' <summary>
    ''' Single fields keep about seven significant digits, so a value like 12.3456789 is stored to
    ''' roughly 12.34568.
    ''' </summary>
    Private s_lclUSLValue As Single
    Private s_lclXMax As Single
    ''' <summary>
    ''' Stays Nothing until ReDim gives it a size.
    ''' </summary>
    Private s_lclarrCntOfClsInterval() As Single
    Private s_lclXMin As Single
    Private s_lclClassWidth As Single
    Private s_lclLSLValue As Single

    Private c_lclFirstColor As System.Drawing.Color
    Private c_lclSecondColor As System.Drawing.Color
    Private c_lclThirdColor As System.Drawing.Color
    Private c_lclFourthColor As System.Drawing.Color

    ''' <summary>
    ''' Field initializers run right after MyBase.New and before InitializeComponent in the
    ''' constructor. These objects therefore already exist before any control is created.
    ''' </summary>
    Private cPQMS As New clsCommon
    Private cGeneral As New clsGeneral
    Private cTrendAnalysis() As ClsTrendAnalysis
    ''' <summary>
    ''' An ADODB Recordset created closed with the form. It has to be opened before its fields or
    ''' rows can be read.
    ''' </summary>
    Private rstDetail As New Recordset
    ''' <summary>
    ''' Both start as Nothing. Anything that reads them must first check for Nothing until a request
    ''' has filled them in.
    ''' </summary>
    Private errors() As OPCServerRefrence.OPCError = Nothing
    Private queryId As String = Nothing
    ''' <summary>
    ''' A single options instance created with the form and kept for its whole life, so changes made
    ''' to it carry over between uses.
    ''' </summary>
    Private reqOpt As New OPCServerRefrence.RequestOptions


    Private l_lclFontY As Integer
    Private l_lclFontVert As Integer
    Private l_lclHOldFont As Integer
    Private l_lclFont As Integer

    Private s_arrJobnoParameter() As String
    Public i_CheckPreviousTab As Short
    Private b_lclPrevCpCpk As Boolean
    Private b_lclNextCpCpk As Boolean
    Private b_LoadCpCpkTab As Boolean
    Private s_lclGrdReadingsCpk As String
    Private s_lclGrdReadingsCp As String
    Private s_lclCpkLimit As String
    Private s_lclGrdReadingsPpk As String
    Private s_lclGrdReadingsPp As String
    Private s_lclPpkLimit As String
    Private s_lclCentPercentInsp As String
    Private s_lclSampleDetail() As String
    Private s_lclRowNoSelected As String
    Private s_lclInstrumentNoForCpk As String
    Private s_lclTimeToTake As String
    Private s_lclInstAddress As String
    Private s_lclGlobalTmr As String

    Private s_lclCSVFolderPath As String
    Private s_lclCSVFileReadingDate As String
    Private s_lclCSVFileReadingTime As String
    Private s_lclCSVBatchNo As String

    Private s_lclShareFolderPath() As String

    Private s_lclExcelPartCode As String
    Private s_lclExcelMachineNo As String
    Private s_lclFolderName As String 'Folder Name
    Private s_lclAllFileScanned() As String 'To store path of the files scanned from all folder
    Private s_lclFileScanned() As String 'To store path of the files scanned from current folder
    Private s_lclFileUnScanned() As String 'To store path  & Details of files which are unscanned
    Private s_lclAppFolderName As String
    Private s_lclRollNo As String
    Private s_lclEndTime As String
    Private s_lclServerDetails() As String
    Private s_lclRegCalCtrlLimit As String
    Private s_lclRegCalCtrlLimitForAngle As String
    Private s_lclRegCalCtrlLimitForTorque As String
    Private s_lclMirabexMySQLProcess As String

    Private i_lclCountCpCpk As Short

    Private i_lclLeft As Short
    Private i_lclTop As Short
    Private i_lclStart As Short
    Private i_lclEnd As Short
    Private i_lclPrevButtonCnt As Short
    Private i_lclButton As Short
    Private i_lclindex As Short
    Private i_lclCurrentRow As Short
    Private i_lclNoOfRows As Short
    Private i_lclLocalPort As Short
    Private l_lclSampleNoMD As Integer
    Private l_lclSampleNoChart As Integer
    Private l_lclMax As Integer
    Private l_lclScreenHandle As Integer
    Private i_lclJobIndexRaldevia As Short
    Private i_lclSampleReadingNo() As Short
    Private i_lclDataFetchFreq As Short
    Private i_lclSSTabIndex As Short
    Private i_lclRequestTime As Short
    Private i_lclTotalNoOfDay As Short


    Private b_DeleteFlag As Boolean
    Private b_lclAutomaticCheck As Boolean
    Private b_lclSignalPassed As Boolean
    Private b_lclUpdateArray As Boolean
    Private b_lclTimeToTake As Boolean
    Private b_lclDeleteReading As Boolean
    Private b_lclLGNetwork As Boolean
    Private b_lclSST4TabFstTime As Boolean
    Private b_lclCSVFileDumped As Boolean
    Private b_lclIsImportMonitor As Boolean
    Private b_lclTmrForGrid As Boolean
    Private b_lclStopDumping As Boolean
    Private b_lclFetchTime As Boolean
    Private b_lclCancel As Boolean
    Private b_lclBuzzerPlay As Boolean

    ''' <summary>
    ''' Date fields default to Date.MinValue, not the current time, until they are assigned.
    ''' </summary>
    Private d_lclFetchTime As Date
    Private d_lclReadingDate As Date
    Private d_lclEndDate As Date

    Private cStdQap As New clsStandardQap

    Private s_AllFstArrayFile() As AllFstFile 'Total Files in Directories / Sub Directories.
    Private s_ScanFstArrayFile() As ScanFstFile 'Files already Scanned.
    Private s_UnscanFstArrayFile() As UnscanFstFile 'Files Unscanned.
    ''' <summary>
    ''' Virtual-key codes in the form GetAsyncKeyState takes for the Escape and Enter keys.
    ''' </summary>
    Private Const VK_ESCAPE As Integer = &H1B
    Private Const VK_RETURN As Integer = &HD

    ''' <summary>
    ''' Both arrays are two rows by one column, so their only valid indices are (0,0) and (1,0).
    ''' </summary>
    Private ForeColors(1, 0) As Integer
    Private BackColors(1, 0) As Integer
    Private s_ModeRead As String
    Private s_SelectedString As String
    Private i_count As Short

    Private b_M10 As Boolean
    ''' <summary>
    ''' Dim at class level is the same as Private. This array of grids is Nothing until it is given
    ''' a size.
    ''' </summary>
    Dim DgvFileStatus() As DataGridView
    Private i_lclDgvCount As Integer

    Private DsSetEvdeTra As DataSet
    Private s_lclTableName As String
    ''' <summary>
    ''' Public, so code outside the form can read or replace this array directly, as it can
    ''' i_CheckPreviousTab.
    ''' </summary>
    Public s_lclJobSerialNo() As String
    Private s_lclJobSerNo As String

    Private s_lclMirabexJobSrNo As String

    Private s_lclMirabexInstrumentNo As String
    Private s_lclInstrumentType As String
    Private s_lclCalcMethod As String
    Private s_lclSampleSize As String
    Private d_lclProcessStartTime As Date
    Private d_lclProcessEndTime As Date
    Private b_lclScanClick As Boolean
    Private b_lclCalculateCpk As Boolean
    ''' <summary>
    ''' Created with the form, like the other helper objects above, so it is ready before any event
    ''' handler runs.
    ''' </summary>
    Private cClsCalculation As New ClsCalculateControlLimitCpk
    Private d_lclRBarCntRevTbl As Double
    Private d_lclXDBarCntRevTbl As Double
    Private b_lclCntrlLmtCalculatePrd As Boolean

    ''' <summary>
    ''' Declared but not created here. It is Nothing until something assigns a new ArrayList to it.
    ''' </summary>
    Private arr_ListPfParaForAbs As ArrayList

#End Region

#Region "API Calls"
    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds. Called on the UI thread, it stops the
    ''' form from repainting or taking input until it returns.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' The Object array is marshaled ByRef as a COM SAFEARRAY, and the call returns its number of
    ''' dimensions.
    ''' </summary>
    Private Declare Function SafeArrayGetDim Lib "oleaut32.dll" (ByRef saArray() As Object) As Integer
    Private Declare Function SetTextAlign Lib "gdi32" (ByVal hdc As Integer, ByVal wFlags As Integer) As Integer
    ''' <summary>
    ''' The A aliases bind to the ANSI entry points, so strings passed to the text and font calls
    ''' are converted to ANSI.
    ''' </summary>
    Private Declare Function CreateFontIndirect Lib "gdi32" Alias "CreateFontIndirectA" (ByRef lpLogFont As LOGFONT) As Integer
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' SelectObject returns the object it replaced in the device context. That object has to be
    ''' selected back before the created font is freed with DeleteObject.
    ''' </summary>
    Private Declare Function SelectObject Lib "gdi32" (ByVal hdc As Integer, ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' nCount is the number of characters of lpString to draw, starting from the first.
    ''' </summary>
    Private Declare Function TextOut Lib "gdi32" Alias "TextOutA" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal lpString As String, ByVal nCount As Integer) As Integer
    ''' <summary>
    ''' nEscapement and nOrientation are in tenths of a degree, so 900 draws text at 90 degrees,
    ''' running vertically.
    ''' </summary>
    Private Declare Function CreateFont Lib "gdi32.dll" Alias "CreateFontA" (ByVal nHeight As Integer, ByVal nWidth As Integer, ByVal nEscapement As Integer, ByVal nOrientation As Integer, ByVal fnWeight As Integer, ByVal fdwItalic As Integer, ByVal fdwUnderline As Integer, ByVal fdwStrikeOut As Integer, ByVal fdwCharSet As Integer, ByVal fdwOutputPrecision As Integer, ByVal fdwClipPrecision As Integer, ByVal fdwQuality As Integer, ByVal fdwPitchAndFamily As Integer, ByVal lpszFace As String) As Integer
    ''' <summary>
    ''' The returned process handle has to be released with CloseHandle once the wait on it is
    ''' finished.
    ''' </summary>
    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
    ''' <summary>
    ''' Pairs with the constants above: the result is compared with WAIT_OBJECT_0 or WAIT_TIMEOUT to
    ''' tell whether the process ended or the wait ran out.
    ''' </summary>
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' The high bit of the returned Short is set while the key is held down, so a negative result
    ''' means the key is currently pressed.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short

#End Region

#Region "Constructor and Dispose"
    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this constructor and over Dispose.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        ' The base Form has to be constructed before InitializeComponent creates the controls and
        ' adds them to it.
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only for an explicit Dispose call. During finalization it is False,
        ' and other managed objects such as components may already have been finalized, so they
        ' are left alone.
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Always runs, whichever way Disposing is set, so the base form releases its window handle
        ' and child controls in both cases.
        MyBase.Dispose(Disposing)
    End Sub
#End Region
End Class
