' Computes Box-Cox capability indices from class fields, runs an Anderson-Darling normality test,
' and queries corrective-action trend tables to decide which samples to colour and whether to
' offer a corrective-action menu. The capability functions read the transformed mean, standard
' deviations and limits from fields, and write their results back to fields rather than returning
' them. AndersonDarling drives the normality path: it sorts the readings, takes probabilities and
' logarithms, then calls CalculateADStat and CalculateCV and compares the two results.
' ColouringTrendsBlue must run before ColourSampleBlue, since it fills the sample array that
' ColourSampleBlue searches. Most routines catch runtime errors with On Error and pass them to
' DisplayError instead of raising them.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Friend Class clsGeneral


        ''' <summary>
        ''' Cp is (USL - LSL) / (6 * sigma), using the Box-Cox limits and deviation. The result goes
        ''' into d_lclCpBoxCox, not into the return value. Example: USL 10, LSL 4, sigma 0.5 gives 6
        ''' / 3 = 2.
        ''' </summary>
        Private Function CalculateCpByBoxCox() As Object
            Err.Clear()

            On Error GoTo ErrorHandler

            ' The field is reset first, so a zero deviation leaves Cp at 0 rather than keeping an
            ' earlier job's value.
            d_lclCpBoxCox = 0

            If 6 * d_lclStdDevBoxCox = 0 Then
                'do nothing
            Else
                d_lclCpBoxCox = (d_lclUslBoxCox - d_lclLslBoxCox) / (6 * d_lclStdDevBoxCox)
            End If

            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Cpk is the smaller of the two one-sided indices. Example: mean 8, LSL 4, USL 10, sigma
        ''' 0.5 gives 4 / 1.5 = 2.667 and 2 / 1.5 = 1.333, so Cpk is 1.333.
        ''' </summary>
        Private Function CalculateCpkByBoxCox() As Object
            Err.Clear()

            On Error GoTo ErrorHandler

            Dim d_lclMinCp As Double
            Dim d_lclMaxCp As Double

            d_lclMinCp = 0
            d_lclMaxCp = 0

            ' When the deviation is zero, both sides stay at 0, so Cpk becomes 0.
            If 3 * d_lclStdDevBoxCox = 0 Then
                'do nothing
            Else
                d_lclMinCp = (d_lclMeanBoxCox - d_lclLslBoxCox) / (3 * d_lclStdDevBoxCox)
                d_lclMaxCp = (d_lclUslBoxCox - d_lclMeanBoxCox) / (3 * d_lclStdDevBoxCox)
            End If

            If d_lclMinCp <= d_lclMaxCp Then
                d_lclCpkBoxCox = d_lclMinCp
            Else
                d_lclCpkBoxCox = d_lclMaxCp
            End If

            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Same formula as Cp, but it divides by d_lclStdDevBoxCoxPpk and stores the result in
        ''' d_lclPpBoxCox.
        ''' </summary>
        Private Function CalculatePpByBoxCox() As Object
            Err.Clear()

            On Error GoTo ErrorHandler

            d_lclPpBoxCox = 0

            If 6 * d_lclStdDevBoxCoxPpk = 0 Then
                'do nothing
            Else
                d_lclPpBoxCox = (d_lclUslBoxCox - d_lclLslBoxCox) / (6 * d_lclStdDevBoxCoxPpk)
            End If

            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Mirrors CalculateCpkByBoxCox with d_lclStdDevBoxCoxPpk. The mean and limits are the same
        ''' fields Cpk uses.
        ''' </summary>
        Private Function CalculatePpkByBoxCox() As Object
            Err.Clear()

            On Error GoTo ErrorHandler

            Dim d_lclMinCp As Double
            Dim d_lclMaxCp As Double

            d_lclMinCp = 0
            d_lclMaxCp = 0

            If 3 * d_lclStdDevBoxCoxPpk = 0 Then
                'do nothing
            Else
                d_lclMinCp = (d_lclMeanBoxCox - d_lclLslBoxCox) / (3 * d_lclStdDevBoxCoxPpk)
                d_lclMaxCp = (d_lclUslBoxCox - d_lclMeanBoxCox) / (3 * d_lclStdDevBoxCoxPpk)
            End If

            If d_lclMinCp <= d_lclMaxCp Then
                d_lclPpkBoxCox = d_lclMinCp
            Else
                d_lclPpkBoxCox = d_lclMaxCp
            End If

            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Counts the non-null xbar rows in historyjobsample for the given code and the job in
        ''' l_lclJobSerialNumber. Only rows whose homogenization flag is 'N' or null are counted. A
        ''' missing or null count gives 0, and so does an error.
        ''' </summary>
        Private Function CountSample(ByRef s_PartPara As String) As Integer
            Dim mrstRec As ADODB.Recordset
            Dim s_Query As String

            Err.Clear()

            On Error GoTo ErrorHandler

            s_Query = ""

            ' Quotes in the code are doubled so it fits inside the SQL literal. The job serial
            ' number is numeric and is appended unquoted.
            s_Query = " Select count(xbar) " & " from historyjobsample " & " where PartParaCode = '" & Replace(VB.Trim(s_PartPara), "'", "''") & "' and JobSerialNo = " & VB.Trim(CType(l_lclJobSerialNumber, String)) & _
                      " and (HomogenizationInd = 'N' or HomogenizationInd is null)"

            mrstRec = db.Execute(s_Query)

            If mrstRec.RecordCount > 0 Then
                If Not IsDBNull(mrstRec.Fields(0).Value) Then
                    CountSample = mrstRec.Fields(0).Value
                Else
                    CountSample = 0
                End If
            Else
                CountSample = 0
            End If

            mrstRec = Nothing

            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Returns True when histCorrectiveAction has a row for the field s_lclPartParaCode and the
        ''' current job with a trend in the list. s_trendNo is pasted verbatim into the IN clause,
        ''' so the caller passes a comma-separated list such as "1,2".
        ''' </summary>
        Private Function CheckTrend(ByRef s_trendNo As String) As Boolean
            Dim mrstRec As ADODB.Recordset
            Dim s_Query As String

            Err.Clear()

            On Error GoTo ErrorHandler

            s_Query = ""

            s_Query = " SELECT count(*)" & " from histCorrectiveAction CA" & " where " & " CA.PartParaCode = '" & Replace(VB.Trim(s_lclPartParaCode), "'", "''") & "' and CA.JobSerialNo =  " & VB.Trim(CType(l_lclJobSerialNumber, String)) & _
                " and trend in ( " & s_trendNo & " )"

            mrstRec = db.Execute(s_Query)

            If mrstRec.RecordCount > 0 And mrstRec.Fields(0).Value > 0 Then
                CheckTrend = True
            Else
                CheckTrend = False
            End If

            mrstRec = Nothing

            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Sorts Readings ascending in place, which changes the caller's array because it is ByRef.
        ''' It copies the sorted values into d_lclarrData, sets the mean, and calls TransformData.
        ''' It then builds the Anderson-Darling log terms from the values in d_lclarrStdNormalData.
        ''' The result is 1 when the statistic falls below the critical value, otherwise 0, and also
        ''' 0 if an error occurs.
        ''' </summary>
        Public Function AndersonDarling(ByRef Readings() As Double, ByRef NoOfReadings As Integer) As Short
            Err.Clear()
            On Error GoTo ErrorHandler

            Dim d_logOf1_z() As Double
            Dim d_logOfZ() As Double
            Dim d_stdNormal_Sort() As Double
            Dim i As Short
            Dim d_temp As Double
            Dim d_temp1 As Double
            Dim d_Temp2 As Double
            Dim i_Cnt As Short

            i = 0
            'get the numbers sorted
            d_temp = 0
            d_temp1 = 0
            d_Temp2 = 0

            l_lclNoOfReadings = NoOfReadings
            ' ReDim gives indices 0 to N, but only 0 to N-1 are filled.
            ReDim d_lclarrData(l_lclNoOfReadings)

            ' For each position i, the inner loop keeps the smallest value seen in d_temp and
            ' pushes each displaced value back into the array. Example: 3,1,2 becomes 1,3,2 after
            ' i=0 and 1,2,3 after i=1.
            For i = 0 To l_lclNoOfReadings - 1
                d_temp = Readings(i)

                For i_Cnt = i + 1 To l_lclNoOfReadings - 1

                    If Readings(i_Cnt) < d_temp Then
                        d_Temp2 = Readings(i_Cnt)

                        Readings(i_Cnt) = d_temp
                        d_temp = d_Temp2
                    End If
                Next i_Cnt

                If i = l_lclNoOfReadings - 1 Then

                    d_Temp2 = Readings(i)
                End If

                Readings(i) = d_temp
                d_lclarrData(i) = d_temp

            Next i
            'end of sort

            d_lclMean = CalculateMean(d_lclarrData, l_lclNoOfReadings)

            ' FormatNumber returns a string, and with Option Strict Off it is converted back to
            ' Double. The mean is kept rounded to one decimal.
            d_lclMean = FormatNumber((d_lclMean), 1)

            ' transformation
            TransformData()

            ReDim d_stdNormal_Sort(l_lclNoOfReadings)

            For i = 0 To l_lclNoOfReadings - 1
                ' Each standardized value is rounded to two decimals before
                ' FindStdNormalProbability turns it into a probability.
                d_stdNormal_Sort(i) = FindStdNormalProbability(FormatNumber(d_lclarrStdNormalData(i), 2))
            Next i

            ' find log of z
            ReDim d_logOfZ(l_lclNoOfReadings)

            For i = 0 To l_lclNoOfReadings - 1

                ' A zero probability is stored as negative infinity, the value of Log(0).
                If d_stdNormal_Sort(i) = 0 Then
                    d_logOfZ(i) = Double.NegativeInfinity
                Else
                    d_logOfZ(i) = FormatNumber(Math.Log(d_stdNormal_Sort(i)), 13)
                End If
            Next i

            ReDim d_logOf1_z(l_lclNoOfReadings)

            ' The second term pairs position i with its mirror N-1-i, taking ln(1 - F) of the
            ' opposite end of the sorted data. Example: with N = 5, i = 0 uses index 4.
            For i = 0 To l_lclNoOfReadings - 1
                d_temp1 = 1 - d_stdNormal_Sort(l_lclNoOfReadings - (i + 1))

                d_logOf1_z(i) = FormatNumber(Math.Log(d_temp1), 13)
            Next i

            ' After the loop finishes, i equals l_lclNoOfReadings, so the count of readings is
            ' what is passed as i_Cnt.
            CalculateADStat(d_logOfZ, d_logOf1_z, i)

            'find critical value
            d_lclCalCV = CalculateCV(l_lclNoOfReadings)

            ' The statistic is tested against the threshold with a strict less-than, so a tie
            ' gives 0.
            If d_lclCalAD < d_lclCalCV Then
                AndersonDarling = 1
            Else
                AndersonDarling = 0
            End If


            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")

        End Function

        ''' <summary>
        ''' Computes A² = sum over k = 1..N of ((1 - 2k) / N) * (ln F_k + ln(1 - F_(N+1-k))), then
        ''' subtracts N. Example: for N = 2 the weights are -0.5 and -1.5. The result goes into
        ''' d_lclCalAD. The subtracted count is the field l_lclNoOfReadings, which equals i_Cnt when
        ''' AndersonDarling is the caller.
        ''' </summary>
        Private Function CalculateADStat(ByRef d_logOfZ() As Double, ByRef d_logOf1_Z() As Double, ByRef i_Cnt As Short) As Object
            Err.Clear()

            On Error GoTo ErrorHandler
            Dim i_counter As Short
            Dim d_temp As Double
            Dim d_Total As Double
            Dim d_logOfZ_PlusLogOf1_Z As Double

            d_temp = 0
            d_Total = 0
            i_counter = 0

            For i_counter = 0 To i_Cnt - 1
                d_temp = ((1 - 2 * (i_counter + 1)) / i_Cnt)
                d_logOfZ_PlusLogOf1_Z = d_logOfZ(i_counter) + d_logOf1_Z(i_counter)
                d_temp = d_temp * d_logOfZ_PlusLogOf1_Z
                ' Each term is rounded to 13 decimals before it is added to the total.
                d_Total = d_Total + FormatNumber((d_temp), 13)
            Next i_counter

            d_lclCalAD = d_Total - l_lclNoOfReadings
            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' The threshold is 0.752 divided by the factor 1 + 0.75/n + 2.25/n². Example: n = 10 gives
        ''' 1 + 0.075 + 0.0225 = 1.0975, so the threshold is about 0.6852.
        ''' </summary>
        Private Function CalculateCV(ByRef l_Cnt As Integer) As Double
            Dim d_temp As Double

            Err.Clear()

            On Error GoTo ErrorHandler

            d_temp = 0.752 / (1 + (0.75 / l_Cnt) + (2.25 / (l_Cnt * l_Cnt)))


            CalculateCV = d_temp

            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Finds the distinct sample numbers that have a non-null corrective action and a trend
        ''' from the set for the chart type. It reads CorrectiveAction for live charts and
        ''' HistCorrectiveAction for history charts. The results are stored in
        ''' i_lclarrTrendBlueColor for ColourSampleBlue.
        ''' </summary>
        Public Function ColouringTrendsBlue(ByRef s_WODate As String, ByRef JobSrNo As Integer, ByRef s_PartParaCode As String, ByRef s_PartNo As String, ByRef s_Wono As String, ByRef s_ProcessCode As String, ByRef s_MachineNo As String, ByRef s_Batchno As String, ByRef s_StationNo As String, ByRef s_type As Object) As Object
            Err.Clear()

            On Error GoTo ErrorHandler

            Dim mrstTemp As ADODB.Recordset
            Dim s_lclQuery As String
            Dim i_counter As Short
            Dim s_lclTrendQuery As String
            i_counter = 0
            ' s_type is an Object, so with Option Strict Off this is a late-bound string
            ' comparison. Avg covers trends 1, 2, 4, 5, 8, 9, 12 and 14-19. Range covers 3, 6, 7,
            ' 10, 11, 13 and 20-25.
            If s_type = "Avg" Then
                s_lclTrendQuery = "((Trend=1) or (Trend=2)or (Trend=4)or (Trend=5) or (Trend=8) or (Trend=9)or (Trend=12) or (Trend=14) or (Trend=15)or (Trend=16)or (Trend=17)or (Trend=18) or (Trend=19))"
            ElseIf s_type = "Range" Then
                s_lclTrendQuery = "((Trend=3) or (Trend=6)or (Trend=7)or (Trend=10) or (Trend=11) or (Trend=13)or (Trend=20) or (Trend=21) or (Trend=22)or (Trend=23)or (Trend=24)or (Trend=25))"
            End If
            If b_lclHistoryChart = False Then
                s_lclQuery = "Select distinct(SampleNo) from CorrectiveAction " & " where WorkOrderDate= " & ChangeDateFormat(s_WODate) & " and JobSerialno= " & JobSrNo & " and PartParaCode= '" & Replace(s_PartParaCode, "'", "''") & "'" & " and PartNo = '" & Replace(s_PartNo, "'", "''") & "' and WorkOrderNo = '" & Replace(s_Wono, "'", "''") & "' and ProcessCode = '" & Replace(s_ProcessCode, "'", "''") & "' and MachineNo= '" & Replace(s_MachineNo, "'", "''") & "' and BatchNo= '" & Replace(s_Batchno, "'", "''") & "' and correctiveaction is not null " & " and " & s_lclTrendQuery
            Else
                If b_lclHistoryForm = True Then
                    s_lclQuery = "Select distinct(SampleNo) from HistCorrectiveAction " & " where WorkOrderDate= " & ChangeDateFormat(s_WODate) & " and JobSerialno= " & JobSrNo & " and PartParaCode= '" & Replace(s_PartParaCode, "'", "''") & "'" & " and PartNo = '" & Replace(s_PartNo, "'", "''") & "' and WorkOrderNo = '" & Replace(s_Wono, "'", "''") & "' and ProcessCode = '" & Replace(s_ProcessCode, "'", "''") & "' and MachineNo= '" & Replace(s_MachineNo, "'", "''") & "' and BatchNo= '" & Replace(s_Batchno, "'", "''") & "' and correctiveaction is not null " & " and " & s_lclTrendQuery
                Else
                    ' On this path the date is inserted without ChangeDateFormat, so the caller
                    ' must already pass it in a form the SQL accepts.
                    s_lclQuery = "Select distinct(SampleNo) from HistCorrectiveAction " & " where WorkOrderDate= " & s_WODate & " and JobSerialno= " & JobSrNo & " and PartParaCode= '" & Replace(s_PartParaCode, "'", "''") & "'" & " and PartNo = '" & Replace(s_PartNo, "'", "''") & "' and WorkOrderNo = '" & Replace(s_Wono, "'", "''") & "' and ProcessCode = '" & Replace(s_ProcessCode, "'", "''") & "' and MachineNo= '" & Replace(s_MachineNo, "'", "''") & "' and BatchNo= '" & Replace(s_Batchno, "'", "''") & "' and correctiveaction is not null " & " and " & s_lclTrendQuery
                End If
            End If

            mrstTemp = db.Execute(s_lclQuery)

            If mrstTemp.RecordCount > 0 Then
                ' The array is sized to the row count. A row with a null SampleNo leaves 0 in its
                ' slot.
                ReDim i_lclarrTrendBlueColor(mrstTemp.RecordCount - 1)
                If mrstTemp.RecordCount > 0 Then
                    mrstTemp.MoveFirst()
                End If
                For i_counter = 0 To mrstTemp.RecordCount - 1
                    If Not IsDBNull(mrstTemp.Fields("SampleNo").Value) Then
                        i_lclarrTrendBlueColor(i_counter) = mrstTemp.Fields("SampleNo").Value
                    End If
                    mrstTemp.MoveNext()
                Next i_counter
            Else
                ' With no rows this creates a single element holding 0, so UBound still works in
                ' ColourSampleBlue.
                ReDim i_lclarrTrendBlueColor(mrstTemp.RecordCount)
            End If


            Exit Function

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function
        ''' <summary>
        ''' Searches the array filled by ColouringTrendsBlue and returns True at the first match,
        ''' otherwise False. If that array was never filled, UBound fails, DisplayError runs, and
        ''' the result is False.
        ''' </summary>
        Public Function ColourSampleBlue(ByRef SampleNo As Integer) As Boolean
            Err.Clear()

            On Error GoTo ErrorHandler
            Dim i_Counter As Short

            For i_Counter = 0 To UBound(i_lclarrTrendBlueColor) Step 1
                If SampleNo = i_lclarrTrendBlueColor(i_Counter) Then
                    Return True
                Else
                    ColourSampleBlue = False
                End If
            Next i_Counter
            Exit Function
ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

        ''' <summary>
        ''' Returns True when CorrectiveAction has a row for this job, parameter and sample whose
        ''' trend belongs to the chart type's set. When b_Homogen is set on an Avg chart, only
        ''' trends 1 and 2 count. An empty type returns False without a query.
        ''' </summary>
        Public Function ChkToDispCorrActMenu(ByRef l_JobSrlNo As Integer, ByRef s_ParameterCode As String, ByRef l_lclSampleNos As Integer, ByRef s_lclType As String, Optional ByRef b_Homogen As Boolean = False) As Boolean
            Dim mrstTemp As ADODB.Recordset
            Dim s_lclQueryStr As String
            Dim s_lclTrendQueryStr As String
            Err.Clear()
            On Error GoTo ErrorHandler

            'Self correcting trend
            If b_Homogen = True And s_lclType = "Avg" Then
                s_lclTrendQueryStr = ""
                'X Bar chart : 2 Out of Control Trends 1 , 2
                s_lclTrendQueryStr = "((Trend=1) or (Trend=2))"
                ' Unlike ColouringTrendsBlue, this filters only on job, parameter and sample, and
                ' always reads the live CorrectiveAction table.
                s_lclQueryStr = "Select * from CorrectiveAction where JobSerialno=" & CStr(l_JobSrlNo) & " and PartParaCode='" & Replace(VB.Trim(s_ParameterCode), "'", "''") & "' and SampleNo = " & VB.Trim(CStr(l_lclSampleNos))
                s_lclQueryStr = s_lclQueryStr & " and " & s_lclTrendQueryStr
                mrstTemp = db.Execute(s_lclQueryStr)
                If mrstTemp.RecordCount > 0 Then
                    ChkToDispCorrActMenu = True
                Else
                    ChkToDispCorrActMenu = False
                End If
                mrstTemp = Nothing
                Exit Function
            End If
            'Self correcting trend - End
            s_lclTrendQueryStr = ""
            '1. R Chart : 3 Out of Control Trends 3, 6, 7, 10, 11, 13, 20, 21, 22, 23, 24, 25
            '2. X Bar chart : 2 Out of Control Trends 1 , 2
            '3. R Chart & X Bar chart : 6 Out of Control Trend - 4, 5, 8, 9, 12, 14, 15, 16, 17, 18, 19
            If s_lclType = "" Then
                ChkToDispCorrActMenu = False
                Exit Function
            ElseIf s_lclType = "Avg" Then
                s_lclTrendQueryStr = "((Trend=1) or (Trend=2)or (Trend=4)or (Trend=5) or (Trend=8) or (Trend=9)or (Trend=12) or (Trend=14) or (Trend=15)or (Trend=16)or (Trend=17)or (Trend=18) or (Trend=19))"
            ElseIf s_lclType = "Range" Then
                s_lclTrendQueryStr = "((Trend=3) or (Trend=6)or (Trend=7)or (Trend=10) or (Trend=11) or (Trend=13)or (Trend=20) or (Trend=21) or (Trend=22)or (Trend=23)or (Trend=24)or (Trend=25))"
            End If
            s_lclQueryStr = ""
            s_lclQueryStr = "Select * from CorrectiveAction where JobSerialno=" & CStr(l_JobSrlNo) & " and PartParaCode='" & Replace(VB.Trim(s_ParameterCode), "'", "''") & "' and SampleNo = " & VB.Trim(CStr(l_lclSampleNos))
            s_lclQueryStr = s_lclQueryStr & " and " & s_lclTrendQueryStr
            mrstTemp = db.Execute(s_lclQueryStr)
            If mrstTemp.RecordCount > 0 Then
                ChkToDispCorrActMenu = True
            Else
                ChkToDispCorrActMenu = False
            End If
            mrstTemp = Nothing
            Exit Function
ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")

        End Function

        ''' <summary>
        ''' Turns a 1-based column number into spreadsheet letters in s_lclALPHA. Above 26, it
        ''' recurses for the prefix (n-1)\26 and the last letter ((n-1) Mod 26)+1. Example: 28 gives
        ''' prefix 27\26 = 1 ("A") and last 27 Mod 26 + 1 = 2 ("B"), so "AB". i_Col is ByRef, so the
        ''' caller's variable ends up holding the last-letter index. Zero or a negative number
        ''' leaves s_lclALPHA unchanged.
        ''' </summary>
        Public Sub CatchAlphabet(ByRef i_Col As Short)

            Dim i As Short

            Err.Clear()
            On Error GoTo here

            If i_Col = 1 Then
                s_lclALPHA = "A"
            ElseIf i_Col = 2 Then
                s_lclALPHA = "B"
            ElseIf i_Col = 3 Then
                s_lclALPHA = "C"
            ElseIf i_Col = 4 Then
                s_lclALPHA = "D"
            ElseIf i_Col = 5 Then
                s_lclALPHA = "E"
            ElseIf i_Col = 6 Then
                s_lclALPHA = "F"
            ElseIf i_Col = 7 Then
                s_lclALPHA = "G"
            ElseIf i_Col = 8 Then
                s_lclALPHA = "H"
            ElseIf i_Col = 9 Then
                s_lclALPHA = "I"
            ElseIf i_Col = 10 Then
                s_lclALPHA = "J"
            ElseIf i_Col = 11 Then
                s_lclALPHA = "K"
            ElseIf i_Col = 12 Then
                s_lclALPHA = "L"
            ElseIf i_Col = 13 Then
                s_lclALPHA = "M"
            ElseIf i_Col = 14 Then
                s_lclALPHA = "N"
            ElseIf i_Col = 15 Then
                s_lclALPHA = "O"
            ElseIf i_Col = 16 Then
                s_lclALPHA = "P"
            ElseIf i_Col = 17 Then
                s_lclALPHA = "Q"
            ElseIf i_Col = 18 Then
                s_lclALPHA = "R"
            ElseIf i_Col = 19 Then
                s_lclALPHA = "S"
            ElseIf i_Col = 20 Then
                s_lclALPHA = "T"
            ElseIf i_Col = 21 Then
                s_lclALPHA = "U"
            ElseIf i_Col = 22 Then
                s_lclALPHA = "V"
            ElseIf i_Col = 23 Then
                s_lclALPHA = "W"
            ElseIf i_Col = 24 Then
                s_lclALPHA = "X"
            ElseIf i_Col = 25 Then
                s_lclALPHA = "Y"
            ElseIf i_Col = 26 Then
                s_lclALPHA = "Z"
            ElseIf i_Col > 26 Then
                i = i_Col
                i_Col = (i_Col - 1) \ 26
                CatchAlphabet(i_Col)
                ' The prefix is saved before the second call because that call overwrites
                ' s_lclALPHA.
                s_lclALP = s_lclALPHA

                i_Col = ((i - 1) Mod 26) + 1

                CatchAlphabet(i_Col)

                s_lclALPHA = s_lclALP & s_lclALPHA
            End If

            Exit Sub
here:
            ' Errors 1004 and 424 are cleared silently. Error 429, which VB raises when it cannot
            ' create an ActiveX object, is reported through the multilingual Excel message. Any
            ' other error goes to DisplayError.
            If Err.Number = 1004 Or Err.Number = 424 Then
                Err.Clear()
            ElseIf Err.Number = 429 Then
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgExcelError)
            Else
                DisplayError(Err.Number, Err.Description, "", "")
            End If
        End Sub

        ''' <summary>
        ''' Returns SafeArrayGetDim applied to the YPosG member of the c_ChartData entry at i_Index.
        ''' </summary>
        Public Function SafeArrayGetDimYPosG(ByRef i_Index As Short) As Object
            Err.Clear()
            On Error GoTo ErrorHandler
            ' Return leaves before the label, so the handler runs only when an error occurs.
            Return SafeArrayGetDim(c_ChartData(i_Index).YPosG)

ErrorHandler:
            DisplayError(Err.Number, Err.Description, "", "")
        End Function

    End Class
