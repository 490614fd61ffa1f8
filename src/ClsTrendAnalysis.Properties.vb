' Holds the configuration inputs and two results of the trend analysis class as properties, each
' reading or writing one class-level field that the rest of the partial class shares. Every
' accessor clears Err, arms an On Error handler and does its one assignment. On a runtime error it
' passes the error number and description to DisplayError instead of raising it to the caller.
' Some setters reshape input on the way in: the job start time has dots turned into colons, and
' the manned flag is reduced to Y or N. The counter properties (TrendRun, TrendRunDown, RunRange,
' DownRange and the four mean and range comparisons) discard the assigned value and set their
' counter to zero. The two getters return the stored level count as text and the stored success
' flag.
Partial Friend Class ClsTrendAnalysis

    '****************************************************************************************************
    '*    MEMBER VARIABLES OF CLASS
    '****************************************************************************************************

    '****************************************************************************************************
    '*    PROPERTIES OF CLASS
    '****************************************************************************************************
    '---------------------------   SET VALUE --------------------------------
    Public WriteOnly Property SetRangeBar() As Double
        Set(ByVal Value As Double)

            ' Err.Clear drops any leftover error state, so the handler below reports only an error
            ' raised inside this setter; every accessor in this class repeats the same
            ' clear-then-arm pattern.
            Err.Clear()

            On Error GoTo ErrorHandler

            ' The value is stored exactly as given, with no range or sign check.
            d_lclRangeBar = Value

            Exit Property

ErrorHandler:
            ' The error goes to DisplayError with empty third and fourth arguments, and the setter
            ' then ends quietly, so the field keeps its earlier value and the caller sees no
            ' exception.
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetJobStartDate() As Date
        Set(ByVal Value As Date)
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclJobStartDate = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetWorkOrderDate() As Date
        Set(ByVal Value As Date)

            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclWorkOrderDate = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetPartNo() As String
        Set(ByVal Value As String)

            Err.Clear()

            On Error GoTo ErrorHandler

            ' String setters like this one accept an empty string or Nothing and store it
            ' unchanged; nothing is trimmed or validated.
            s_lclPartNo = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetPrecision() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Short holds -32768 to 32767, and a caller passing a larger Integer overflows in its
            ' own conversion before this handler is reached.
            i_lclPrecision = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetProcessCode() As String
        Set(ByVal Value As String)

            Err.Clear()

            On Error GoTo ErrorHandler

            s_lclProcessCode = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetBatchNo() As String
        Set(ByVal Value As String)

            Err.Clear()

            On Error GoTo ErrorHandler

            s_lclBatchNo = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetJobStartTime() As String
        Set(ByVal Value As String)
            Err.Clear()

            On Error GoTo ErrorHandler

            s_lclJobStartTime = Value
            ' Dots become colons, so a time typed as 08.30 is stored as 08:30; text without dots
            ' is kept as is.
            s_lclJobStartTime = Replace(s_lclJobStartTime, ".", ":")

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    '---------------------------   GET VALUES --------------------------------

    Public ReadOnly Property TrendLevel() As String
        Get
            Err.Clear()

            On Error GoTo ErrorHandler

            ' The level count is returned as decimal text, for example 3 becomes "3"; if an error
            ' occurs the handler runs and the property returns Nothing, the default for an
            ' unassigned String result.
            TrendLevel = CStr(i_lclLevels)

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    Public WriteOnly Property SetUCLx() As Double
        Set(ByVal Value As Double)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Each of the four control-limit setters stores its value on its own; nothing here
            ' compares an upper limit with its lower one.
            d_lclUClx = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetLCLx() As Double
        Set(ByVal Value As Double)
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclLCLx = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetUCLr() As Double
        Set(ByVal Value As Double)
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclUCLr = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetLCLr() As Double
        Set(ByVal Value As Double)
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclLCLr = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetReCalcLimitAfterSamples() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Zero or negative sample counts are accepted and stored unchanged.
            i_lclReCalcLimitAfterSamples = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetLSL() As Double
        Set(ByVal Value As Double)

            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclLSL = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetManned() As String
        Set(ByVal Value As String)

            Err.Clear()

            On Error GoTo ErrorHandler

            ' The string is converted to Boolean for this comparison, so "True" in any letter case
            ' gives Y and "False" gives N. Text that cannot be converted raises an error, the
            ' handler runs, and s_lclManned keeps its previous value.
            If Value = True Then
                Value = "Y"
            Else
                Value = "N"
            End If
            ' When the setter completes normally, the stored flag is always either "Y" or "N".
            s_lclManned = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetUSL() As Double
        Set(ByVal Value As Double)
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclUSL = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetTrendRuns() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' SetTrendRuns writes the given count into the same field that the TrendRun property
            ' later resets to zero.
            i_lclTrendsRuns = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public ReadOnly Property TrendAnalysisSuccess() As Boolean
        Get
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Returns the flag as last stored; if an error occurs the Get ends without an
            ' assignment and returns False, the Boolean default.
            TrendAnalysisSuccess = b_lclTrendAnalysisSuccess

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    '****************************************************************************************************
    '*    METHODS OF CLASS
    '****************************************************************************************************
    '---------------------------   SET VALUES --------------------------------

    Public WriteOnly Property SetSample100Percent() As String
        Set(ByVal Value As String)

            Err.Clear()

            On Error GoTo ErrorHandler

            ' Stored as raw text, with none of the Y/N reduction that SetManned applies.
            s_lclsample100Perc = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    Public WriteOnly Property SetPpkValue() As Double
        Set(ByVal Value As Double)

            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclPpk = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetCpkValue() As Double
        Set(ByVal Value As Double)

            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclCpk = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetCenterMean() As Double
        Set(ByVal Value As Double)
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclCenterMean = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SetCenterRange() As Double
        Set(ByVal Value As Double)
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclCenterRange = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property ReadingTaken() As Boolean
        Set(ByVal Value As Boolean)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' The Boolean is stored as passed; unlike SetManned, no conversion takes place.
            b_ReadingTaken = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property TrendRun() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' The assigned value is ignored: TrendRun = 5 still sets i_lclTrendsRuns to 0, so the
            ' property works as a reset of the counter that SetTrendRuns fills.
            i_lclTrendsRuns = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property TrendRunDown() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' The same reset for the downward counter; no setter in this class stores a nonzero
            ' value in i_lclTrendsRunsDown.
            i_lclTrendsRunsDown = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property RunRange() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Resets the range run counter to zero no matter what value is assigned.
            i_lclTrendsRunsRange = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property DownRange() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Resets the downward range counter to zero; the assigned value is discarded.
            i_lclTrendsDownRange = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property LessThanMean() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Resets the below-mean count to zero; passing any Short, including a nonzero one, has
            ' the same effect.
            i_lclLessThanMean = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property GreaterThanMean() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Resets the above-mean count to zero, mirroring LessThanMean; the argument is not
            ' read.
            i_lclGreaterThanMean = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property LessThanRange() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Resets the below-range count to zero without reading the argument.
            i_lclLessThanRange = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property GreaterThanRange() As Short
        Set(ByVal Value As Short)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Resets the above-range count to zero, the last of the four comparison counters
            ' cleared this way.
            i_lclGreaterThanRange = 0

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property ActiveForm() As String
        Set(ByVal Value As String)

            Err.Clear()

            On Error GoTo ErrorHandler

            ' Only the text is kept; no form object is looked up or checked here.
            s_lclActiveForm = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property CurrentChart() As String
        Set(ByVal Value As String)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Stored as given; an empty string or Nothing is accepted.
            s_lclCurrentChart = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property LocalHostName() As String
        Set(ByVal Value As String)

            Err.Clear()

            On Error GoTo ErrorHandler

            ' The host name is kept exactly as passed, with no lookup or case change.
            s_lclLocalHostName = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SampleDate() As String
        Set(ByVal Value As String)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' The sample date stays a String, unlike the job start date, which is held as a Date.
            s_lclSampleDate = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property SampleTime() As String
        Set(ByVal Value As String)
            Err.Clear()

            On Error GoTo ErrorHandler

            ' Unlike SetJobStartTime, this setter does not turn dots into colons, so the sample
            ' time is stored exactly as passed.
            s_lclSampleTime = Value

            Exit Property

ErrorHandler:
            Call DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

End Class
