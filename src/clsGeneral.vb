' Holds per-instance state for computing and drawing process charts: database recordsets, job and
' parameter strings, control and specification limits, capability results, counters and GDI font
' declarations. Three helpers use this state. ArrayInitialiseToZero empties the point arrays of
' c_ChartData and c_RChartData at the slot chosen by i_lclChartIndex, so that index must be set
' first. DecToString pads or rounds a number to a fixed count of decimals. ExtractApprovedReading
' builds a query for readings inside the time window from sample 1 to sample 5, and reads several
' fields that must be assigned beforehand. Each method reports errors through DisplayError instead
' of raising them.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class clsGeneral
	'Modifications to clsGeneral for VB.Net Upgradation - 200109
	Private Const SYSTEM_FONT As Short = 13
	''' <summary>
	''' Win32 Sleep blocks the calling thread for the given number of milliseconds; on a UI thread
	''' the window stops repainting while it waits.
	''' </summary>
	Private Declare Sub Sleep Lib "kernel32"(ByVal dwMilliseconds As Integer)
	'UPGRADE_WARNING: Structure clsGeneral.LOGFONT may require marshalling attributes to be passed as an argument in this Declare statement. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="C429C3A5-5D47-4CD9-8F51-74A1616405DC"'
	Private Declare Function CreateFontIndirect Lib "gdi32"  Alias "CreateFontIndirectA"(ByRef lpLogFont As LOGFONT) As Integer
	''' <summary>
	''' GDI text drawing needs this order: create a font, select it into the device context, set
	''' alignment, write with TextOut, then select the previous font back before DeleteObject
	''' releases the created one. Handles are passed as 32-bit Integer values.
	''' </summary>
	Private Declare Function SetTextAlign Lib "gdi32"(ByVal hDc As Integer, ByVal wFlags As Integer) As Integer
	Private Declare Function DeleteObject Lib "gdi32"(ByVal hObject As Integer) As Integer
	Private Declare Function SelectObject Lib "gdi32"(ByVal hDc As Integer, ByVal hObject As Integer) As Integer
	Private Declare Function TextOut Lib "gdi32"  Alias "TextOutA"(ByVal hDc As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal lpString As String, ByVal nCount As Integer) As Integer
	
	''' <summary>
	''' ANSI entry point, so lpszFace is passed as an ANSI string; the font handle it returns has to
	''' be released with DeleteObject.
	''' </summary>
	Private Declare Function CreateFont Lib "gdi32.dll"  Alias "CreateFontA"(ByVal nHeight As Integer, ByVal nWidth As Integer, ByVal nEscapement As Integer, ByVal nOrientation As Integer, ByVal fnWeight As Integer, ByVal fdwItalic As Integer, ByVal fdwUnderline As Integer, ByVal fdwStrikeOut As Integer, ByVal fdwCharSet As Integer, ByVal fdwOutputPrecision As Integer, ByVal fdwClipPrecision As Integer, ByVal fdwQuality As Integer, ByVal fdwPitchAndFamily As Integer, ByVal lpszFace As String) As Integer
	''' <summary>
	''' Returns the dimension count of the SAFEARRAY it receives; it is declared only for Double
	''' arrays.
	''' </summary>
	Private Declare Function SafeArrayGetDim Lib "oleaut32.dll"(ByRef saArray() As Double) As Integer
	
	Private l_lclFontY As Integer
	Private l_lclFontVert As Integer
	Private l_lclHOldFont As Integer
	Private l_lclJobSerialNumber As Integer
	Private l_lclNoOfReadings As Integer
	
	''' <summary>
	''' These are declared As Object, so assignments and arithmetic on them are late-bound and
	''' converted at run time, which Option Strict Off permits.
	''' </summary>
	Private v_lclCbar As Object
	Private v_lclUCLc As Object
	Private v_lclLCLc As Object
	Private v_lclUbar As Object
	Private v_lclLCLu As Object
	Private v_lclUCLu As Object
	Private v_lclPbar As Object
	Private v_lclUclp As Object
	Private v_lclLCLp As Object
	Private v_lclnPbar As Object
	Private v_lclUCLnp As Object
	Private v_lclLCLnp As Object
	
	Private l_lclReadingCount As Integer
	Private l_lclReadingSum As Integer
	Private l_lclSubgroupSizeSum As Integer
	Private l_lclFont As Integer
	
	Private l_lclSampleNo As Integer
	Private s_lclWorkOrderNumber As String
	
	Private s_lclPartNo As String
	Private s_lclPartName As String
	Private s_lclBatchNo As String
	Private s_lclProcessCode As String
	Private s_lclMachineNumber As String
	Private s_lclStationNo As String
	Private s_lclPartParaType As String
	Private s_lclPartParaCode As String
	Private s_lclDateWorkOrderDate As String
	Private s_lclSql As String
	
	Private s_lclTimeStart As String
	Private s_lclTimeStr As String
	Private s_lclTimeEnd As String
	Private s_lclRepetativeReCalc As String
	Private s_lclChartCode As String
	Private s_lclOneSidedInd As String
	Private s_lcl100PercentInsp As String
	Private s_lclTimeFormat As String
	Private s_lclChartName As String
	Private s_lclFrequency As String
	Private s_StartTimeStamp As String
	Private s_EndTimeStamp As String
	
	
	''' <summary>
	''' Short fields are 16-bit, so any counter or size that goes past 32767 raises an overflow
	''' error.
	''' </summary>
	Private i_lclCurrentRows As Short
	Private i_lclHistCounter As Short
	Private i_lclXBarRCounter As Short
	Private i_lclXBarSCounter As Short
	Private i_lclMedianCounter As Short
	Private i_lclPrectCounter As Short
	Private i_lclXChtCounter As Short
	Private i_lclXMRCtCounter As Short
	Private i_lclParetoCounter As Short
	Private i_lclPChtCounter As Short
	Private i_lclNPChtCounter As Short
	Private i_lclUChtCounter As Short
	Private i_lclCChtCounter As Short
	Private i_lclSubGroupSize As Short
	Private i_lclNoOfClasses As Short
	Private i_lclArraySize As Short
	Private i_lclarrTrendColor() As Short
	Private i_lclarrTrendBlueColor() As Short
	Private i_lclDegreeOfFreedom As Short
	Private i_lclHomogenizedSamples As Short
	
	Private i_lclPrecisionInd As Short
	Private i_lclSampleSize As Short
	Private i_lclReCalcLimitAfterSamples As Short
	Private i_lclTotalCharts As Short
	''' <summary>
	''' Single fields keep about seven significant digits, fewer than the Double fields further
	''' down.
	''' </summary>
	Private s_lclA2 As Single
	Private s_lclB3 As Single
	Private s_lclB4 As Single
	Private s_lclD2 As Single
	Private s_lclD3 As Single
	Private s_lclD4 As Single
	Private s_lclA3 As Single
	Private s_lclE2 As Single
	Private s_lclA2Median As Single
	Private s_lclInterx As Single
	Private s_lclIntery As Single
	Private s_lclarrExpectedFreq() As Single
	Private s_lclarrObservedFreq() As Single
	
	''' <summary>
	''' ExtractApprovedReading below uses DataSets from DataSetReturn, not these ADODB recordsets.
	''' </summary>
	Private rst_lclParameters As ADODB.Recordset
	Private rst_lclSample As ADODB.Recordset
	Private rst_lclReadings As ADODB.Recordset
	Private rst_lclIndex As ADODB.Recordset
	Private rst_lclHeader As ADODB.Recordset
	Private rst_lclDetail As ADODB.Recordset
	
	''' <summary>
	''' Late-bound reference; member calls on it are resolved at run time.
	''' </summary>
	Private objexcel As Object
	
	Private d_lclCpStandardDeviation As Double
	Private d_lclStandardDeviation As Double
	Private d_lclStdDevRBarByD2 As Double
	
	''' <summary>
	''' These limits are Strings while the neighbouring limits are Double, so any arithmetic on them
	''' depends on implicit String-to-Double conversion, which follows the current culture.
	''' </summary>
	Private d_lclLCLs As String
	Private d_lclUCLs As String
	Private d_lclUCLr As String
	Private d_lclLCLr As String
	Private d_lclXDoubleBar As String
	Private d_lclRBar As String
	
	Private d_lclSDBar As Double
	
	Private d_lclLSL As String
	Private d_lclUSL As String
	Private d_lclCpValue As Double
	Private d_lclCpkValue As Double
	Private d_lclPpValue As Double
	Private d_lclPpkValue As Double
	
	Private d_lclUClx As String
	Private d_lclLCLx As String
	Private d_lclUCLxS As Double
	Private d_lclLCLxS As Double
	Private d_lclNominalValue As String
	Private d_lclSubgroupSizeAvg As Double
	Private d_lclUCLxMedian As Double
	Private d_lclLCLxMedian As Double
	Private d_lclXMedianBar As Double
	
	'Variables for Precision
	Private d_lclMean As Double
	Private d_lclarrData() As Double
	
	Private d_lclAbsNominalValue As Double
	Private d_lclNoOfReadingsForCpk As Double
	Private d_lclarrStdNormalData() As Double
	Private d_lclClassWidth As Double
	Private d_lclMax As Double
	Private d_lclMin As Double
	Private d_lclCalChiSquare As Double
	Private d_lclChiSquareTableVal As Double
	Private d_lclarrTransData() As Double
	Private d_lclOptimizedLamda As Double
	Private d_lclMeanBoxCox As Double
	Private d_lclLslBoxCox As Double
	Private d_lclUslBoxCox As Double
	Private d_lclStdDevBoxCox As Double
	Private d_lclCpBoxCox As Double
	Private d_lclCpkBoxCox As Double
	Private d_lclPpBoxCox As Double
	Private d_lclPpkBoxCox As Double
	Private d_lclStdDevBoxCoxPpk As Double
	
	Private d_lclRange As Double
	Private d_lclCpkNonParametric As Double
	Private d_lclPercentile1 As Double
	Private d_lclPercentile2 As Double
	Private d_lclPpNonParametric As Double
	Private d_lclPpkNonParametric As Double
	
	Private d_lclConfidenceLevel As Double
	Private d_lclCpNonParametric As Double
	Private d_lclSettingValue As Double
	
	Private d_lclCalAD As Double
	Private d_lclCalCV As Double
	Private b_lclOnlyParetoChart As Boolean
	
	Private b_lclPareto As Boolean
	Private b_lclHistoryChart As Boolean
	Private b_lclSuccessFlag As Boolean
	Private b_lclNegative As Boolean
	Private b_lclHistoryForm As Boolean
	
	''' <summary>
	''' Length of the face-name buffer in the GDI LOGFONT structure.
	''' </summary>
	Private Const LF_FACESIZE As Short = 32
	
	Private s_lclALPHA As String
	Private s_lclALP As String
	
	'Parameter Details Containing PartParaType,PartParaNo ReadingType(RenkoL\Analog\Discrete)
	Private v_lclarrParaDetails(,) As Object
	
	Private p_lclpControl As System.Windows.Forms.Control
	Private i_lclChartIndex As Short 'Indicates the Current Chart Count for Which Points are Being Calculated
	Private i_lclCanvasWidth As Short
	Private i_lclCanvasHeight As Short
	Private i_lclCanvasDrawWidth As Short
	'Modified on 05/06/2002
	Private i_lclDisplayCtrlLimit As Short
	Private d_lclZoom As Double
	Private s_lclUom As String
	Private d_lclUSLChart As Double
	Private d_lclLSLChart As Double
	Private d_lclUCLChart As Double
	Private d_lclLCLChart As Double
	
	Private b_lclRemainingReadings As Boolean
	Private b_lclNavigate As Boolean
	Private b_lclNavigateNext As Boolean
	Private i_lclAbsolutePositionXCHT As Short
	Private i_lclAbsolutePosition As Short
	Private l_lclJobSerialNumberChart As Integer
	Private s_lclParameterCodeChart As String
	Private s_lclCurrentChart As String
	Private i_lclTotalReadingsValue As Short
	Private i_lclSampleSizeChart As Short
	Private l_lclSampleCountChart As Short
	Private b_lclFirstTime As Boolean
	Private i_lclPrecisionIndChart As Short
	Private d_lclXBarSums As Double
	Private i_lclTabNo As Short
	Private i_lclDisplayCtrl As Short
	Private i_lclNoofChartPoints As Short
	Private i_lclChartCount As Short
	Private i_lclReadingNumber As Short
	Private l_lclSampleNoAddView As Integer
	Private b_lclXChart As Boolean
	Private b_lclChkPrint As Boolean
	Private Const NUMBEROFINTERVALS As Short = 20
	Private i_lclXPrevious As Short
	Private d_lclXMeanAggr As Double
	Private d_lclUCLXBar As Double
	Private d_lclLCLXBar As Double
	Private s_lclOneSideInd As String
	Private s_lclPixelRatioX As String
	Private s_lclPixelRatioY As String
	Private d_lclStdDev As Double
	
	Private s_lclWONoToClsGeneral As String
	Private s_lclPartNoToClsGeneral As String
	Private s_lclProcessToClsGeneral As String
	Private s_lclStationNumber As String
	Private s_lclBatchNoToClsGeneral As String
	Private s_lclMachineToClsGeneral As String
	Private i_lclGraphFillStyle As Short
	Private b_lclHomogenizeOption As Boolean
	Private i_lclArrHomogenizedPoints() As Short
	
	Private s_lclRBar As String
	
	' Declare Globale Specification Colour Variables
	' Grah Colour
	Private c_lclFirstColor As System.Drawing.Color
	Private c_lclSecondColor As System.Drawing.Color
	Private c_lclThirdColor As System.Drawing.Color
	Private c_lclFourthColor As System.Drawing.Color
	
	Private s_lclarrCntOfClsInterval() As Single
	Private d_lclUpperTol As Double
	Private s_lclXMax As String
	Private d_lclLowerTol As Double
	Private s_lclXMin As String
	Private s_lclClassWidth As String
	
	'For Generating PDF
	Private b_lclGeneratePDF As Boolean
	Private b_lclSendGeneratedPDF As Boolean
	Private b_lclDirectPDFSend As Boolean
	Private b_lclPrintMenu As Boolean
	Private s_lclNominalValue As String
	
	'Warning counters
	Private i_lclLessThanLTCount As Short
	Private i_lclGreaterThanUTCount As Short
	Private i_lclSuccessChi As Short
	Private i_lclSuccessAD As Short
	
	Private b_lclPerformNormality As Boolean
	
	Private s_lclIncrementValue As Single
	Private i_lclSinglePointPlot As Short
	
	Private d_lclTrendXPos As Double
	Private d_lclTrendYPos As Double
	Private d_lclHeight As Double
	Private d_lclWidth As Double
	Private d_lclEscapement As Double
	Private d_lclOrientation As Double
	Private d_lclWeight As Double
	Private i_lclAlign As Short
	
	Private b_lclChart As Boolean
	Private b_lclMeasurement As Boolean
	Private b_lclCombine As Boolean
	
	Private d_lclLastCpValue As Double
	Private d_lclLastCpkValue As Double
	Private d_lclLastPpValue As Double
	Private d_lclLastPpkValue As Double
	Private d_lclD2 As Double
	
	Private i_lclRedCount As Short
	Private i_lclGreenCount As Short
	Private i_lclYellowCount As Short
	Private i_lclCurrentRow As Short
	Private b_lclApproveSetting As Boolean
	Private b_lclApproveRun As Boolean
	Private b_lclDisplaySignal As Boolean
	Private b_lclSignalPassed As Boolean
	Private b_lclAutomatic As Boolean
	Private b_lclKeyMouseDown As Boolean
	Private s_lclAckChannelNo As String
	
	'IndvPC
	Private s_lclCalcMethod As String
	
	''' <summary>
	''' Resets every point array and out-of-spec array of the current chart slot to a single element
	''' at index 0. c_ChartData and c_RChartData must already be dimensioned past i_lclChartIndex.
	''' An out-of-range index jumps to the handler, and arrays reset before the failure stay reset.
	''' </summary>
	Public Sub ArrayInitialiseToZero()
		On Error GoTo ErrHandler
		Err.Clear()
		
		' ReDim without Preserve discards the previous contents; the one element left holds its
		' type's default value.
		ReDim c_ChartData(i_lclChartIndex).BelowOutSpecYPosG(0)
		ReDim c_ChartData(i_lclChartIndex).BelowOutSpecYPosL(0)
		ReDim c_ChartData(i_lclChartIndex).BelowOutSpecValues(0)
		ReDim c_ChartData(i_lclChartIndex).BelowOutSpecXPosG(0)
		ReDim c_ChartData(i_lclChartIndex).BelowOutSpecXPosL(0)
		ReDim c_ChartData(i_lclChartIndex).OutSpecYPosG(0)
		ReDim c_ChartData(i_lclChartIndex).OutSpecYPosL(0)
		ReDim c_ChartData(i_lclChartIndex).OutSpecValues(0)
		ReDim c_ChartData(i_lclChartIndex).OutSpecXPosG(0)
		ReDim c_ChartData(i_lclChartIndex).OutSpecXPosL(0)
		
		ReDim c_ChartData(i_lclChartIndex).samplenos(0)
		ReDim c_ChartData(i_lclChartIndex).XBarValues(0)
		ReDim c_ChartData(i_lclChartIndex).XPosG(0)
		ReDim c_ChartData(i_lclChartIndex).XPosL(0)
		ReDim c_ChartData(i_lclChartIndex).YPosG(0)
		ReDim c_ChartData(i_lclChartIndex).YPosL(0)
		
		' The second chart structure is reset only for its basic point arrays, with no out-of-spec
		' arrays.
		ReDim c_RChartData(i_lclChartIndex).samplenos(0)
		ReDim c_RChartData(i_lclChartIndex).XBarValues(0)
		ReDim c_RChartData(i_lclChartIndex).XPosG(0)
		ReDim c_RChartData(i_lclChartIndex).XPosL(0)
		ReDim c_RChartData(i_lclChartIndex).YPosG(0)
		ReDim c_RChartData(i_lclChartIndex).YPosL(0)
		
		Exit Sub
		
' The error is shown and not rethrown, so the caller cannot tell a partial reset from a full one.
ErrHandler: 
		Call DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
	''' <summary>
	''' Returns Decval as text with exactly Precision digits after g_DecimalSep, padding with zeros
	''' or rounding. With "." as the separator, 2.5 at precision 3 gives "2.500", 3 at precision 2
	''' gives "3.00", and 1.23456 at precision 2 gives "1.23".
	''' </summary>
	Public Function DecToString(ByRef Decval As Double, ByRef Precision As Short) As String
		On Error GoTo ErrHandler
		Err.Clear()
		
		Dim i_lclNoOfDec As Short
		Dim s_lclSpc As String
		Dim s_lclDecVal As String
		
		i_lclNoOfDec = 0
		s_lclDecVal = CStr(Decval)
		' Precision 0 returns the CStr text unchanged, even when it has decimals.
		If Precision = 0 Then
			DecToString = s_lclDecVal
			Exit Function
		End If
		' The decimal count is the length after the separator: "2.5" puts the separator at
		' position 2, so 3 - 2 = 1 decimal.
		i_lclNoOfDec = InStr(1, s_lclDecVal, g_DecimalSep)
		
		
		If i_lclNoOfDec <> 0 Then
			i_lclNoOfDec = Len(s_lclDecVal) - i_lclNoOfDec
		End If
		
		If i_lclNoOfDec > Precision Then
			' Math.Round with a digit count rounds a midpoint to the even digit. The "F" format
			' writes the current culture's separator rather than g_DecimalSep.
			DecToString = System.Math.Round(CDbl(s_lclDecVal), Precision).ToString("F" & Precision)
			Exit Function
		ElseIf i_lclNoOfDec = 0 Then 
			DecToString = s_lclDecVal & g_DecimalSep & New String("0"c, Precision)
			Exit Function
		Else
			' With fewer decimals than wanted, the text is padded with Precision minus the
			' existing count of zeros, e.g. 1 zero for "2.55" at precision 3.
			s_lclSpc = New String("0"c, Precision - i_lclNoOfDec)
			DecToString = s_lclDecVal & s_lclSpc
			Exit Function
		End If
		
' On error the function result stays Nothing after the message is shown.
ErrHandler: 
		Call DisplayError(Err.Number, Err.Description, "", "")
	End Function
	
	''' <summary>
	''' Returns the SQL text that selects a job parameter's readings timed between sample 1 and
	''' sample 5. Returns an empty string when there are fewer than five reading rows or none fall
	''' inside that window. The query run here only checks that the SQL yields rows; the caller runs
	''' the returned text itself.
	''' </summary>
	Private Function ExtractApprovedReading(ByRef l_JobSrNo As Integer, ByRef s_PartParaCode As String) As String
		On Error GoTo ErrHandler
		Err.Clear()
		Dim dateStart As Date
		Dim timeStart As String
		Dim datEnd As Date
		Dim timeEnd As String
		Dim dsCount As DataSet
		Dim ds1 As DataSet
		Dim ds3 As DataSet
		Dim ds2 As DataSet
		Dim Sql As String
		Dim sqlChk As String
		Dim i As Integer
		Dim dateEnd As String
		
		Dim joinCondition As String
		Dim timeFormat As String
		Dim dateStr As String
		
		Dim Table As String
		' Used in the Access branches to normalise stored times before comparing them.
		timeFormat = "long time"
		
		' History charts read from HistoryJobReading; every other chart type reads JobReading.
		If gblChartType = "HISTR" Then
			Table = "HistoryJobReading"
		Else
			Table = "JobReading"
		End If
		' Check that readings exists else do not proceed
		sqlChk = " Select Count(SampleNo) from " & Table & " where JobSerialno= " & l_JobSrNo & " and  partparacode= '" & Replace(s_PartParaCode, "'", "''") & "'"
		
		'----------------------------------------------------------------------
		'This is required for querying the go no go readings of a job. This will
		'display the sample number and all the readings belonging to each sample
		'----------------------------------------------------------------------
		dsCount = DataSetReturn(sqlChk)
		' rowcount stays 0 when the count query returns no row. COUNT(SampleNo) counts reading
		' rows, not distinct samples.
		Dim rowcount As Short
		
		If dsCount.Tables(0).Rows.Count > 0 Then
			rowcount = CShort(dsCount.Tables(0).Rows(0).Item(0).ToString)
		End If
		' Five reading rows are needed before a window is built; otherwise the result is an empty
		' string.
		If rowcount >= 5 Then
			' The part parameter here comes from the s_lclPartParaCode field, so that field must
			' be set before the call. Ordering by sample and then reading serial means later rows
			' of a sample overwrite earlier ones in the loop below.
			Sql = "Select SampleNo,Reading,ReadingDate,ReadingTime from " & Table & " where JobSerialno= " & l_JobSrNo & " and  partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "' order by sampleno, ReadingSerialNo"
			
			ds1 = DataSetReturn(Sql)
			For i = 0 To ds1.Tables(0).Rows.Count - 1
				' For sample 1 the last row in reading order sets the start, e.g. readings at
				' 10:00:05 and 10:02:40 give a start of 10:02.
				If CDbl(ds1.Tables(0).Rows(i).Item("SampleNo").ToString) = 1 Then
					dateStart = CDate(ds1.Tables(0).Rows(i).Item("ReadingDate").ToString)
					' Formatting to hours and minutes first drops the seconds, so 14:35:27 becomes
					' "02:35 PM" and then "02:35:00 PM", and the window starts on the whole
					' minute.
					timeStart = VB6.Format(VB6.Format(ds1.Tables(0).Rows(i).Item("ReadingTime").ToString, "hh:mm AM/PM"), "hh:mm:ss AM/PM")
				End If
				If CDbl(ds1.Tables(0).Rows(i).Item("SampleNo").ToString) = 5 Then
					datEnd = CDate(ds1.Tables(0).Rows(i).Item("ReadingDate").ToString)
					' The end time keeps the raw column text with its seconds, and again the last
					' reading of sample 5 wins.
					timeEnd = ds1.Tables(0).Rows(i).Item("ReadingTime").ToString
				End If
			Next 
			joinCondition = ""
			' Compact hour-minute-second strings used only by the DB2 branches.
			dateStr = VB6.Format(timeStart, "HHMMSS")
			dateEnd = VB6.Format(timeEnd, "HHMMSS")
			' Each row carries i_lclPrectCounter as its first column and the station number as a
			' literal last column, with date and time joined into JRDateTime. The job number comes
			' from the l_lclJobSerialNumber field, not from the parameter.
			Sql = " Select " & i_lclPrectCounter & ",SampleNo, Reading, Format(ReadingDate, 'DD-MMM-YYYY') + ' ' +  Format(ReadingTime,'Hh:mm:ss AM/PM' )  as JRDateTime,'" & Replace(s_lclStationNo, "'", "''") & "'  from " & Table & " where JobSerialno= " & l_lclJobSerialNumber & " and  partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "'"
			' A window that spans days keeps rows on the start date at or after timeStart, rows on
			' the end date at or before timeEnd, and rows on any date strictly between. For
			' example, sample 1 on day 3 at 22:00 and sample 5 on day 5 at 01:00 keep day 3 after
			' 22:00, all of day 4, and day 5 up to 01:00.
			If dateStart <> datEnd Then
				' The double parenthesis opened here groups the three alternatives, and its outer
				' half is closed after the between-dates clause, so each backend branch must close
				' only its own inner groups.
				joinCondition = joinCondition & " and ((ReadingDate = " & ChangeDateFormat(dateStart)
				' Access compares times after reformatting ReadingTime as a long time and
				' converting both sides with CDate.
				If gblBackEnd = "ACCESS" Then
					joinCondition = joinCondition & " and  cdate(format(ReadingTime,'" & timeFormat & "')) >=  cdate('" & timeStart & "')) or (ReadingDate = " & ChangeDateFormat(datEnd) & " and  cdate(format(ReadingTime,'" & timeFormat & "')) <=  cdate('" & timeEnd & "'))"
				ElseIf gblBackEnd = "ORACLE" Then 
					joinCondition = joinCondition & " and  to_date('01/01/2002'||sampletime, 'dd/mm/yyyy hh:mi:ss pm') >=  to_date('01/01/2002'||'" & timeStart & "',  'dd/mm/yyyy hh:mi:ss am')) or  (ReadingDate = " & ChangeDateFormat(datEnd) & " and  to_date('01-01-2002'||sampletime,  'dd/mm/yyyy hh:mi:ss pm') <=  to_date('01/01/2002'||'" & timeEnd & "',  'dd/mm/yyyy hh:mi:ss am')) "
				ElseIf gblBackEnd = "DB2" Then 
					' The comparison for each bound comes from DB2TimeBulider, built from the
					' compact time strings.
					joinCondition = joinCondition & " and " & DB2TimeBulider("ReadingTime", dateStr) & ")"
					joinCondition = joinCondition & " OR (ReadingDate = " & ChangeDateFormat(datEnd)
					joinCondition = joinCondition & " And " & DB2TimeBulider("ReadingTime", dateEnd) & ")"
				Else
					' Any other backend value falls through to this branch, which compares with
					' CONVERT(datetime, ..., 109).
					joinCondition = joinCondition & " and  convert(datetime,ReadingTime,109) >=  convert(datetime,'" & timeStart & "',109))  or (ReadingDate = " & ChangeDateFormat(datEnd) & " and convert(datetime,ReadingTime,109) <=  convert(datetime,'" & timeEnd & "',109))"
				End If
				joinCondition = joinCondition & " or (ReadingDate > " & ChangeDateFormat(dateStart) & " and ReadingDate < " & ChangeDateFormat(datEnd) & "))"
			End If
			' In a same-day window both bounds apply to that one date; no grouping is needed
			' because every condition is joined with AND.
			If dateStart = datEnd Then
				joinCondition = joinCondition & " and ReadingDate = " & ChangeDateFormat(dateStart)
				If gblBackEnd = "ACCESS" Then
					joinCondition = joinCondition & " and  cdate(format(ReadingTime, '" & timeFormat & "')) >=  cdate('" & timeStart & "') and  cdate(format(ReadingTime,'" & timeFormat & "')) <= cdate('" & timeEnd & "')"
				ElseIf gblBackEnd = "ORACLE" Then 
					joinCondition = joinCondition & " and  to_date('01/01/2002'||sampletime, 'dd/mm/yyyy hh:mi:ss pm') >=  to_date('01/01/2002'||'" & timeStart & "',  'dd/mm/yyyy hh:mi:ss am') and  to_date('01-01-2002'||sampletime,  'dd/mm/yyyy hh:mi:ss pm') <=  to_date('01/01/2002'||'" & timeEnd & "',  'dd/mm/yyyy hh:mi:ss am') "
				ElseIf gblBackEnd = "DB2" Then 
					joinCondition = joinCondition & " and " & DB2TimeBulider("ReadingTime", dateStr)
					joinCondition = joinCondition & " And " & DB2TimeBulider("ReadingTime", dateEnd)
				Else
					joinCondition = joinCondition & " and  convert(datetime,ReadingTime, 109) >=  convert(datetime,'" & timeStart & "',109) and  convert(datetime,ReadingTime,109) <=  convert(datetime,'" & timeEnd & "',109)"
				End If
			End If
			
			
			' The window conditions follow the job and parameter filters, so they narrow that
			' match.
			Sql = Sql & joinCondition & " order by sampleno"
			
			' The rows are only checked for existence; the data is discarded and the SQL text is
			' returned.
			ds2 = DataSetReturn(Sql)
			
			If ds2.Tables(0).Rows.Count > 0 Then
				ExtractApprovedReading = Sql
			End If
			
			If ds2.Tables(0).Rows.Count = 0 Then
				ExtractApprovedReading = ""
			End If
		Else
			ExtractApprovedReading = ""
		End If
		If Not dsCount Is Nothing Then dsCount.Dispose()
		If Not ds1 Is Nothing Then ds1.Dispose()
		If Not ds3 Is Nothing Then ds3.Dispose()
		If Not ds2 Is Nothing Then ds2.Dispose()
		
		Exit Function
		
' After the message, the result is left as Nothing, which VB's string = comparison treats as equal
' to an empty string.
ErrHandler: 
		Call DisplayError(Err.Number, Err.Description, "", "")
	End Function
End Class
