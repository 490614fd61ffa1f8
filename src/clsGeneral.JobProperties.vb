' Computes the mean, average moving range, standard deviation and, on a recalculation boundary,
' control limits from the readings of one job parameter, and exposes job identifiers and
' capability results as properties of clsGeneral. CalAveragesFor100PercentInspection takes its
' inputs from class fields (job serial number, part parameter code, chart type, date and time
' window, chart constants, precision). It writes its results back into other fields, which
' LCLValue and UCLValue return after converting them to Double. Every member sends a runtime error
' to DisplayError instead of raising it to the caller.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System
Partial Friend Class clsGeneral

    ''' <summary>
    ''' Loads the readings in SQL order, then makes a single pass that sums the readings and the
    ''' absolute differences between neighbouring readings. It stores the rounded averages and the
    ''' standard deviation in class fields. Control limits are recomputed only when recalculation is
    ''' switched on and the sample count has reached the interval.
    ''' </summary>
    Public Sub CalAveragesFor100PercentInspection()

        Dim rst_lclReading As New ADODB.Recordset
        Dim s_lclSQL As String
        Dim d_lclArrXDoublebar() As Double
        Dim d_lclArrXDiff() As Double
        Dim d_lclXTotal As Double
        Dim d_lclRBarTotal As Double
        Dim s_lclTempNumber As Double
        Dim i_lclCtr As Short
        On Error GoTo ErrHandler

        d_lclXTotal = 0
        s_lclTempNumber = 0
        d_lclRBarTotal = 0
        i_lclCtr = 0

        ' History charts read every archived reading of the job and parameter, with no date or
        ' homogenization filter.
        If gblChartType = "HISTR" Then
            s_lclSQL = " Select Reading, ReadingDate,ReadingTime from HistoryJobReading where JobSerialno= " & l_lclJobSerialNumber & " and partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "' order by sampleno, ReadingSerialNo"
        Else
            If gblChartType = "ON" Then
                ' For "N", the join with JobSample drops readings of homogenized samples; "Y"
                ' keeps every reading. Any other value leaves the SQL empty, so the Execute call
                ' fails into ErrHandler.
                If s_lcl100PercentInsp = "N" Then
                    s_lclSQL = "select JR.Reading,JR.ReadingDate,JR.ReadingTime from  JobReading JR,JobSample JS where JR.JobSerialno=" & l_lclJobSerialNumber & " and JR.partparacode = '" & Replace(s_lclPartParaCode, "'", "''") & "' and  (JS.HomogenizationInd is null or JS.HomogenizationInd =  'N') and JR.JobSerialno = JS.JobSerialno  and JR.partparacode=JS.partparacode and JR.sampleno=JS.sampleno  order by JR.sampleno, JR.ReadingSerialNo"
                ElseIf s_lcl100PercentInsp = "Y" Then
                    s_lclSQL = " Select Reading, ReadingDate, ReadingTIme from JobReading  where JobSerialNo = " & l_lclJobSerialNumber & " and  PartParaCode = '" & Replace(s_lclPartParaCode, "'", "''") & "' order by Sampleno,ReadingSerialNo"
                End If
            Else
                ' Other chart types use the same two base queries without ordering, then limit the
                ' rows to the window from gblFromDates and s_lclTimeStart to gblToDates and
                ' s_lclTimeEnd.
                If s_lcl100PercentInsp = "N" Then
                    s_lclSQL = "select JR.Reading ,JR.ReadingDate,JR.ReadingTime from  JobReading JR,JobSample JS where  JR.JobSerialno= " & l_lclJobSerialNumber & " and JR.partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "' and  JR.JobSerialno=JS.JobSerialno and JR.partparacode=JS.partparacode  and JR.sampleno=JS.sampleno "
                ElseIf s_lcl100PercentInsp = "Y" Then
                    s_lclSQL = " Select Reading, ReadingDate, ReadingTIme from JobReading  where JobSerialNo = " & l_lclJobSerialNumber & " and  PartParaCode = '" & Replace(s_lclPartParaCode, "'", "''") & "' "
                End If


                ' A window spanning several days becomes three ORed conditions: on the first day
                ' at or after the start time, on the last day at or before the end time, or on any
                ' day strictly between. The outer parentheses keep the OR from escaping the job
                ' and parameter conditions.
                If gblFromDates <> gblToDates Then
                    s_lclSQL = s_lclSQL & " and ((ReadingDate = " & ChangeDateFormat(gblFromDates) & ""
                    If gblBackEnd = "ACCESS" Then
                        s_lclSQL = s_lclSQL & " and  cdate(format(ReadingTime,'" & Replace(s_lclTimeStr, "'", "''") & "')) >=  cdate('" & Replace(s_lclTimeStart, "'", "''") & "')) or (ReadingDate = " & ChangeDateFormat(gblToDates) & " and  cdate(format(ReadingTime,'" & Replace(s_lclTimeStr, "'", "''") & "')) <=  cdate('" & Replace(s_lclTimeEnd, "'", "''") & "'))"
                    ElseIf gblBackEnd = "ORACLE" Then
                        ' Both sides are prefixed with the same fixed date, so only the time of
                        ' day is compared.
                        s_lclSQL = s_lclSQL & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >=  to_date('01/01/2002'||'" & Replace(s_lclTimeStart, "'", "''") & "',  'dd/mm/yyyy hh:mi:ss am')) or  (ReadingDate = " & ChangeDateFormat(gblToDates) & " and  to_date('01-01-2002'||ReadingTime,  'dd/mm/yyyy hh:mi:ss pm') <=  to_date('01/01/2002'||'" & Replace(s_lclTimeEnd, "'", "''") & "',  'dd/mm/yyyy hh:mi:ss am')) "
                    ElseIf gblBackEnd = "DB2" Then
                        ' DB2 time conditions come from DB2TimeBulider, using s_StartTimeStamp and
                        ' s_EndTimeStamp rather than the plain time strings.
                        s_lclSQL = s_lclSQL & " and " & DB2TimeBulider("ReadingTime", s_StartTimeStamp) & ")"
                        s_lclSQL = s_lclSQL & " OR (ReadingDate = " & ChangeDateFormat(gblToDates)
                        s_lclSQL = s_lclSQL & " And " & DB2TimeBulider("ReadingTime", s_EndTimeStamp) & ")"
                    Else
                        ' Any backend not named above gets T-SQL convert with style 109 for both
                        ' the stored time and the bound.
                        s_lclSQL = s_lclSQL & " and  convert(datetime,ReadingTime,109) >=  convert(datetime,'" & Replace(s_lclTimeStart, "'", "''") & "',109)) or  (ReadingDate = " & ChangeDateFormat(gblToDates) & " and  convert(datetime,ReadingTime,109) <=  convert(datetime,'" & Replace(s_lclTimeEnd, "'", "''") & "',109))"
                    End If
                    ' Closes the group opened for the first day. For 01/05 to 03/05, every reading
                    ' on 02/05 passes whatever its time.
                    s_lclSQL = s_lclSQL & " or (ReadingDate > " & ChangeDateFormat(gblFromDates) & " and ReadingDate < " & ChangeDateFormat(gblToDates) & "))"
                End If

                ' A one-day window needs the reading date to equal that day and the time to lie
                ' between both bounds.
                If gblFromDates = gblToDates Then

                    s_lclSQL = s_lclSQL & " and ReadingDate = " & ChangeDateFormat(gblFromDates)
                    If gblBackEnd = "ACCESS" Then
                        s_lclSQL = s_lclSQL & " and  cdate(format(ReadingTime, '" & Replace(s_lclTimeStr, "'", "''") & "')) >=  cdate('" & Replace(s_lclTimeStart, "'", "''") & "') and  cdate(format(ReadingTime,'" & Replace(s_lclTimeStr, "'", "''") & "')) <= cdate('" & Replace(s_lclTimeEnd, "'", "''") & "')"
                    ElseIf gblBackEnd = "ORACLE" Then
                        s_lclSQL = s_lclSQL & " and  to_date('01/01/2002'||ReadingTime, 'dd/mm/yyyy hh:mi:ss pm') >=  to_date('01/01/2002'||'" & Replace(s_lclTimeStart, "'", "''") & "',  'dd/mm/yyyy hh:mi:ss am') and  to_date('01-01-2002'||ReadingTime,  'dd/mm/yyyy hh:mi:ss pm') <=  to_date('01/01/2002'||'" & Replace(s_lclTimeEnd, "'", "''") & "',  'dd/mm/yyyy hh:mi:ss am') "
                    ElseIf gblBackEnd = "DB2" Then
                        s_lclSQL = s_lclSQL & " and " & DB2TimeBulider("ReadingTime", s_StartTimeStamp)
                        s_lclSQL = s_lclSQL & " And " & DB2TimeBulider("ReadingTime", s_EndTimeStamp)
                    Else
                        s_lclSQL = s_lclSQL & " and  convert(datetime,ReadingTime,109) >=  convert(datetime,'" & Replace(s_lclTimeStart, "'", "''") & "',109) and  convert(datetime,ReadingTime,109) <=  convert(datetime,'" & Replace(s_lclTimeEnd, "'", "''") & "',109)"
                    End If
                End If
            End If
        End If

        ' Adds to the already built online query a subquery that again keeps only samples that are
        ' not homogenized.
        If gblChartType = "ON" Then
            If s_lcl100PercentInsp = "N" Then
                s_lclSQL = s_lclSQL & " AND JR.sampleno IN (SELECT sampleno from Jobsample  where (HomogenizationInd is null or HomogenizationInd =  'N') and JobSerialno= " & l_lclJobSerialNumber & " and  partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "')  order by JR.sampleno, JR.ReadingSerialNo"
            End If
        End If

            rst_lclReading = db.Execute(s_lclSQL)
            ' Moving to the last row and back ensures RecordCount holds the full row count before
            ' it sizes the arrays. With no rows, the move is skipped.
            If rst_lclReading.RecordCount > 0 Then
                rst_lclReading.MoveLast()
                rst_lclReading.MoveFirst()
            End If

            ' Both arrays hold one slot per row. The second array keeps, at each index, the
            ' difference from the previous reading.
            ReDim d_lclArrXDoublebar(rst_lclReading.RecordCount - 1)
            ReDim d_lclArrXDiff(rst_lclReading.RecordCount - 1)

            ' The counter is a Short, so a result above 32767 rows overflows and lands in
            ' ErrHandler.
            For i_lclCtr = 0 To rst_lclReading.RecordCount - 1
                d_lclArrXDoublebar(i_lclCtr) = rst_lclReading.Fields("Reading").Value
                If i_lclCtr = 0 Then
                    d_lclArrXDiff(i_lclCtr) = 0
                Else
                    ' Moving range against the previous reading, held in s_lclTempNumber. For
                    ' readings 10, 12, 9 the ranges are 0, 2, 3. The first is never added, so the
                    ' range total is 5 and the reading total is 31.
                    d_lclArrXDiff(i_lclCtr) = Math.Abs(s_lclTempNumber - d_lclArrXDoublebar(i_lclCtr))
                    d_lclRBarTotal = d_lclRBarTotal + d_lclArrXDiff(i_lclCtr)
                End If
                d_lclXTotal = d_lclXTotal + d_lclArrXDoublebar(i_lclCtr)
                s_lclTempNumber = d_lclArrXDoublebar(i_lclCtr)
                rst_lclReading.MoveNext()
            Next i_lclCtr

            ' After the For loop, i_lclCtr is one past its last value, which equals the row count.
            ' Both totals are divided by the number of readings: 5/3 gives an R-bar of 1.667 and
            ' 31/3 gives a mean of 10.333 at three decimals. FormatNumber rounds to
            ' i_lclPrecisionInd places before the value is stored back as a Double.
            d_lclRBarTotal = FormatNumber((d_lclRBarTotal / i_lclCtr), i_lclPrecisionInd)
            d_lclXTotal = FormatNumber((d_lclXTotal / i_lclCtr), i_lclPrecisionInd)
            ' The standard deviation is taken over the raw, unrounded readings and the same row
            ' count.
            d_lclStandardDeviation = cCommon.StandardDeviation(d_lclArrXDoublebar, (i_lclCtr))
            d_lclXDoubleBar = CStr(d_lclXTotal)
            d_lclRBar = CStr(d_lclRBarTotal)
            If s_lclRepetativeReCalc = "Y" Then
                ' Limits are refreshed only when the non-homogenized sample count is an exact
                ' multiple of the interval. With 20 samples, 2 of them homogenized and an interval
                ' of 6, 18 Mod 6 = 0 and the limits are recomputed. A zero interval makes Mod
                ' raise an error, which goes to ErrHandler.
                If ((l_lclSampleNo - i_lclHomogenizedSamples) Mod (i_lclReCalcLimitAfterSamples)) = 0 Then

                    ' Range chart limits scale R-bar by D4 and D3. Each is rounded to the same
                    ' precision as the averages.
                    d_lclUCLr = CStr(s_lclD4 * CDbl(d_lclRBar))
                    d_lclUCLr = FormatNumber((d_lclUCLr), i_lclPrecisionInd)
                    d_lclLCLr = CStr(s_lclD3 * CDbl(d_lclRBar))
                    d_lclLCLr = FormatNumber((d_lclLCLr), i_lclPrecisionInd)

                    ' Individuals limits lie E2 times R-bar on either side of the mean. With a
                    ' mean of 10.333, an R-bar of 1.667 and E2 = 2.66, UCL = 14.767 and LCL =
                    ' 5.899.
                    d_lclUClx = CStr(d_lclXTotal + s_lclE2 * CDbl(d_lclRBar))
                    d_lclUClx = FormatNumber((d_lclUClx), i_lclPrecisionInd)

                    d_lclLCLx = CStr(d_lclXTotal - s_lclE2 * CDbl(d_lclRBar))
                    d_lclLCLx = FormatNumber((d_lclLCLx), i_lclPrecisionInd)

                End If

            End If


            rst_lclReading = Nothing

        Exit Sub

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Returns True when the corrective action records of the job parameter hold at least one
    ''' non-empty root cause, so there is data for a Pareto chart. The grouped result stays in the
    ''' class field rst_lclDetail, one row per root cause with its count. On an error, the handler
    ''' runs and the function returns False.
    ''' </summary>
    Private Function CheckForPareto() As Boolean
        Dim s_lclSQL As String

        On Error GoTo ErrHandler

        If gblChartType = "HISTR" Then
            s_lclSQL = " Select RootCause, count(Rootcause) from HistCorrectiveAction  where jobserialno= " & l_lclJobSerialNumber & " and  partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "' and  RootCause <> ''  group by RootCause"
        Else
            s_lclSQL = " Select RootCause, count(Rootcause) from CorrectiveAction  where jobserialno= " & l_lclJobSerialNumber & " and  partparacode= '" & Replace(s_lclPartParaCode, "'", "''") & "' and  RootCause <> ''  group by RootCause"
        End If

        ' The recordset is kept in a shared field rather than a local, so the grouped counts
        ' remain after the function returns.
        rst_lclDetail = db.Execute(s_lclSQL)

        If rst_lclDetail.RecordCount > 0 Then
            CheckForPareto = True
        Else
            CheckForPareto = False
        End If
        Exit Function

ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' This and the following write-only properties only store a job identifier in its field. No
    ''' validation or conversion is done.
    ''' </summary>
    Public WriteOnly Property WorkOrderNo() As String
        Set(ByVal Value As String)
            On Error GoTo ErrHandler
            s_lclWorkOrderNumber = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property PartNo() As String
        Set(ByVal Value As String)
            On Error GoTo ErrHandler
            s_lclPartNo = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property BatchNo() As String
        Set(ByVal Value As String)
            On Error GoTo ErrHandler
            s_lclBatchNo = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property ProcessCode() As String
        Set(ByVal Value As String)
            On Error GoTo ErrHandler
            s_lclProcessCode = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property MachineNo() As String
        Set(ByVal Value As String)
            On Error GoTo ErrHandler
            s_lclMachineNumber = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property StationNo() As String
        Set(ByVal Value As String)
            On Error GoTo ErrHandler
            s_lclStationNo = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public WriteOnly Property DateWorkOrderDate() As String
        Set(ByVal Value As String)
            On Error GoTo ErrHandler
            s_lclDateWorkOrderDate = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored standard deviation estimate unchanged. Nothing in this class sets it.
    ''' </summary>
    Public ReadOnly Property StdDevRBarByD2() As Double
        Get
            On Error GoTo ErrHandler
            StdDevRBarByD2 = d_lclStdDevRBarByD2

            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    ''' <summary>
    ''' Cp, Cpk, Pp and Pk values are plain field pass-throughs. The caller supplies whatever value
    ''' is later read back.
    ''' </summary>
    Public Property CpValue() As Double
        Get
            On Error GoTo ErrHandler
            CpValue = d_lclCpValue
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
        Set(ByVal Value As Double)
            On Error GoTo ErrHandler
            d_lclCpValue = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public Property CpkValue() As Double
        Get
            On Error GoTo ErrHandler
            CpkValue = d_lclCpkValue
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
        Set(ByVal Value As Double)
            On Error GoTo ErrHandler
            d_lclCpkValue = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public Property PpValue() As Double
        Get
            On Error GoTo ErrHandler
            PpValue = d_lclPpValue
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
        Set(ByVal Value As Double)
            On Error GoTo ErrHandler
            d_lclPpValue = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    Public Property PpkValue() As Double
        Get
            On Error GoTo ErrHandler
            PpkValue = d_lclPpkValue
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
        Set(ByVal Value As Double)
            On Error GoTo ErrHandler
            d_lclPpkValue = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property

    ''' <summary>
    ''' d_lclLCLx holds a value converted by CStr. If it cannot be converted back to Double, the
    ''' handler reports the error and the property returns 0.
    ''' </summary>
    Public ReadOnly Property LCLValue() As Double
        Get
            On Error GoTo ErrHandler

            LCLValue = CDbl(d_lclLCLx)

            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    ''' <summary>
    ''' Returns the individuals upper limit from the last recalculation, with the same conversion
    ''' and error behaviour as LCLValue.
    ''' </summary>
    Public ReadOnly Property UCLValue() As Double
        Get
            On Error GoTo ErrHandler
            UCLValue = CDbl(d_lclUClx)
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
    End Property

    ''' <summary>
    ''' Stores and returns the absolute nominal value as given, with no rounding.
    ''' </summary>
    Public Property AbsNominalVal() As Double
        Get
            On Error GoTo ErrHandler
            AbsNominalVal = d_lclAbsNominalValue
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Get
        Set(ByVal Value As Double)
            On Error GoTo ErrHandler
            d_lclAbsNominalValue = Value
            Exit Property

ErrHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Set
    End Property
End Class
