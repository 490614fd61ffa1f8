' Clears this station's working chart rows, evaluates points on a normal curve, and recomputes
' X-bar/R and X-bar/S control limits and capability indexes stored in header tables. The station
' value comes from g_LGNetwork: gblHostnameWinHandle when it is set, otherwise gblLocalHostName.
' FlushTemporaryTables stores that value in s_lclStationNo, and CheckIfExistInChartIndex reads it.
' CalculateLimits runs each limit routine whose counter is positive; each routine walks its header
' table in chart serial order, averages the matching detail rows, calls PopulateConstants for the
' row's sample size and writes results back in place. Every routine traps errors with On Error
' GoTo and reports them through DisplayError.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Friend Class clsGeneral

    ''' <summary>
    ''' A helper instance that Class_Terminate_Renamed releases.
    ''' </summary>
    Dim cCommon As New clsCommon

    ''' <summary>
    ''' Holds 41 Single values, indexed 0 to 40.
    ''' </summary>
    Dim s_lclarrCurveVal(0 To 40) As Single

    ''' <summary>
    ''' VB upper bound 5, so each of these two arrays has six ChartData slots, indexed 0 to 5.
    ''' </summary>
    Dim c_ChartData(5) As ChartData
    Dim c_RChartData(5) As ChartData


    Dim cPQMS As New clsCommon

    ''' <summary>
    ''' Deletes every row tagged with this station's number from the chart index and from each
    ''' header/detail table pair. Rows belonging to other stations are untouched. The first delete
    ''' that fails jumps to the handler, so the tables after it in the sequence keep their rows.
    ''' </summary>
    Public Sub FlushTemporaryTables()
        On Error GoTo ERR_FlushTemporaryTables
        ' Sets the shared s_lclStationNo, which CheckIfExistInChartIndex later uses in its filter.
        If g_LGNetwork Then
            s_lclStationNo = gblHostnameWinHandle
        Else
            s_lclStationNo = gblLocalHostName
        End If
        Cursor.Current = Cursors.WaitCursor
        Dim s_lclSQLstring As String
        ' Doubles single quotes so the value stays one SQL literal; for example AB'C is sent as
        ' AB''C.
        Dim s_lclStationNoSql As String = Replace(s_lclStationNo, "'", "''")
        s_lclSQLstring = "delete from chartindex where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from XBarRHeader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from XBarRdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from XBarSheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from XBarSdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Histheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Histdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from XMRheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from XMRdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Xheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Xdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from PCTheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from PCTdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Pheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Pdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from nPheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from nPdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Uheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Udetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Cheader where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = "delete from Cdetail where StationNo = '" & s_lclStationNoSql & "'"
        ExecuteNonQueryForDML(s_lclSQLstring)

        s_lclSQLstring = " Delete from ParetoHeader where StationNo = '" & s_lclStationNoSql & "' "
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = " Delete from ParetoDetail where StationNo = '" & s_lclStationNoSql & "' "
        ExecuteNonQueryForDML(s_lclSQLstring)

        s_lclSQLstring = " Delete from MedianHeader where StationNo = '" & s_lclStationNoSql & "' "
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = " Delete from MedianDetail where StationNo = '" & s_lclStationNoSql & "' "
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = " Delete from WearHeader where StationNo = '" & s_lclStationNoSql & "' "
        ExecuteNonQueryForDML(s_lclSQLstring)
        s_lclSQLstring = " Delete from WearDetail where StationNo = '" & s_lclStationNoSql & "' "
        ExecuteNonQueryForDML(s_lclSQLstring)

        Exit Sub
ERR_FlushTemporaryTables:
        DisplayError(Err.Number, Err.Description, "clsGeneral : FlushTemporaryTables", "")

    End Sub

    ''' <summary>
    ''' Returns the normal density at val_Renamed: exp(-0.5 * z^2) / (SD * Sqrt(6.284)), where z =
    ''' (val_Renamed - Mean) / SD. If an error occurs, the function reports it and returns 0.
    ''' </summary>
    Public Function NormalCurvePoint(ByRef Mean As Double, ByRef SD As Double, ByRef val_Renamed As Double) As Double
        On Error GoTo ERR_NormalCurvePoint
        Dim Y As Double
        Dim Z As Double
        Y = 0
        Z = 0
        ' With SD zero the division is skipped and 0 is returned.
        If SD <> 0 Then
            ' For example, Mean 10, SD 2 and value 12 give z = 1, Y = exp(-0.5) ≈ 0.6065 and Z ≈
            ' 0.6065 / (2 * 2.507) ≈ 0.121.
            Y = System.Math.Exp(-0.5 * ((((val_Renamed - Mean) / SD) ^ 2)))
            Z = 1 / (SD * Math.Sqrt(6.284)) * Y
        End If
        NormalCurvePoint = Z
        Exit Function
ERR_NormalCurvePoint:
        DisplayError(Err.Number, Err.Description, "clsGeneral : NormalCurvePoint", "")
    End Function

    ''' <summary>
    ''' Allocates v_lclarrParaDetails as a 5 by 2 array (indexes 0-4 and 0-1), so it exists as soon
    ''' as the object is constructed.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ReDim v_lclarrParaDetails(4, 1)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Drops the class's recordset references and the cCommon helper. Any error is only reported.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        On Error GoTo ERR_Class_Terminate
        rst_lclParameters = Nothing
        rst_lclSample = Nothing
        rst_lclIndex = Nothing
        rst_lclHeader = Nothing
        rst_lclDetail = Nothing
        rst_lclReadings = Nothing
        cCommon = Nothing
        Exit Sub
ERR_Class_Terminate:
        DisplayError(Err.Number, Err.Description, "clsGeneral : class_terminate", "")
    End Sub

    ''' <summary>
    ''' Returns True when ChartIndex already holds a row with this chart type and part/parameter
    ''' description for the station in s_lclStationNo. That field must already be set, as
    ''' FlushTemporaryTables does. All three values are quote-escaped before being placed in the
    ''' SQL.
    ''' </summary>
    Private Function CheckIfExistInChartIndex(ByRef ChartType As String, ByRef PartParaDesc As String) As Boolean

        On Error GoTo ERR_CheckIfExistInChartIndex


        Dim rst_lclIfExist As DataSet
        Dim s_lclSqlstring As String

        s_lclSqlstring = "Select ChartType from ChartIndex Where ChartType='" & Replace(ChartType, "'", "''") & "' " & " and PartParaDescription='" & Replace(PartParaDesc, "'", "''") & "' and StationNo = '" & Replace(s_lclStationNo, "'", "''") & "'"
        rst_lclIfExist = DataSetReturn(s_lclSqlstring)
        If rst_lclIfExist.Tables(0).Rows.Count > 0 Then
            CheckIfExistInChartIndex = True
        Else
            CheckIfExistInChartIndex = False
        End If

        rst_lclIfExist.Dispose()
        Exit Function

' When an error occurs, the function returns the Boolean default, False, after reporting it.
ERR_CheckIfExistInChartIndex:

        DisplayError(Err.Number, Err.Description, "clsGeneral : CheckIfExistInChartIndex", "")

    End Function

    ''' <summary>
    ''' Returns True when the named header table has a row with this chart serial number for the
    ''' current station. The station is chosen directly from the globals, the same way
    ''' FlushTemporaryTables chooses it.
    ''' </summary>
    Private Function CheckIfExistInHeader(ByRef TableName As String, ByRef ChartSerialNo As Short) As Boolean
        Dim rst_lclIfExist As DataSet
        Dim s_lclSqlstring As String = ""
        On Error GoTo ERR_CheckIfExistInHeader
        If g_LGNetwork Then
            ' The table name goes into the SQL as given, and the serial number as an unquoted
            ' number; only the station value is quote-escaped.
            s_lclSqlstring = "Select ChartSerialNumber from " & TableName & " Where ChartSerialNumber=" & ChartSerialNo & " and StationNo='" & Replace(gblHostnameWinHandle, "'", "''") & "'"

            rst_lclIfExist = DataSetReturn(s_lclSqlstring)
        Else
            s_lclSqlstring = "Select ChartSerialNumber from " & TableName & " Where ChartSerialNumber=" & ChartSerialNo & " and StationNo='" & Replace(gblLocalHostName, "'", "''") & "'"

            rst_lclIfExist = DataSetReturn(s_lclSqlstring)
        End If
        If rst_lclIfExist.Tables(0).Rows.Count > 0 Then
            CheckIfExistInHeader = True
        Else
            CheckIfExistInHeader = False
        End If

        rst_lclIfExist.Dispose()
        Exit Function

ERR_CheckIfExistInHeader:
        DisplayError(Err.Number, Err.Description, "clsGeneral : CheckIfExistInHeader", "")
    End Function


    ''' <summary>
    ''' Recomputes limits only for chart kinds whose counter is above zero, so a zero counter leaves
    ''' that header table untouched.
    ''' </summary>
    Private Sub CalculateLimits()

        On Error GoTo ERR_CalculateLimits
        If i_lclXBarRCounter > 0 Then
            CalculateXBarRLimits()
        End If
        If i_lclXBarSCounter > 0 Then
            CalculateXBarSLimits()
        End If
        Exit Sub
ERR_CalculateLimits:
        DisplayError(Err.Number, Err.Description, "clsGeneral : CalculateLimits", "")
    End Sub

    ''' <summary>
    ''' Recomputes X-bar and R limits, X double bar, R bar and capability for every XBarRHeader row.
    ''' It uses the header's own A2, D3 and D4 columns and the class field s_lclD2.
    ''' </summary>
    Private Sub CalculateXBarRLimits()
        On Error GoTo ERR_CalculateXBarRLimits
        Dim i_lclCTR As Short
        Dim i_lclForCp As Double
        Dim i_lclForCpk As Double
        Dim rst_lclMean As ADODB.Recordset
        Dim rst_lclXBarRHeader As New ADODB.Recordset
        Dim fld_lclField As ADODB.Field
        i_lclCTR = 0
        i_lclForCp = 0
        i_lclForCpk = 0
        ' Opens the whole table with no station filter. A keyset cursor with optimistic locking
        ' allows each row to be edited and saved with Update.
        rst_lclXBarRHeader.Open("Select * from XBarRHeader " & " order by ChartSerialNumber", db, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rst_lclXBarRHeader.RecordCount > 0 Then
            rst_lclXBarRHeader.MoveFirst()
            ' Makes one pass per header row. Each pass reads the current row and moves to the next
            ' one only inside the branch below.
            For i_lclCTR = 0 To rst_lclXBarRHeader.RecordCount - 1
                fld_lclField = rst_lclXBarRHeader.Fields("SampleSize")
                Dim SampleSize As Short
                SampleSize = fld_lclField.Value
                ' Loads the constants for this row's sample size before the formulas run; the size
                ' is then written back to the field.
                PopulateConstants(SampleSize)
                fld_lclField.Value = SampleSize
                ' Averages XBar and SampleRange over this chart's detail rows. The first column
                ' becomes X double bar and the second becomes R bar.
                rst_lclMean = db.Execute("select avg(XBar), avg(SampleRange)  from XBarRDetail where chartserialnumber= " & rst_lclXBarRHeader.Fields("ChartSerialNumber").Value)
                If rst_lclMean.RecordCount > 0 Then
                    ' For example, X double bar 10, A2 0.5 and R bar 2 give an LCL of 9 and a UCL
                    ' of 11.
                    rst_lclXBarRHeader.Fields("LCLXBar").Value = rst_lclMean.Fields(0).Value - (rst_lclXBarRHeader.Fields("A2").Value * rst_lclMean.Fields(1).Value)      'Lower Control Limit for XBar
                    rst_lclXBarRHeader.Fields("UCLXBar").Value = rst_lclMean.Fields(0).Value + (rst_lclXBarRHeader.Fields("A2").Value * rst_lclMean.Fields(1).Value)      'Upper Control Limit for XBar

                    ' The R-chart limits scale R bar by D3 and D4; for example, D3 0 and D4 2 with
                    ' R bar 2 give 0 and 4.
                    rst_lclXBarRHeader.Fields("LCLr").Value = rst_lclXBarRHeader.Fields("D3").Value * rst_lclMean.Fields(1).Value                                            'Lower Control Limit for R-Chart
                    rst_lclXBarRHeader.Fields("UCLr").Value = rst_lclXBarRHeader.Fields("D4").Value * rst_lclMean.Fields(1).Value                                           'Upper Control Limit for R-Chart

                    rst_lclXBarRHeader.Fields("XDoubleBar").Value = rst_lclMean.Fields(0).Value                                                                             ' X Double Bar
                    rst_lclXBarRHeader.Fields("RBar").Value = rst_lclMean.Fields(1).Value                                                                                   ' Rbar

                    ' A zero R bar would make the estimated sigma (R bar / D2) zero, so the
                    ' capability is then left as stored.
                    If rst_lclMean.Fields(1).Value <> 0 Then
                        ' Cp is recomputed only when the stored cp is nonzero; a header whose cp
                        ' is zero keeps zero. For example, USL 12, LSL 8, R bar 1 and D2 2 give
                        ' sigma 0.5 and cp = 4 / 3 ≈ 1.33.
                        If rst_lclXBarRHeader.Fields("cp").Value <> 0 Then
                            rst_lclXBarRHeader.Fields("cp").Value = (rst_lclXBarRHeader.Fields("USLValue").Value - rst_lclXBarRHeader.Fields("LSLvalue").Value) / (6 * (rst_lclMean.Fields(1).Value / s_lclD2))
                        End If
                        ' For example, X double bar 10.4, LSL 8, R bar 1 and D2 2 give sigma 0.5
                        ' and 2.4 / 1.5 = 1.6 for the lower side.
                        i_lclForCpk = (rst_lclMean.Fields(0).Value - rst_lclXBarRHeader.Fields("LSLvalue").Value) / (3 * (rst_lclMean.Fields(1).Value / s_lclD2))
                        ' Continuing the comment's example with USL 12: (12 - 10.4) / 1.5 ≈ 1.07.
                        ' That is below the lower-side 1.6, so cpk is 1.07.
                        i_lclForCp = (rst_lclXBarRHeader.Fields("USLValue").Value - rst_lclMean.Fields(0).Value) / (3 * (rst_lclMean.Fields(1).Value / s_lclD2))
                        ' The smaller one-sided value is the cpk.
                        If i_lclForCpk < i_lclForCp Then
                            rst_lclXBarRHeader.Fields("cpk").Value = i_lclForCpk
                        Else
                            rst_lclXBarRHeader.Fields("cpk").Value = i_lclForCp
                        End If
                    End If
                    ' Saves this header's new values before moving on. An error anywhere stops the
                    ' loop, and later headers keep their old values.
                    rst_lclXBarRHeader.Update()
                    rst_lclXBarRHeader.MoveNext()
                End If
            Next i_lclCTR
        End If
        rst_lclXBarRHeader = Nothing
        rst_lclMean = Nothing
        Exit Sub
ERR_CalculateXBarRLimits:
        DisplayError(Err.Number, Err.Description, "clsGeneral : CalculateXBarRLimits", "")
    End Sub


    ''' <summary>
    ''' Recomputes X-bar and S limits, X double bar, S bar and capability for every XBarSHeader row.
    ''' Unlike the R routine, it takes A2, B3 and B4 from class fields rather than header columns.
    ''' </summary>
    Private Sub CalculateXBarSLimits()
        On Error GoTo ERR_CalculateXBarSLimits
        Dim i_lclCTR As Short
        Dim i_lclForCp As Double
        Dim i_lclForCpk As Double
        Dim rst_lclMean As ADODB.Recordset
        Dim rst_lclXBarSHeader As New ADODB.Recordset


        Dim fld_lclField As ADODB.Field
        i_lclCTR = 0
        i_lclForCp = 0
        i_lclForCpk = 0


        ' Opens the whole table, unfiltered by station, with a keyset cursor and optimistic
        ' locking so rows can be updated in place.
        rst_lclXBarSHeader.Open(" Select * from XBarSHeader order by ChartSerialNumber", db, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If rst_lclXBarSHeader.RecordCount > 0 Then
            rst_lclXBarSHeader.MoveFirst()
            For i_lclCTR = 0 To rst_lclXBarSHeader.RecordCount - 1
                fld_lclField = rst_lclXBarSHeader.Fields("SampleSize")
                Dim SampleSize As Short
                SampleSize = fld_lclField.Value
                PopulateConstants(SampleSize)
                fld_lclField.Value = SampleSize
                ' The second average, taken from the SampleRange column, is used as S bar in all
                ' the formulas below.
                rst_lclMean = db.Execute("Select avg(XBar), avg(SampleRange)  from XBarSDetail where chartserialnumber = " & rst_lclXBarSHeader.Fields("ChartSerialNumber").Value)
                ' This repeats the outer condition, which is already true, so every pass takes
                ' this branch, writes the row and advances.
                If rst_lclXBarSHeader.RecordCount > 0 Then
                    ' For example, X double bar 10, s_lclA2 0.5 and S bar 2 give limits 9 and 11.
                    rst_lclXBarSHeader.Fields("LCLXBar").Value = rst_lclMean.Fields(0).Value - (s_lclA2 * rst_lclMean.Fields(1).Value)               'Lower Control Limit for XBar
                    rst_lclXBarSHeader.Fields("UCLXBar").Value = rst_lclMean.Fields(0).Value + (s_lclA2 * rst_lclMean.Fields(1).Value)               'Upper Control Limit for XBar

                    ' For example, s_lclB3 0 and s_lclB4 2 with S bar 2 give s-chart limits 0 and
                    ' 4.
                    rst_lclXBarSHeader.Fields("LCLs").Value = s_lclB3 * rst_lclMean.Fields(1).Value                                                  'Lower Control Limit for s-Chart
                    rst_lclXBarSHeader.Fields("UCLs").Value = s_lclB4 * rst_lclMean.Fields(1).Value                                                  'Upper Control Limit for s-Chart

                    rst_lclXBarSHeader.Fields("XDoubleBar").Value = rst_lclMean.Fields(0).Value                                             'Double XBar Bar
                    rst_lclXBarSHeader.Fields("SBar").Value = rst_lclMean.Fields(1).Value                                                           'SBar

                    If rst_lclMean.Fields(1).Value <> 0 Then
                        If rst_lclXBarSHeader.Fields("cp").Value <> 0 Then
                            ' As in the R routine, cp changes only when the stored value is
                            ' nonzero. Sigma here is S bar / s_lclD2.
                            rst_lclXBarSHeader.Fields("cp").Value = (rst_lclXBarSHeader.Fields("USLValue").Value - rst_lclXBarSHeader.Fields("LSLvalue").Value) / (6 * (rst_lclMean.Fields(1).Value / s_lclD2))
                        End If
                        ' The same minimum rule as the R chart applies here, with S bar / D2 as
                        ' sigma.
                        i_lclForCpk = (rst_lclMean.Fields(0).Value - rst_lclXBarSHeader.Fields("LSLvalue").Value) / (3 * (rst_lclMean.Fields(1).Value / s_lclD2))
                        i_lclForCp = (rst_lclXBarSHeader.Fields("USLValue").Value - rst_lclMean.Fields(0).Value) / (3 * (rst_lclMean.Fields(1).Value / s_lclD2))
                        If i_lclForCpk < i_lclForCp Then
                            rst_lclXBarSHeader.Fields("cpk").Value = i_lclForCpk
                        Else
                            rst_lclXBarSHeader.Fields("cpk").Value = i_lclForCp
                        End If
                    End If
                    ' Saves the row; a failure jumps to the handler and leaves the remaining
                    ' headers unprocessed.
                    rst_lclXBarSHeader.Update()
                    rst_lclXBarSHeader.MoveNext()
                End If
            Next i_lclCTR
        End If
        rst_lclXBarSHeader = Nothing
        rst_lclMean = Nothing
        Exit Sub
ERR_CalculateXBarSLimits:
        DisplayError(Err.Number, Err.Description, "clsGeneral : CalculateXBarSLimits", "")
    End Sub


End Class
