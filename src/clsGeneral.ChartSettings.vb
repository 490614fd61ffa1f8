' Receives chart settings and results from calling code through write-only properties, and keeps
' each one in a class-level field that the rest of clsGeneral reads. Every setter follows one
' pattern: it installs an error handler, assigns the incoming value to its field unchanged, and
' leaves with Exit Property. On a runtime error it reports through DisplayError, tagged with
' "clsGeneral" and the property name plus ".set". No setter validates, converts or range-checks
' its value, and none reads another property, so they can be called in any order. Each field
' simply holds the last value written, and two pairs of properties write the same field, so the
' later call of each pair wins.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Class clsGeneral


	''' <summary>
	''' The value is stored as given. An empty string or Nothing is kept without complaint because
	''' the setter makes no check.
	''' </summary>
	Public WriteOnly Property CurrentChart() As String
		Set(ByVal Value As String)
			' The handler only covers statements inside this setter. A value that cannot be
			' converted to the property type fails at the call site, before this line runs, so
			' that failure is never reported through DisplayError here.
			On Error GoTo ERR_CurrentChart
			
			s_lclCurrentChart = Value
			
			' Exit Property keeps a successful assignment from falling through into the handler
			' label. Without it, DisplayError would be called on every set with an Err.Number of
			' 0. Every setter below repeats this same layout.
			Exit Property
ERR_CurrentChart: 
			' The last argument names the member as "CurrentChart.set", so a reported error can be
			' traced to this setter. Keep these labels in step with the property names if a
			' property is renamed.
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "CurrentChart.set")
		End Set
	End Property
	
	''' <summary>
	''' Short limits the value to -32768 through 32767, so a count such as 40000 cannot be passed
	''' here. SampleCountChart and NoOfReadings take Integer instead.
	''' </summary>
	Public WriteOnly Property TotalReadingsValue() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_TotalReadingsValue
			
			i_lclTotalReadingsValue = Value
			
			Exit Property
ERR_TotalReadingsValue: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "TotalReadingsValue.set")
		End Set
	End Property
	
	Public WriteOnly Property SampleSizeChart() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_SampleSizeChart
			
				i_lclSampleSizeChart = Value
			
			Exit Property
ERR_SampleSizeChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "SampleSizeChart.set")
		End Set
	End Property
	
	''' <summary>
	''' Integer gives this count a wider range than the Short-typed chart counts around it, up to
	''' 2147483647.
	''' </summary>
	Public WriteOnly Property SampleCountChart() As Integer
		Set(ByVal Value As Integer)
			On Error GoTo ERR_SampleCountChart
			
				l_lclSampleCountChart = Value
			
			Exit Property
ERR_SampleCountChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "SampleCountChart.set")
		End Set
	End Property
	
	Public WriteOnly Property FirstTime() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_FirstTime
			
				b_lclFirstTime = Value
			
			Exit Property
ERR_FirstTime: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "FirstTime.set")
		End Set
	End Property
	
	''' <summary>
	''' The property name and the field it fills differ: the value lands in i_lclPrecisionIndChart.
	''' Search for that field, not the property name, when tracing where the value is used.
	''' </summary>
	Public WriteOnly Property PrecisionChart() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_PrecisionChart
			
				i_lclPrecisionIndChart = Value
			
			Exit Property
ERR_PrecisionChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "PrecisionChart.set")
		End Set
	End Property
	
	Public WriteOnly Property XBarSums() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_XBarSums
			
			d_lclXBarSums = Value
			
			Exit Property
ERR_XBarSums: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "XBarSums.set")
		End Set
	End Property
	
	''' <summary>
	''' The tab number is stored in i_lclTabNo, whose name does not match the property name.
	''' </summary>
	Public WriteOnly Property CurrentTab() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_CurrentTab
			
			i_lclTabNo = Value
			
			Exit Property
ERR_CurrentTab: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "CurrentTab.set")
		End Set
	End Property
	
	Public WriteOnly Property DisplayCtrl() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_DisplayCtrl
			
			i_lclDisplayCtrl = Value
			
			Exit Property
ERR_DisplayCtrl: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "DisplayCtrl.set")
		End Set
	End Property
	
	''' <summary>
	''' Like ChartCount below, this point count is a Short, so the 32767 ceiling described at
	''' TotalReadingsValue applies here too.
	''' </summary>
	Public WriteOnly Property NoofChartPoints() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_NoofChartPoints
			
				i_lclNoofChartPoints = Value
			
			Exit Property
ERR_NoofChartPoints: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "NoofChartPoints.set")
		End Set
	End Property
	
	Public WriteOnly Property ChartCount() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_ChartCount
			
				i_lclChartCount = Value
			
			Exit Property
ERR_ChartCount: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "ChartCount.set")
		End Set
	End Property
	
	''' <summary>
	''' The label is spelled ERR_ChkPrint while the property is Chkprint. Visual Basic labels are
	''' case-insensitive, so the On Error target and the label still match.
	''' </summary>
	Public WriteOnly Property Chkprint() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_ChkPrint
			
			b_lclChkPrint = Value
			
			Exit Property
ERR_ChkPrint: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "ChkPrint.set")
		End Set
	End Property
	
	Public WriteOnly Property XChart() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_XChart
			
				b_lclXChart = Value
			
			Exit Property
ERR_XChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "XChart.set")
		End Set
	End Property
	
	Public WriteOnly Property XMeanAggr() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_XMeanAggr
			
			d_lclXMeanAggr = Value
			
			Exit Property
ERR_XMeanAggr: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "XMeanAggr.set")
		End Set
	End Property
	
	''' <summary>
	''' Limit values are stored exactly as passed. Nothing here checks that the UCLXBar value lies
	''' above the LCLXBar value, or UCLs above LCLs, so the caller must supply consistent pairs.
	''' </summary>
	Public WriteOnly Property UCLXBar() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_UCLXBar
			
			d_lclUCLXBar = Value
			
			Exit Property
ERR_UCLXBar: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "UCLXBar.set")
		End Set
	End Property
	
	Public WriteOnly Property LCLXBar() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_LCLXBar
			
			d_lclLCLXBar = Value
			
			Exit Property
ERR_LCLXBar: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "LCLXBar.set")
		End Set
	End Property

	Public WriteOnly Property UCLs() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_UCLs
			
				d_lclUCLs = Value
			Exit Property
ERR_UCLs: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "UCLs.set")
		End Set
	End Property
	
	Public WriteOnly Property LCLs() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_LCLs
			
				d_lclLCLs = Value
			
			Exit Property
ERR_LCLs: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "LCLs.set")
		End Set
	End Property
	
	''' <summary>
	''' OneSideIndChart and OneSideIndForChart further down both write s_lclOneSideInd. Whichever of
	''' the two is set last is the value the class sees.
	''' </summary>
	Public WriteOnly Property OneSideIndChart() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_OneSideIndChart
			
				s_lclOneSideInd = Value
			
			Exit Property
ERR_OneSideIndChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "OneSideIndChart.set")
		End Set
	End Property
	
	''' <summary>
	''' Pixel ratios are kept as text, as are XMax, XMin, ClassWidth, RBar and NominalValue further
	''' down. No parsing happens in these setters, so a malformed number is not detected when it is
	''' stored.
	''' </summary>
	Public WriteOnly Property PixelRatioX() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_PixelRatioX
			
				s_lclPixelRatioX = Value
			
			Exit Property
ERR_PixelRatioX: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "PixelRatioX.set")
		End Set
	End Property
	
	Public WriteOnly Property PixelRatioY() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_PixelRatioY
			
				s_lclPixelRatioY = Value
			
			Exit Property
ERR_PixelRatioY: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "PixelRatioY.set")
		End Set
	End Property
	
	Public WriteOnly Property StdDev() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_StdDev
			
			d_lclStdDev = Value
			
			Exit Property
ERR_StdDev: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "StdDev.set")
		End Set
	End Property
	
	''' <summary>
	''' The FromChart and Desc setters each copy into a field whose name ends in ToClsGeneral. For
	''' example, BatchNoFromChart fills s_lclBatchNoToClsGeneral and MachineDesc fills
	''' s_lclMachineToClsGeneral.
	''' </summary>
	Public WriteOnly Property BatchNoFromChart() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_BatchNoFromChart
			
			s_lclBatchNoToClsGeneral = Value
			
			Exit Property
ERR_BatchNoFromChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "BatchNoFromChart.set")
		End Set
	End Property
	
	Public WriteOnly Property MachineDesc() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_MachineDesc
			
			s_lclMachineToClsGeneral = Value
			
			Exit Property
ERR_MachineDesc: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "MachineDesc.set")
		End Set
	End Property
	
	Public WriteOnly Property ProcessDesc() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_ProcessDesc
			
			s_lclProcessToClsGeneral = Value
			
			Exit Property
ERR_ProcessDesc: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "ProcessDesc.set")
		End Set
	End Property
	
	''' <summary>
	''' The date arrives as a String and is kept verbatim, so its format is whatever the caller
	''' produced. No date parsing or validation occurs here.
	''' </summary>
	Public WriteOnly Property WorkOrderDate() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_WorkOrderDate
			
				s_lclDateWorkOrderDate = Value
			
			Exit Property
ERR_WorkOrderDate: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "WorkOrderDate.set")
		End Set
	End Property
	
	Public WriteOnly Property PartNoFromChart() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_PartNoFromChart
			
			s_lclPartNoToClsGeneral = Value
			
			Exit Property
ERR_PartNoFromChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "PartNoFromChart.set")
		End Set
	End Property
	
	Public WriteOnly Property WorkOrderNoFromChart() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_WorkOrderNoFromChart
			
			s_lclWONoToClsGeneral = Value
			
			Exit Property
ERR_WorkOrderNoFromChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "WorkOrderNoFromChart.set")
		End Set
	End Property
	
	Public WriteOnly Property HomogenizeOption() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_HomogenizeOption
			
			b_lclHomogenizeOption = Value
			
			Exit Property
ERR_HomogenizeOption: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "HomogenizeOption.set")
		End Set
	End Property
	
	Public WriteOnly Property RBar() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_RBar
			
			s_lclRBar = Value
			
			Exit Property
ERR_RBar: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "RBar.set")
		End Set
	End Property
	
	Public WriteOnly Property GraphFillStyle() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_GraphFillStyle
			
			i_lclGraphFillStyle = Value
			
			Exit Property
ERR_GraphFillStyle: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "GraphFillStyle.set")
		End Set
	End Property
	
	''' <summary>
	''' This setter takes a whole Single array in one assignment. Because the property has no
	''' getter, code outside the class cannot read the stored array back.
	''' </summary>
	Public WriteOnly Property ArrCntOfClsInterval() As Single()
		Set(ByVal Value As Single())
			On Error GoTo ERR_ArrCntOfClsInterval
			
			' VB6.CopyArray stores a copy rather than the caller's array reference. Later changes
			' the caller makes to its own array therefore do not alter s_lclarrCntOfClsInterval.
			s_lclarrCntOfClsInterval = VB6.CopyArray(Value)
			
			Exit Property
ERR_ArrCntOfClsInterval: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "ArrCntOfClsInterval.set")
		End Set
	End Property
	
	''' <summary>
	''' The tolerance values are Doubles, while XMax and XMin next to them are Strings. Nothing here
	''' checks that UpperTol exceeds LowerTol.
	''' </summary>
	Public WriteOnly Property UpperTol() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_UpperTol
			
				d_lclUpperTol = Value
			
			Exit Property
ERR_UpperTol: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "UpperTol.set")
		End Set
	End Property
	
	Public WriteOnly Property XMax() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_XMax
			
			s_lclXMax = Value
			
			Exit Property
ERR_XMax: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "XMax.set")
		End Set
	End Property
	
	Public WriteOnly Property LowerTol() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_LowerTol
			
				d_lclLowerTol = Value
			
			Exit Property
ERR_LowerTol: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "LowerTol.set")
		End Set
	End Property
	
	Public WriteOnly Property XMin() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_XMin
			
			s_lclXMin = Value
			
			Exit Property
ERR_XMin: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "XMin.set")
		End Set
	End Property
	
	Public WriteOnly Property ClassWidth() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_ClassWidth
			
			s_lclClassWidth = Value
			
			Exit Property
ERR_ClassWidth: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "ClassWidth.set")
		End Set
	End Property
	
	''' <summary>
	''' GeneratePDF, SendGeneratedPDF and DirectPDFSend each set a separate field. Setting one of
	''' these flags does not change the other two.
	''' </summary>
	Public WriteOnly Property GeneratePDF() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_GeneratePDF
			
			b_lclGeneratePDF = Value
			
			Exit Property
ERR_GeneratePDF: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "GeneratePDF.set")
		End Set
	End Property
	
	Public WriteOnly Property SendGeneratedPDF() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_SendGeneratedPDF
			
			b_lclSendGeneratedPDF = Value
			
			Exit Property
ERR_SendGeneratedPDF: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "SendGeneratedPDF.set")
		End Set
	End Property
	
	Public WriteOnly Property DirectPDFSend() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_DirectPDFSend
			
			
			b_lclDirectPDFSend = Value
			
			
			
			Exit Property
ERR_DirectPDFSend: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "DirectPDFSend.set")
		End Set
	End Property
	
	Public WriteOnly Property PrintMenu() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_PrintMenu
			
				b_lclPrintMenu = Value
			
			Exit Property
ERR_PrintMenu: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "PrintMenu.set")
		End Set
	End Property
	
	''' <summary>
	''' Mean is kept as a Double alongside StdDev above. This setter does no arithmetic on either
	''' value; it only stores Mean.
	''' </summary>
	Public WriteOnly Property Mean() As Double
		Set(ByVal Value As Double)
			On Error GoTo ERR_Mean
			
                d_lclMean = Value
			
			Exit Property
ERR_Mean: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "Mean.set")
		End Set
	End Property
	
	Public WriteOnly Property NominalValue() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_NominalValue
			
			s_lclNominalValue = Value
			
			Exit Property
ERR_NominalValue: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "NominalValue.set")
		End Set
	End Property
	
	''' <summary>
	''' This setter writes the same s_lclOneSideInd field as OneSideIndChart, so the two properties
	''' overwrite each other.
	''' </summary>
	Public WriteOnly Property OneSideIndForChart() As String
		Set(ByVal Value As String)
			On Error GoTo ERR_OneSideIndForChart
			
			s_lclOneSideInd = Value
			
			Exit Property
ERR_OneSideIndForChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "OneSideIndForChart.set")
		End Set
	End Property
	
	''' <summary>
	''' NoOfReadings uses Integer, giving it a wider range than the Short count properties that
	''' follow.
	''' </summary>
	Public WriteOnly Property NoOfReadings() As Integer
		Set(ByVal Value As Integer)
			On Error GoTo ERR_NoOfReadings
			
			l_lclNoOfReadings = Value
			
			Exit Property
ERR_NoOfReadings: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "NoOfReadings.set")
		End Set
	End Property
	
	Public WriteOnly Property LessThanLTCount() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_LessThanLTCount
			
			i_lclLessThanLTCount = Value
			
			Exit Property
ERR_LessThanLTCount: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "LessThanLTCount.set")
		End Set
	End Property
	
	''' <summary>
	''' LessThanLTCount and this property both write i_lclLessThanLTCount, so the later call
	''' replaces the earlier value.
	''' </summary>
	Public WriteOnly Property LessThanLTCountForChart() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_LessThanLTCountForChart
			
			i_lclLessThanLTCount = Value
			
			Exit Property
ERR_LessThanLTCountForChart: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "LessThanLTCountForChart.set")
		End Set
	End Property
	
	Public WriteOnly Property GreaterThanUTCount() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_GreaterThanUTCount
			
			i_lclGreaterThanUTCount = Value
			
			Exit Property
ERR_GreaterThanUTCount: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "GreaterThanUTCount.set")
		End Set
	End Property
	
	''' <summary>
	''' Zero or negative class counts are accepted as is, because the setter applies no lower bound
	''' to i_lclNoOfClasses.
	''' </summary>
	Public WriteOnly Property NoOfClasses() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_NoOfClasses
			
			i_lclNoOfClasses = Value
			Exit Property
ERR_NoOfClasses: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "NoOfClasses.set")
		End Set
	End Property
	
	''' <summary>
	''' SuccessChi and SuccessAD are Short rather than Boolean, so each stored value can hold more
	''' than two distinct states.
	''' </summary>
	Public WriteOnly Property SuccessChi() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_SuccessChi
			
			i_lclSuccessChi = Value
			
			Exit Property
ERR_SuccessChi: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "SuccessChi.set")
		End Set
	End Property
	
	Public WriteOnly Property SuccessAD() As Short
		Set(ByVal Value As Short)
			On Error GoTo ERR_SuccessAD
			
			i_lclSuccessAD = Value
			
			Exit Property
ERR_SuccessAD: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "SuccessAD.set")
		End Set
	End Property
	
	''' <summary>
	''' PerformNormality only records a flag. Storing it does not by itself run anything else in
	''' this file.
	''' </summary>
	Public WriteOnly Property PerformNormality() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo ERR_PerformNormality
			
			b_lclPerformNormality = Value
			
			Exit Property
ERR_PerformNormality: 
			Call DisplayError(Err.Number, Err.Description, "clsGeneral", "PerformNormality.set")
		End Set
	End Property
End Class
