Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Friend Class clsGeneral

    ''' <summary>
    ''' These two properties are read-only and have no setter here. They return 0 until s_lclInterx
    ''' and s_lclIntery are assigned.
    ''' </summary>
    Public ReadOnly Property IntersectX() As Single
        Get
            ' Each accessor here follows the same pattern: On Error GoTo sends any run-time error
            ' to a label that calls DisplayError, and execution then runs on to the end of the
            ' accessor, so the caller never receives an exception.
            On Error GoTo ErrHandler
            IntersectX = s_lclInterx
            ' Exit Property keeps a successful read from falling into the handler below; without
            ' it DisplayError would run on every access, with Err.Number 0.
            Exit Property
ErrHandler:
            ' When the handler runs, the property name was never assigned, so the getter returns
            ' the Single default of 0 and a caller cannot tell a reported failure from an unset
            ' value.
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    Public ReadOnly Property IntersectY() As Single
        Get
            On Error GoTo ErrHandler
            IntersectY = s_lclIntery
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public WriteOnly Property HistoryChart() As Boolean
        Set(ByVal value As Boolean)
            On Error GoTo err_HistoryChart
            ' The flag goes into b_lclHistoryChart, a different field from b_lclHistoryForm
            ' written by HistoryForm, so setting one leaves the other unchanged. Like most setters
            ' in this part it has no getter, so the value cannot be read back through the
            ' property.
            b_lclHistoryChart = value
            Exit Property
err_HistoryChart:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    ''' <summary>
    ''' A Short is used here to match i_lclDegreeOfFreedom, so the value is never widened.
    ''' </summary>
    Public ReadOnly Property DegreeOfFreedom() As Short
        Get
            On Error GoTo ErrHandler
            DegreeOfFreedom = i_lclDegreeOfFreedom
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property


    Public ReadOnly Property ConfidenceLevel() As Double
        Get
            On Error GoTo ErrHandler
            ' The stored field is returned as it is, with no rounding, unlike ADVal and CVVal,
            ' which pass their values through FormatNumber.
            ConfidenceLevel = d_lclConfidenceLevel
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get

    End Property

    Public ReadOnly Property ChiSquareVal() As Double
        Get
            On Error GoTo ErrHandler
            ' d_lclCalChiSquare is returned at full Double precision, while ADVal and CVVal are
            ' cut to 13 decimals, so these statistics can differ in precision when compared side
            ' by side.
            ChiSquareVal = d_lclCalChiSquare
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property



    Public ReadOnly Property PpByNonParametric() As Double
        Get
            On Error GoTo ErrHandler
            ' This getter and the Box-Cox getters below each return only their own field and
            ' compute nothing at read time. Each gives 0 until its field is assigned, and reading
            ' one never updates another.
            PpByNonParametric = d_lclPpNonParametric
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public ReadOnly Property PpkByNonParametric() As Double
        Get
            On Error GoTo ErrHandler
            PpkByNonParametric = d_lclPpkNonParametric
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public ReadOnly Property CpByBoxCox() As Double
        Get
            On Error GoTo ErrHandler
            CpByBoxCox = d_lclCpBoxCox
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public ReadOnly Property CpkByBoxCox() As Double
        Get
            On Error GoTo ErrHandler
            CpkByBoxCox = d_lclCpkBoxCox
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public ReadOnly Property PpByBoxCox() As Double
        Get
            On Error GoTo ErrHandler
            PpByBoxCox = d_lclPpBoxCox
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public ReadOnly Property PpkByBoxCox() As Double
        Get
            On Error GoTo ErrHandler
            PpkByBoxCox = d_lclPpkBoxCox
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public ReadOnly Property OptimizedLamda() As Double
        Get
            On Error GoTo ErrHandler
            OptimizedLamda = d_lclOptimizedLamda
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    ''' <summary>
    ''' The backing field is a Double but the property returns a Short. Option Strict Off lets the
    ''' conversion happen implicitly with banker's rounding, so 2.5 gives 2 and 3.5 gives 4. A value
    ''' outside -32768..32767 raises an overflow, which the handler reports before the property
    ''' returns 0.
    ''' </summary>
    Public ReadOnly Property NoOfReadingsForCpk() As Short
        Get
            On Error GoTo ErrHandler
            ' Banker's rounding example: a stored 31.5 becomes 32 and a stored 30.5 becomes 30.
            NoOfReadingsForCpk = d_lclNoOfReadingsForCpk
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property


    Public WriteOnly Property StdDeviation() As Double
        Set(ByVal value As Double)
            On Error GoTo err_StdDerivation
            ' d_lclStandardDeviation is shared with SqrtStandardDev, which returns it as text, so
            ' that getter gives "0" until this setter has run.
            d_lclStandardDeviation = value
            Exit Property
err_StdDerivation:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property LSLvalue() As Double
        Set(ByVal value As Double)
            On Error GoTo err_LSLvalue
            ' d_lclLSL is a different field from d_lclLSLChart written by LSLChart, and USLValue
            ' and USLChart are likewise separate, so each pair has to be set on its own.
            d_lclLSL = value
            Exit Property
err_LSLvalue:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property USLValue() As Double
        Set(ByVal value As Double)
            On Error GoTo err_USLValue
            d_lclUSL = value
            Exit Property
err_USLValue:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public ReadOnly Property GetCentPercentInspection() As String
        Get
            On Error GoTo ErrHandler
            ' s_lcl100PercentInsp is Nothing until assigned, because the String default is
            ' Nothing. In VB, comparing Nothing with "" using = gives True, so callers that test
            ' for an empty string handle both cases.
            GetCentPercentInspection = s_lcl100PercentInsp
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    ''' <summary>
    ''' This returns whatever was set through StdDeviation, converted implicitly from Double to
    ''' String. The conversion uses the current culture's decimal separator.
    ''' </summary>
    Public ReadOnly Property SqrtStandardDev() As String
        Get
            On Error GoTo ErrHandler
            SqrtStandardDev = d_lclStandardDeviation
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    ''' <summary>
    ''' FormatNumber turns the value into text rounded to 13 decimal places using the current
    ''' culture, and the result is converted back to Double. For example, 0.12345678901234567 comes
    ''' back as 0.1234567890123. Callers see the rounded value, not the stored one.
    ''' </summary>
    Public ReadOnly Property ADVal() As Double
        Get
            On Error GoTo ErrHandler
            ' If FormatNumber or the conversion of its text back to Double fails, the handler
            ' reports it and ADVal returns 0 rather than the stored value.
            ADVal = VB.FormatNumber(d_lclCalAD, 13)
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    ''' <summary>
    ''' The value is rounded to 13 decimal places by the same text round trip as ADVal.
    ''' </summary>
    Public ReadOnly Property CVVal() As Double
        Get
            On Error GoTo ErrHandler
            ' The rounding happens on every read and is never written back, so d_lclCalCV keeps
            ' its full precision inside the class.
            CVVal = VB.FormatNumber(d_lclCalCV, 13)
            Exit Property
ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public WriteOnly Property Frequency() As String
        Set(ByVal value As String)
            On Error GoTo err_Frequency
            ' Any string is accepted, including Nothing and "", with no check against a fixed set
            ' of frequencies.
            s_lclFrequency = value
            Exit Property
err_Frequency:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property HistoryForm() As Boolean
        Set(ByVal value As Boolean)
            On Error GoTo err_History
            b_lclHistoryForm = value
            Exit Property
err_History:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property TotalCharts() As Short
        Set(ByVal value As Short)
            On Error GoTo err_TotalCharts
            ' There is no check that ChartIndex is below TotalCharts, so the two can be set in
            ' either order and in any combination.
            i_lclTotalCharts = value
            Exit Property
err_TotalCharts:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property XDoubleBar() As Double
        Set(ByVal value As Double)
            On Error GoTo err_XDoubleBar
            ' Any Double is accepted. Nothing here compares it with the chart limits set by
            ' UCLChart and LCLChart.
            d_lclXDoubleBar = value
            Exit Property
err_XDoubleBar:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property NoOfReading() As Integer
        Set(ByVal value As Integer)
            On Error GoTo err_NoOfReadings
            ' l_lclNoOfReadings is a different field from d_lclNoOfReadingsForCpk, which
            ' NoOfReadingsForCpk reads, so writing here does not change that getter's result.
            l_lclNoOfReadings = value
            Exit Property
err_NoOfReadings:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property JobSerialNo() As Integer
        Set(ByVal value As Integer)
            On Error GoTo err_JobSerialNo
            ' l_lclJobSerialNumber is separate from l_lclJobSerialNumberChart set by
            ' JobSerialNumberChart, so each must be assigned through its own property.
            l_lclJobSerialNumber = value
            Exit Property
err_JobSerialNo:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property PartParaCode() As String
        Set(ByVal value As String)
            On Error GoTo err_PartParaCode
            s_lclPartParaCode = value
            Exit Property
err_PartParaCode:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property SampleCount() As Integer
        Set(ByVal value As Integer)
            On Error GoTo err_SampleNo
            ' The property is named SampleCount but stores into l_lclSampleNo. Zero and negative
            ' values are accepted unchanged.
            l_lclSampleNo = value
            Exit Property
err_SampleNo:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property SampleSize() As Integer
        Set(ByVal value As Integer)
            On Error GoTo err_SampleSize
            ' The Integer argument is stored in i_lclSampleSize. Under Option Strict Off, if that
            ' field is a narrower type, the conversion happens at run time, and an out-of-range
            ' value raises an overflow that the handler reports, leaving the field's previous
            ' value in place.
            i_lclSampleSize = value
            Exit Property
err_SampleSize:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property HomogenizedSamplesCount() As Short
        Set(ByVal value As Short)
            On Error GoTo err_HomogenizedSamples
            ' Because the parameter is Short, a caller passing a larger Integer such as 40000
            ' overflows during the conversion at the call site, before this setter runs, so this
            ' handler never reports that case.
            i_lclHomogenizedSamples = value
            Exit Property
err_HomogenizedSamples:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property OneSideInd() As String
        Set(ByVal value As String)
            On Error GoTo err_OneSidedInd
            s_lclOneSidedInd = value
            Exit Property
err_OneSidedInd:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property Precision() As String
        Set(ByVal value As String)
            On Error GoTo err_PrecisionInd
            ' A String is stored into i_lclPrecisionInd. If that field is not a String, Option
            ' Strict Off converts the text at run time, and text that cannot be converted goes to
            ' the handler with the field unchanged.
            i_lclPrecisionInd = value
            Exit Property
err_PrecisionInd:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property Canvas() As Control
        Set(ByVal value As Control)
            On Error GoTo err_Canvas
            ' A Control is a reference type, so this keeps a reference to the caller's control
            ' rather than a copy, and later changes to that control are visible through
            ' p_lclpControl.
            p_lclpControl = value
            Exit Property
err_Canvas:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property ChartIndex() As Short
        Set(ByVal value As Short)
            On Error GoTo err_ChartIndex
            i_lclChartIndex = value
            Exit Property
err_ChartIndex:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property CanvasWidth() As Short
        Set(ByVal value As Short)
            On Error GoTo err_CanvasWidth
            ' CanvasWidth, CanvasHeight and CanvasDrawWidth all take Short, so sizes are limited
            ' to 32767. Larger values overflow at the caller, and zero or negative sizes are
            ' stored without a check.
            i_lclCanvasWidth = value
            Exit Property
err_CanvasWidth:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property CanvasHeight() As Short
        Set(ByVal value As Short)
            On Error GoTo err_CanvasHeight
            i_lclCanvasHeight = value
            Exit Property
err_CanvasHeight:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property CanvasDrawWidth() As Short
        Set(ByVal value As Short)
            On Error GoTo err_CanvasDrawWidth
            i_lclCanvasDrawWidth = value
            Exit Property
err_CanvasDrawWidth:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property CanvasZoom() As Double
        Set(ByVal value As Double)
            On Error GoTo err_CanvasZoom
            ' Any Double is accepted, including 0 and negative values. Nothing here keeps the zoom
            ' within a range.
            d_lclZoom = value
            Exit Property
err_CanvasZoom:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property uom() As String
        Set(ByVal value As String)
            On Error GoTo err_Uom
            ' The unit text is stored as given, including Nothing, with no trimming or validation.
            s_lclUom = value
            Exit Property
err_Uom:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property USLChart() As Double
        Set(ByVal value As Double)
            On Error GoTo err_USLChart
            ' d_lclUSLChart is a different field from d_lclUSL set by USLValue, so the chart limit
            ' and the USLValue limit can hold different numbers.
            d_lclUSLChart = value
            Exit Property
err_USLChart:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property LSLChart() As Double
        Set(ByVal value As Double)
            On Error GoTo err_LSLChart
            d_lclLSLChart = value
            Exit Property
err_LSLChart:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set

    End Property


    Public WriteOnly Property UCLChart() As Double
        Set(ByVal value As Double)
            On Error GoTo err_UCLChart
            d_lclUCLChart = value
            ' These four setters accept any Double, with no check that the upper limit exceeds the
            ' lower one or that the control limits lie inside the specification limits.
            Exit Property
err_UCLChart:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property LCLChart() As Double
        Set(ByVal value As Double)
            On Error GoTo err_LCLChart
            ' No ordering is kept between LCLChart and UCLChart, so the lower value can end up
            ' greater than the upper one if callers pass them that way.
            d_lclLCLChart = value
            Exit Property
err_LCLChart:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property RemainingReadings() As Boolean
        Set(ByVal value As Boolean)
            On Error GoTo err_RemainingReadings
            ' The flag is stored on its own. Nothing here ties it to the reading counts set
            ' through NoOfReading or SampleCount.
            b_lclRemainingReadings = value
            Exit Property
err_RemainingReadings:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property Navigate() As Boolean
        Set(ByVal value As Boolean)
            On Error GoTo err_Navigate
            ' b_lclNavigate and b_lclNavigateNext, set by NavigateNext below, are independent
            ' fields, so both can be True at once, and clearing one does not clear the other.
            b_lclNavigate = value
            Exit Property
err_Navigate:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property NavigateNext() As Boolean
        Set(ByVal value As Boolean)
            On Error GoTo err_NavigateNext
            b_lclNavigateNext = value
            Exit Property
err_NavigateNext:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    ''' <summary>
    ''' The label err_AbsolutePosition is also used in AbsolutePosition. This compiles because line
    ''' labels are scoped to each accessor.
    ''' </summary>
    Public WriteOnly Property AbsolutePositionXCHT() As Short
        Set(ByVal value As Short)
            On Error GoTo err_AbsolutePosition
            ' i_lclAbsolutePositionXCHT is separate from i_lclAbsolutePosition, which
            ' AbsolutePosition writes, so setting either leaves the other unchanged.
            i_lclAbsolutePositionXCHT = value
            Exit Property
err_AbsolutePosition:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property AbsolutePosition() As Short
        Set(ByVal value As Short)
            On Error GoTo err_AbsolutePosition
            i_lclAbsolutePosition = value
            Exit Property
err_AbsolutePosition:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    ''' <summary>
    ''' The labels err_JobSerialNo and err_PartParaCode are reused from JobSerialNo and
    ''' PartParaCode, which is allowed because each accessor has its own label scope.
    ''' </summary>
    Public WriteOnly Property JobSerialNumberChart() As Integer
        Set(ByVal value As Integer)
            On Error GoTo err_JobSerialNo
            ' l_lclJobSerialNumberChart is kept apart from l_lclJobSerialNumber, so the chart
            ' value and the JobSerialNo value can differ.
            l_lclJobSerialNumberChart = value
            Exit Property
err_JobSerialNo:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property ParameterCodeChart() As String
        Set(ByVal value As String)
            On Error GoTo err_PartParaCode
            ' s_lclParameterCodeChart is separate from s_lclPartParaCode written by PartParaCode,
            ' so the two codes can hold different text.
            s_lclParameterCodeChart = value
            Exit Property
err_PartParaCode:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
End Class
