Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Friend Class clsGeneral


    '*****************************************************************************************************************************************
    ' Procedure Name      : PopulateConstants()
    ' Purpose             : To get the constants A2, D3, D4, D2, A3, B3, B4, E2 and A2Median for the current sample size.

    ' Returns             : In case of error,GENERAL ERROR is returned & displayed on the screen
    ' Next Procedure Used : DisplayError
    '*****************************************************************************************************************************************

    Public Sub PopulateConstants(ByRef SampleSize As Short)

        Dim rsAdjustmentFactor As New ADODB.Recordset
        Dim s_lclSQLString As String

        Err.Clear()
        On Error GoTo PROC_ERR



        ' For a sample size of 1 or less, no constants are read, so the values from an earlier
        ' call, or the zero defaults, stay in place.
        If SampleSize > 1 Then 'get constants for that particular sample size
            s_lclSQLString = " Select a2,d3,d4,d2,a3,B3,B4,E2,a2median from  statsconstants  where samplesize = " & SampleSize
            rsAdjustmentFactor = db.Execute(s_lclSQLString)
            ' If no row matches, every constant keeps its previous value rather than being reset.
            If Not rsAdjustmentFactor.BOF Then
                ' A null or empty constant becomes 0, which puts both limits on the centre line.
                ' For example, A3 = 0 gives UCL = LCL = X double bar.
                If IsDBNull(rsAdjustmentFactor.Fields("A2").Value) OrElse CStr(rsAdjustmentFactor.Fields("A2").Value) = "" Then
                    s_lclA2 = 0
                Else
                    s_lclA2 = CSng(rsAdjustmentFactor.Fields("A2").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("D3").Value) OrElse CStr(rsAdjustmentFactor.Fields("D3").Value) = "" Then
                    s_lclD3 = 0
                Else
                    s_lclD3 = CSng(rsAdjustmentFactor.Fields("D3").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("D4").Value) OrElse CStr(rsAdjustmentFactor.Fields("D4").Value) = "" Then
                    s_lclD4 = 0
                Else
                    s_lclD4 = CSng(rsAdjustmentFactor.Fields("D4").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("D2").Value) OrElse CStr(rsAdjustmentFactor.Fields("D2").Value) = "" Then
                    s_lclD2 = 0
                Else
                    s_lclD2 = CSng(rsAdjustmentFactor.Fields("D2").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("A3").Value) OrElse CStr(rsAdjustmentFactor.Fields("A3").Value) = "" Then
                    s_lclA3 = 0
                Else
                    s_lclA3 = CSng(rsAdjustmentFactor.Fields("A3").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("B3").Value) OrElse CStr(rsAdjustmentFactor.Fields("B3").Value) = "" Then
                    s_lclB3 = 0
                Else
                    s_lclB3 = CSng(rsAdjustmentFactor.Fields("B3").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("B4").Value) OrElse CStr(rsAdjustmentFactor.Fields("B4").Value) = "" Then
                    s_lclB4 = 0
                Else
                    s_lclB4 = CSng(rsAdjustmentFactor.Fields("B4").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("E2").Value) OrElse CStr(rsAdjustmentFactor.Fields("E2").Value) = "" Then
                    s_lclE2 = 0
                Else
                    s_lclE2 = CSng(rsAdjustmentFactor.Fields("E2").Value)
                End If

                If IsDBNull(rsAdjustmentFactor.Fields("a2median").Value) OrElse CStr(rsAdjustmentFactor.Fields("a2median").Value) = "" Then
                    s_lclA2Median = 0
                Else
                    s_lclA2Median = CSng(rsAdjustmentFactor.Fields("a2median").Value)
                End If
            End If
        End If

        If rsAdjustmentFactor.State = ADODB.ObjectStateEnum.adStateOpen Then rsAdjustmentFactor.Close()
        rsAdjustmentFactor = Nothing
        Exit Sub

PROC_ERR:
        ' The error is shown and not raised again, so the caller carries on with whatever values
        ' were set before the failure.
        DisplayError(Err.Number, Err.Description, "", "")
        If Not rsAdjustmentFactor Is Nothing Then
            If rsAdjustmentFactor.State = ADODB.ObjectStateEnum.adStateOpen Then rsAdjustmentFactor.Close()
        End If

    End Sub


    '*****************************************************************************************************************************************
    ' Procedure Name      : ControlLimitsForXbarS()
    ' Purpose             : To calculate the Ucl & lcl of the Xbar-S chart.

    ' Inputs              : None
    ' Arguments Passed    :
    '                       ParameterName       Input/Output            DataType            Description
    '                       XDoubleBar          Input                   String              Mean of all samples
    '                       SDBar               Input                   Double              Mean standard deviation
    '                       A3                  Input                   Single              Constant for plotting the xbar-s chart


    ' Returns             : In case of error,GENERAL ERROR is returned & displayed on the screen
    ' Next Procedure Used : DisplayError
    '*****************************************************************************************************************************************

    Private Sub ControlLimitsForXbarS()

        Err.Clear()
        On Error GoTo PROC_ERR


        ' Limits are recomputed only when the sample count differs from the homogenized sample
        ' count; otherwise the earlier UCL and LCL are kept unchanged.
        If (l_lclSampleNo - i_lclHomogenizedSamples <> 0) Then

            ' X double bar is held as a string, so a non-numeric value raises an error here and
            ' jumps to PROC_ERR. Example: "10.5" + 1.427 * 0.2 = 10.7854.
            d_lclUCLxS = CDbl(d_lclXDoubleBar) + (s_lclA3 * d_lclSDBar)
            d_lclLCLxS = CDbl(d_lclXDoubleBar) - (s_lclA3 * d_lclSDBar)

            ' FormatNumber rounds to i_lclPrecisionInd decimals and returns text, and CDbl turns
            ' it back into a number. At precision 2, 10.7854 becomes 10.79.
            d_lclUCLxS = CDbl(FormatNumber(d_lclUCLxS, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            d_lclLCLxS = CDbl(FormatNumber(d_lclLCLxS, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
        End If

        Exit Sub

PROC_ERR:
        DisplayError(Err.Number, Err.Description, "", "")


    End Sub


    '*****************************************************************************************************************************************
    ' Procedure Name      : ControlLimitsForMedian()
    ' Purpose             : This Proc is called to get the Lcl/Ucl-Median.

    ' Inputs              : None
    ' Arguments Passed    :
    '                       ParameterName       Input/Output            DataType            Description
    '                       d_lclXMedianBar     Input                   Double              Centerline Median Chart
    '                       A2Median            Input                   Single              Adjustment Factor
    '                       d_lclRBar           Input                   String              Rbar
    '                       s_lclRepetativeReCalc Input                 String              Repitiveness of recalculativeness value

    ' Returns             : In case of error,GENERAL ERROR is returned & displayed on the screen
    '*****************************************************************************************************************************************

    Public Sub ControlLimitsForMedian()

        Err.Clear()
        On Error GoTo PROC_ERR


        ' Limits are computed only when the 100 percent inspection flag is exactly "N". Any other
        ' value leaves the previous median limits in place.
        If s_lcl100PercentInsp = "N" Then
            If s_lclRepetativeReCalc = "Y" Then

                ' R bar is stored as a string and converted implicitly under Option Strict Off. A
                ' non-numeric value raises an error.
                d_lclUCLxMedian = d_lclXMedianBar + (s_lclA2Median * d_lclRBar)
                d_lclLCLxMedian = d_lclXMedianBar - (s_lclA2Median * d_lclRBar)
                d_lclUCLxMedian = CDbl(FormatNumber(d_lclUCLxMedian, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                d_lclLCLxMedian = CDbl(FormatNumber(d_lclLCLxMedian, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))

            End If
            ' Both recalculation branches use the same formula, so only a flag that is neither "Y"
            ' nor "N" skips the calculation.
            If s_lclRepetativeReCalc = "N" Then

                d_lclUCLxMedian = d_lclXMedianBar + (s_lclA2Median * d_lclRBar)
                d_lclLCLxMedian = d_lclXMedianBar - (s_lclA2Median * d_lclRBar)
                d_lclUCLxMedian = CDbl(FormatNumber(d_lclUCLxMedian, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                d_lclLCLxMedian = CDbl(FormatNumber(d_lclLCLxMedian, i_lclPrecisionInd, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))

            End If
        End If
        Exit Sub

PROC_ERR:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub


End Class
