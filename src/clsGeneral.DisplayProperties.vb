' Holds the trend-chart display settings (colours, increment, positions, flags, counts, row and
' mode) and exposes the stored capability indices, each as a thin wrapper over a class field. It
' also derives statistics from values other members have already placed in shared fields: a sigma
' estimate from R-bar, the Cp/Cpk/Pp/Ppk set for one parameter code, a reset of the variable-chart
' figures, and the attributive p, np, u and c centre lines and limits. The attributive limits
' depend on a chart code read from the work-order parameter tables. Option Strict Off lets the
' same fields hold numbers first and then formatted text, without explicit conversions.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Friend Class clsGeneral

    'Color settigns for the trend charts.
    Public WriteOnly Property FirstColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            ' Clearing Err first means that if the handler runs, DisplayError reports only this
            ' assignment's failure and not a leftover error. Every member below uses the same
            ' clear-then-trap pattern.
            Err.Clear()
            On Error GoTo UpdateErr

            c_lclFirstColor = Value
            ' Exit Property keeps the normal path from falling through into the handler label and
            ' showing an error when nothing failed.
            Exit Property
' On failure the error is only displayed and is not raised again, so the caller carries on and the
' field may keep its old value.
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property SecondColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Err.Clear()
            On Error GoTo UpdateErr

            c_lclSecondColor = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property ThirdColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Err.Clear()
            On Error GoTo UpdateErr

            c_lclThirdColor = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property FourthColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Err.Clear()
            On Error GoTo UpdateErr

            c_lclFourthColor = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    ''' <summary>
    ''' The value is stored unchanged; no range check is made, so zero or negative increments are
    ''' accepted.
    ''' </summary>
    Public WriteOnly Property IncrementValue() As Single
        Set(ByVal Value As Single)
            Err.Clear()
            On Error GoTo UpdateErr

            s_lclIncrementValue = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property TrendXPos() As Double
        Set(ByVal Value As Double)
            Err.Clear()
            On Error GoTo UpdateErr

            d_lclTrendXPos = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property TrendYPos() As Double
        Set(ByVal Value As Double)
            Err.Clear()
            On Error GoTo UpdateErr

            d_lclTrendYPos = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property CombinePrint() As Boolean
        Set(ByVal Value As Boolean)
            Err.Clear()
            On Error GoTo UpdateErr

            b_lclCombine = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    ''' <summary>
    ''' Stored as a Short, so callers must pass a value that fits in 16 bits, or the conversion
    ''' fails before the setter body runs.
    ''' </summary>
    Public WriteOnly Property DisplayCtrlLimit() As Short
        Set(ByVal Value As Short)
            Err.Clear()
            On Error GoTo UpdateErr

            i_lclDisplayCtrlLimit = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property DisplaySignal() As Boolean
        Set(ByVal Value As Boolean)
            Err.Clear()
            On Error GoTo UpdateErr

            b_lclDisplaySignal = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property SignalPassed() As Boolean
        Set(ByVal Value As Boolean)
            Err.Clear()
            On Error GoTo UpdateErr

            b_lclSignalPassed = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property AckChannelNo() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error GoTo UpdateErr

            s_lclAckChannelNo = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property CurrentRow() As Short
        Set(ByVal Value As Short)
            Err.Clear()
            On Error GoTo UpdateErr

            i_lclCurrentRow = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    ''' <summary>
    ''' Writes to b_lclAutomatic, so any code reading that flag sees this setting.
    ''' </summary>
    Public WriteOnly Property ReadingMode() As Boolean
        Set(ByVal Value As Boolean)
            Err.Clear()
            On Error GoTo UpdateErr

            b_lclAutomatic = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property RedCount() As Short
        Set(ByVal Value As Short)
            Err.Clear()
            On Error GoTo UpdateErr

            i_lclRedCount = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property YellowCount() As Short
        Set(ByVal Value As Short)
            Err.Clear()
            On Error GoTo UpdateErr

            i_lclYellowCount = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property GreenCount() As Short
        Set(ByVal Value As Short)
            Err.Clear()
            On Error GoTo UpdateErr

            i_lclGreenCount = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
    Public WriteOnly Property KeyMouseDown() As Boolean
        Set(ByVal Value As Boolean)
            Err.Clear()
            On Error GoTo UpdateErr

            b_lclKeyMouseDown = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    ''' <summary>
    ''' Stores into d_lclD2; CalculateStdDevRBarByD2 divides by s_lclD2, so setting this property
    ''' does not change that division.
    ''' </summary>
    Public WriteOnly Property D2() As Double
        Set(ByVal Value As Double)
            Err.Clear()
            On Error GoTo UpdateErr

            d_lclD2 = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String in s_lcl100PercentInsp, so any text is accepted as it stands.
    ''' </summary>
    Public WriteOnly Property PercentInsp() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error GoTo UpdateErr

            s_lcl100PercentInsp = Value
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property


    ''' <summary>
    ''' Returns d_lclLastCpValue, which is separate from d_lclCpValue filled by SetParaDetails. If
    ''' the handler runs, the getter returns 0 because its result was never assigned.
    ''' </summary>
    Public ReadOnly Property LastCpValue() As Double
        Get
            Err.Clear()
            On Error GoTo UpdateErr

            LastCpValue = d_lclLastCpValue
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    Public ReadOnly Property LastCpkValue() As Double
        Get
            Err.Clear()
            On Error GoTo UpdateErr

            LastCpkValue = d_lclLastCpkValue
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    Public ReadOnly Property LastPpValue() As Double
        Get
            Err.Clear()
            On Error GoTo UpdateErr

            LastPpValue = d_lclLastPpValue
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property
    Public ReadOnly Property LastPpkValue() As Double
        Get
            Err.Clear()
            On Error GoTo UpdateErr

            LastPpkValue = d_lclLastPpkValue
            Exit Property
UpdateErr:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    ''' <summary>
    ''' Estimates sigma as R-bar divided by the d2 constant. For example, RBar 0.5 and s_lclD2 2.326
    ''' give about 0.215. d_lclRBar must already be computed, and when s_lclD2 is zero or negative
    ''' the old estimate is left unchanged.
    ''' </summary>
    Public Sub CalculateStdDevRBarByD2()
        Err.Clear()
        On Error GoTo UpdateErr

        If (s_lclD2 > 0) Then
            d_lclStdDevRBarByD2 = d_lclRBar / s_lclD2
        End If
        Exit Sub
UpdateErr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    '-- Set Cp, Cpk, Pp, Ppk value base on what particular reading
    Public Sub SetParaDetails(ByRef PartParaCode As String)
        ' Columns of v_lclarrParaDetails are parameters. Row 0 holds the code and rows 1 to 4 hold
        ' Cp, Cpk, Pp and Ppk. There is no early exit, so with duplicate codes the last match
        ' wins, and with no match the previous values stay. This method has no error handler, so
        ' failures reach the caller.
        Dim i As Short

        For i = 0 To UBound(v_lclarrParaDetails, 2)
            If v_lclarrParaDetails(0, i) = PartParaCode Then
                d_lclCpValue = v_lclarrParaDetails(1, i)
                d_lclCpkValue = v_lclarrParaDetails(2, i)
                d_lclPpValue = v_lclarrParaDetails(3, i)
                d_lclPpkValue = v_lclarrParaDetails(4, i)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Zeroes the reading count and the variable-chart statistics before a new calculation. The
    ''' CStr(0) assignments depend on Option Strict Off to convert text into these fields.
    ''' </summary>
    Private Sub AssignVariable()

        Err.Clear()
        On Error GoTo UpdateErr

        l_lclReadingCount = 0
        d_lclCpValue = 0
        d_lclCpkValue = 0
        d_lclPpValue = 0
        d_lclPpkValue = 0
        d_lclXDoubleBar = CStr(0)
        d_lclRBar = CStr(0)
        d_lclUClx = CStr(0)
        d_lclLCLx = CStr(0)
        d_lclUCLr = CStr(0)
        d_lclLCLr = CStr(0)
        d_lclCpStandardDeviation = 0
        d_lclStandardDeviation = 0

        Exit Sub
UpdateErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    ''' <summary>
    ''' Marks all twelve attributive centre and limit values as "NA", so a display shows no chart
    ''' where none applies.
    ''' </summary>
    Private Sub FillNAforAttributive()

        Err.Clear()
        On Error GoTo UpdateErr

        v_lclCbar = "NA"
        v_lclUCLc = "NA"
        v_lclLCLc = "NA"

        v_lclUbar = "NA"
        v_lclLCLu = "NA"
        v_lclUCLu = "NA"

        v_lclPbar = "NA"
        v_lclUclp = "NA"
        v_lclLCLp = "NA"

        v_lclnPbar = "NA"
        v_lclUCLnp = "NA"
        v_lclLCLnp = "NA"

        Exit Sub
UpdateErr:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub
    Private Sub ControlLimitsForAttributive()

        Err.Clear()
        On Error GoTo UpdateErr

        Dim v_lclChart As String
        Dim v_lclSelectCriteria As String
        ' One recordset variable is reused for both queries and is closed at the end or in the
        ' handler.
        Dim rs_lclApParameter As ADODB.Recordset

        Dim pbar As Double
        v_lclChart = ""

        ' The SQL is built by concatenation and single quotes are doubled in the text values. The
        ' work-order date is inserted without quotes, so s_lclDateWorkOrderDate must already be a
        ' literal the database accepts.
        v_lclSelectCriteria = "Select chart from woqapparameter " _
        & " where woqapParameter.PartNo = '" & Replace(s_lclPartNo, "'", "''") & "' " _
        & "and woqapParameter.WorkOrderNo = '" & Replace(Trim(s_lclWorkOrderNumber), "'", "''") _
        & "' and woqapParameter.workorderdate = " & s_lclDateWorkOrderDate _
        & " and woqapParameter.PartParaCode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'"

        ' The active parameter table is queried first. Only when it returns no rows is the first
        ' recordset closed and the history table queried with the same keys.
        rs_lclApParameter = db.Execute(v_lclSelectCriteria)
        If rs_lclApParameter.RecordCount > 0 Then
            If Not (IsNothing(rs_lclApParameter.Fields("Chart").Value)) Then
                v_lclChart = rs_lclApParameter.Fields("Chart").Value
            End If
        Else
            v_lclSelectCriteria = "Select chart from historywoqapparameter " _
            & " where historywoqapParameter.PartNo = '" & Replace(s_lclPartNo, "'", "''") & "' " _
            & "and historywoqapParameter.WorkOrderNo = '" & Replace(Trim(s_lclWorkOrderNumber), "'", "''") _
            & "' and historywoqapParameter.workorderdate = " & s_lclDateWorkOrderDate _
            & " and historywoqapParameter.PartParaCode = '" & Replace(Trim(s_lclPartParaCode), "'", "''") & "'"

            rs_lclApParameter.Close()
            rs_lclApParameter = Nothing
            rs_lclApParameter = db.Execute(v_lclSelectCriteria)
            If rs_lclApParameter.RecordCount > 0 Then
                If Not (IsNothing(rs_lclApParameter.Fields("Chart").Value)) Then
                    v_lclChart = rs_lclApParameter.Fields("Chart").Value
                End If
            End If
        End If


        ' The chart code is positional: character 1 selects p, 2 selects np, 3 selects u and 4
        ' selects c, and "2" enables that chart. An empty or short code makes Mid return "", so
        ' every chart falls to "NA".
        If Mid(v_lclChart, 1, 1) = "2" Then
            'p chart
            If l_lclSubgroupSizeSum <> 0 Then
                ' p-bar is total defectives over total inspected. For example, 12 over 500 gives
                ' 0.024; with an average subgroup of 100 the limits are 0.024 ±
                ' 3·sqrt(0.024·0.976)/10 = 0.0699 and -0.0219. The lower limit is not clamped at
                ' zero.
                v_lclPbar = l_lclReadingSum / l_lclSubgroupSizeSum
            End If

            If i_lclSubGroupSize <> 0 Then
                If Sqrt(d_lclSubgroupSizeAvg) > 0 Then
                    v_lclUclp = v_lclPbar + 3 * Sqrt(v_lclPbar * (1 - v_lclPbar)) / Sqrt(d_lclSubgroupSizeAvg)
                    ' Limits are formatted before p-bar itself, so they use the full-precision
                    ' p-bar. If the average subgroup size is not positive, the limits keep their
                    ' previous values.
                    v_lclUclp = FormatNumber(v_lclUclp, i_lclPrecisionInd)

                    v_lclLCLp = v_lclPbar - 3 * Sqrt(v_lclPbar * (1 - v_lclPbar)) / Sqrt(d_lclSubgroupSizeAvg)
                    v_lclLCLp = FormatNumber(v_lclLCLp, i_lclPrecisionInd)
                End If
            Else
                v_lclUclp = "NA"
                v_lclLCLp = "NA"
            End If
            ' Formatting happens last because it turns the field into text with i_lclPrecisionInd
            ' decimals.
            v_lclPbar = FormatNumber(v_lclPbar, i_lclPrecisionInd)
        Else
            v_lclPbar = "NA"
            v_lclUclp = "NA"
            v_lclLCLp = "NA"
        End If

        If Mid(v_lclChart, 2, 1) = "2" Then
            'np chart
            If l_lclReadingCount > 0 Then
                ' np-bar is the mean count per reading, and pbar is np-bar over the subgroup size.
                ' For example, 30 over 10 readings gives 3; with n = 50, pbar = 0.06 and the
                ' limits are 3 ± 3·sqrt(3·0.94) = 8.038 and -2.038.
                v_lclnPbar = l_lclReadingSum / l_lclReadingCount
            End If

            If i_lclSubGroupSize <> 0 Then
                pbar = CDbl(v_lclnPbar) / (i_lclSubGroupSize)
            End If


            ' Uses Math.Round, not FormatNumber, so these limits carry no digit grouping. When the
            ' subgroup size is 0, pbar stays 0 and the limits become np-bar ± 3·sqrt(np-bar).
            v_lclUCLnp = Math.Round(CDbl(v_lclnPbar) + (3 * Sqrt(CDbl(v_lclnPbar) * (1 - pbar))), i_lclPrecisionInd)
            v_lclLCLnp = Math.Round(v_lclnPbar - (3 * Sqrt(v_lclnPbar * (1 - pbar))), i_lclPrecisionInd)
            v_lclnPbar = FormatNumber(v_lclnPbar, i_lclPrecisionInd)
        Else
            v_lclnPbar = "NA"
            v_lclUCLnp = "NA"
            v_lclLCLnp = "NA"
        End If

        If Mid(v_lclChart, 3, 1) = "2" Then
            'u chart
            If l_lclSubgroupSizeSum <> 0 Then
                ' u-bar is defects per unit, total count over total units. For example, 40 over
                ' 200 gives 0.2; with an average of 20 units, 3·sqrt(0.2)/sqrt(20) = 0.3, so the
                ' limits are 0.5 and -0.1.
                v_lclUbar = l_lclReadingSum / l_lclSubgroupSizeSum
            End If
            If i_lclSubGroupSize <> 0 Then
                If Sqrt(d_lclSubgroupSizeAvg) > 0 Then
                    v_lclUCLu = FormatNumber(v_lclUbar + (3 * Sqrt(v_lclUbar) / Sqrt(d_lclSubgroupSizeAvg)), i_lclPrecisionInd)
                    v_lclLCLu = FormatNumber(v_lclUbar - (3 * Sqrt(v_lclUbar) / Sqrt(d_lclSubgroupSizeAvg)), i_lclPrecisionInd)
                End If
            Else
                v_lclUCLu = "NA"
                v_lclLCLu = "NA"
            End If
            v_lclUbar = FormatNumber(v_lclUbar, i_lclPrecisionInd)
        Else
            v_lclUbar = "NA"
            v_lclLCLu = "NA"
            v_lclUCLu = "NA"
        End If

        If Mid(v_lclChart, 4, 1) = "2" Then
            'c chart
            If l_lclReadingCount > 0 Then
                ' c-bar is the mean count per reading, and its limits are c-bar ± 3·sqrt(c-bar).
                ' For example, 4 gives 10 and -2. These limits do not use subgroup size, yet they
                ' are only set when the subgroup size and its average are nonzero.
                v_lclCbar = l_lclReadingSum / l_lclReadingCount
            End If

            If i_lclSubGroupSize <> 0 Then
                If Sqrt(d_lclSubgroupSizeAvg) > 0 Then
                    v_lclUCLc = FormatNumber(v_lclCbar + (3 * (Sqrt(v_lclCbar))), i_lclPrecisionInd)
                    v_lclLCLc = FormatNumber(v_lclCbar - (3 * (Sqrt(v_lclCbar))), i_lclPrecisionInd)
                End If
            Else
                v_lclUCLc = "NA"
                v_lclLCLc = "NA"
            End If
            v_lclCbar = FormatNumber(v_lclCbar, i_lclPrecisionInd)
        Else
            v_lclCbar = "NA"
            v_lclUCLc = "NA"
            v_lclLCLc = "NA"
        End If

        ' Releases whichever recordset, active or history, ended up in the variable.
        rs_lclApParameter.Close()
        rs_lclApParameter = Nothing

        Exit Sub
UpdateErr:
        ' The handler closes the recordset only if it is still open, because the error may come
        ' after a close or before any query opened one.
        If Not rs_lclApParameter Is Nothing Then
            If rs_lclApParameter.State = ADODB.ObjectStateEnum.adStateOpen Then rs_lclApParameter.Close()
            rs_lclApParameter = Nothing
        End If
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

End Class
