' Loads the scanning configuration and, for every job in j_lclJobs and each of its part
' parameters, reads the job's saved samples and readings from the database into the form's job
' structures. GetSampleNo works out the next sample number, the reading position within that
' sample and the sample counts. UpdateSampleDetails and GetLastReadings then read those stored
' values back, so they depend on GetSampleNo having run first for the same jobs.
' UpdateSampleDetails also fills each parameter's sample history and derives S-chart and X-bar
' limits through shared form-level fields and FetchStatsConstants. Every query is built as text
' and run through DataSetReturn, with single quotes in parameter codes doubled, and any runtime
' error jumps to DisplayError.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
	

    ''' <summary>
    ''' Takes the CSV folder path and scanning frequency from the first ConfigureFolderPath row.
    ''' When the table is empty, both stay at the empty and zero values set at the start. The folder
    ''' path stays empty whenever g_ExcelSCL is set. The frequency text is converted implicitly
    ''' under Option Strict Off, so a non-numeric value raises an error that goes to DisplayError.
    ''' </summary>
    Private Sub DataFetchingFrequency()
        Dim lcl_ConfigData As DataSet
        Dim l_SqlStatement As String

        On Error GoTo ErrHandler
        i_lclDataFetchFreq = 0
        s_lclCSVFolderPath = ""


        l_SqlStatement = "SELECT PCSFolderpath,ScanningFrequency from ConfigureFolderPath"
        lcl_ConfigData = DataSetReturn(l_SqlStatement)
        If lcl_ConfigData.Tables(0).Rows.Count > 0 Then
            If Not g_ExcelSCL Then
                s_lclCSVFolderPath = lcl_ConfigData.Tables(0).Rows(0).Item("PCSFolderpath").ToString
            End If
            i_lclDataFetchFreq = lcl_ConfigData.Tables(0).Rows(0).Item("ScanningFrequency").ToString
        End If
        lcl_ConfigData.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "") 'Call the ErrorLog Class and Log the Error Message
    End Sub

    ''' <summary>
    ''' For each job and parameter, derives the next sample number, the reading position inside that
    ''' sample, and the homogenized and normal sample counts, storing them on the parameter. It then
    ''' totals the job's readings to decide whether to warn that a measurement was left incomplete.
    ''' </summary>
    Private Sub GetSampleNo()
        Dim i_lclJobNo As Short, d_TempSampleNo As Integer
        Dim l_TempHSC As Short
        Dim i_lclJobReadCount As Short, l_lclMaxJobReadCount As Integer
        Dim i_lclHomoIndNo As Short, i_lclSampsize As Short
        Dim i_lclReadingNo As Short
        Dim s_lclHomogenizedInd As String
        Dim i_lclSampleNo As Integer
        Dim d_SampleCount As Integer
        Dim s_lclPartParaName As String
        Dim s_lclTempValue As String
        Dim rs_SampleData, rs_TempSampleData, rs_MaxNoOfReadings As DataSet
        Dim s_lclSqlstatement As String
        On Error GoTo ErrHandler
        i_lclJobNo = 0
        i_lclHomoIndNo = 0
        i_lclJobReadCount = 0
        d_TempSampleNo = 0
        i_lclSampsize = 0
        l_TempHSC = 0
        i_lclSampleNo = 0
        i_lclReadingNo = 0
        d_SampleCount = 0
        l_lclNoOfReadings1 = 0
        l_lclMaxJobReadCount = 0
        s_lclPartParaName = ""
        s_lclSqlstatement = ""
        s_lclTempValue = ""
        s_lclHomogenizedInd = "Y"
        For i_lclJobNo = 0 To (i_lcljobCount - 1)
            l_lclNoOfReadings1 = 0
            i_lclJobReadCount = UBound(j_lclJobs(i_lclJobNo).JobPrameters)
            d_TempSampleNo = j_lclJobs(i_lclJobNo).l_JobSerialNumber
            ' The parameter loop runs to UBound - 1, so the element at the upper bound itself is
            ' not visited; the same bound is used in the two methods below.
            For i_lclHomoIndNo = 0 To (i_lclJobReadCount - 1)
                s_lclPartParaName = j_lclJobs(i_lclJobNo).JobPrameters(i_lclHomoIndNo).s_Code
                i_lclSampsize = j_lclJobs(i_lclJobNo).JobPrameters(i_lclHomoIndNo).i_SampleSize
                ' Counts homogenized ('Y') samples for this job serial number and parameter code.
                ' count(*) returns one row, so l_TempHSC is set on each pass.
                s_lclSqlstatement = "Select count(*) from JobSample " & _
                                    "   where  HomogenizationInd='" & s_lclHomogenizedInd & "' and " & _
                                    " JobSerialNo  = " & d_TempSampleNo & " "
                s_lclSqlstatement = s_lclSqlstatement & " and  PartParaCode= '" & Replace(s_lclPartParaName, "'", "''") & "'"
                rs_SampleData = DataSetReturn(s_lclSqlstatement)
                If rs_SampleData.Tables(0).Rows.Count > 0 Then
                    If IsDBNull(rs_SampleData.Tables(0).Rows(0)) Or (rs_SampleData.Tables(0).Rows(0)(0).ToString = "") Then
                        l_TempHSC = 0
                    Else
                        l_TempHSC = rs_SampleData.Tables(0).Rows(0)(0).ToString
                    End If
                End If
                ' The next query returns the highest sample number and the count of
                ' non-homogenized samples (null or 'N'). The next sample is that maximum + 1, or 1
                ' when none exist; for example, saved samples 1 to 3 give 4.
                i_lclReadingNo = 0
                ' The below query is modified for avoiding the problem-Incorrect operator query statement 	
                s_lclSqlstatement = " Select max(JS.SampleNo), count(JS.SampleNo)from JobSample JS where " & _
                                    " JS.PartParaCode = '" & Replace(Trim(s_lclPartParaName), "'", "''") & "'"
                s_lclSqlstatement = s_lclSqlstatement & " and  JS.JobSerialNo = " & Trim(d_TempSampleNo) & _
                                    " And (JS.HomogenizationInd Is Null" & _
                                    " Or JS.HomogenizationInd='N')"

                rs_TempSampleData = DataSetReturn(s_lclSqlstatement)
                If rs_TempSampleData.Tables(0).Rows.Count > 0 Then
                    If IsDBNull(rs_TempSampleData.Tables(0).Rows(0)(0)) Or (rs_TempSampleData.Tables(0).Rows(0)(0).ToString = "") Then
                        i_lclSampleNo = 1
                    Else
                        i_lclSampleNo = Val(rs_TempSampleData.Tables(0).Rows(0)(0).ToString) + 1
                    End If
                End If

                ' Together with the branch below, this leaves i_lclSampleNo as the larger of the
                ' computed number and MaxJobReading's result. For example, 4 and 6 give 6, while 4
                ' and 2 keep 4.
                l_lclMaxJobReadCount = MaxJobReading(d_TempSampleNo, Trim(s_lclPartParaName), i_lclSampleNo)
                If Not (i_lclSampleNo < l_lclMaxJobReadCount) Then
                    i_lclSampleNo = i_lclSampleNo
                Else
                    If (i_lclSampleNo < l_lclMaxJobReadCount) Then
                        i_lclSampleNo = l_lclMaxJobReadCount
                    End If
                End If

                ' Finds the last reading serial stored for that sample. The reading number takes
                ' that value only when it is not null and differs from the sample size. A complete
                ' sample (maximum equals the size) or a sample with no readings leaves it at 0.
                s_lclSqlstatement = " Select max(ReadingSerialNo) from JobReading where " & _
                    "PartParaCode = '" & Replace(s_lclPartParaName, "'", "''") & "' and " & _
                    " SampleNo  = " & i_lclSampleNo & " "
                s_lclSqlstatement = s_lclSqlstatement & " and  JobSerialNo = " & Trim(d_TempSampleNo)
                rs_MaxNoOfReadings = DataSetReturn(s_lclSqlstatement)

                If rs_MaxNoOfReadings.Tables(0).Rows.Count > 0 Then
                    If Not IsDBNull(rs_MaxNoOfReadings.Tables(0).Rows(0)(0)) And (Val(rs_MaxNoOfReadings.Tables(0).Rows(0)(0).ToString) <> i_lclSampsize) Then
                        i_lclReadingNo = rs_MaxNoOfReadings.Tables(0).Rows(0)(0).ToString
                    End If
                End If
                ' Column 1 is the non-homogenized sample count. It becomes 1 only when that value
                ' is null or empty; a count of zero stays 0.
                If rs_TempSampleData.Tables(0).Rows.Count > 0 Then
                    If IsDBNull(rs_TempSampleData.Tables(0).Rows(0)(1)) Or (rs_TempSampleData.Tables(0).Rows(0)(1).ToString = "") Then
                        d_SampleCount = 1
                    Else
                        d_SampleCount = rs_TempSampleData.Tables(0).Rows(0)(1).ToString
                    End If
                End If
                ' These four values are what UpdateSampleDetails and GetLastReadings later read
                ' for this parameter.
                j_lclJobs(i_lclJobNo).JobPrameters(i_lclHomoIndNo).l_HomogenizedSampleCount = l_TempHSC
                j_lclJobs(i_lclJobNo).JobPrameters(i_lclHomoIndNo).l_SampleCount = d_SampleCount

                j_lclJobs(i_lclJobNo).JobPrameters(i_lclHomoIndNo).l_SampleNumber = i_lclSampleNo
                j_lclJobs(i_lclJobNo).JobPrameters(i_lclHomoIndNo).i_ReadingNumber = i_lclReadingNo
                'sample count is already incremented by '1' while saving the reading
                If (d_SampleCount > 0) Then l_lclNoOfReadings1 = l_lclNoOfReadings1 + (d_SampleCount * i_lclSampsize)
                ' Per parameter, the job total grows by the sample count times the sample size,
                ' plus the partial reading position. For example, 2 samples of size 5 with reading
                ' 3 add 13.
                l_lclNoOfReadings1 = l_lclNoOfReadings1 + i_lclReadingNo

                ' rs_MaxNoOfReadings is not released on each pass; only its last dataset is
                ' disposed after the loops.
                rs_SampleData.Dispose()
                rs_TempSampleData.Dispose()
            Next i_lclHomoIndNo
            If g_IsSolbetix = False Then
                If j_lclJobs(i_lclJobNo).s_SingleInstrument = "Y" Then
                    ' The warning applies only when g_IsSolbetix is False, the job uses a single
                    ' instrument, and the total is neither 0 nor equal to the parameter count. A
                    ' total below the count always warns; otherwise frmGlobalJobs suppresses it.
                    If l_lclNoOfReadings1 <> 0 And l_lclNoOfReadings1 <> i_lclJobReadCount Then
                        If (l_lclNoOfReadings1 < i_lclJobReadCount) Then
                            RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgMeasurementStartIncomplete, j_lclJobs(i_lclJobNo).s_WorkOrderNumber, "", 0, 0, "", "")
                        ElseIf (i_lclJobReadCount <> 0) Then
                            ' Mod yields 0 to count - 1, so the second test always holds, and the
                            ' first holds when the total is not a whole multiple of the parameter
                            ' count. With count 4, a total of 6 gives 6 Mod 4 = 2 and warns; a
                            ' total of 8 gives 0 and does not.
                            If (i_lclJobReadCount - (l_lclNoOfReadings1 Mod i_lclJobReadCount) <> i_lclJobReadCount) And (i_lclJobReadCount - (l_lclNoOfReadings1 Mod i_lclJobReadCount) <> 0) Then
                                If g_ScreenActiveForm <> "frmGlobalJobs" Then
                                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgMeasurementStartIncomplete, "", " " & j_lclJobs(i_lclJobNo).s_WorkOrderNumber, 0, 0, "", "")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Releases whatever the variables still hold after the loops; rs_SampleData and
        ' rs_TempSampleData were already disposed on the final pass.
        If rs_SampleData IsNot Nothing Then rs_SampleData.Dispose()
        If rs_TempSampleData IsNot Nothing Then rs_TempSampleData.Dispose()
        If rs_MaxNoOfReadings IsNot Nothing Then rs_MaxNoOfReadings.Dispose()
        Exit Sub
' An error in any job stops the remaining jobs and parameters, and values already written into
' j_lclJobs stay as they are.
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "") 'Call the ErrorLog Class and Log the Error Message
    End Sub
    ''' <summary>
    ''' For each job parameter, copies its non-homogenized JobSample rows, in sample number order,
    ''' into JobSampleData. It then recomputes the S-chart and X-bar control limits from the counts
    ''' and sums already held on the parameter.
    ''' </summary>
    Private Sub UpdateSampleDetails()
        Dim i_lclJobNo As Short, d_TempPartParaIndNo As Short
        Dim i_lclJobReadCount As Short
        Dim i_lclParaCount As Integer
        Dim i_lclParaNo As Short
        Dim d_TempSampleNo As Integer
        Dim s_lclPartParaName As String
        Dim rs_SampleData As DataSet
        Dim s_lclSqlstatement As String
        On Error GoTo ErrHandler
        i_lclJobNo = 0
        i_lclJobReadCount = 0
        i_lclParaCount = 0
        i_lclParaNo = 0
        d_TempSampleNo = 0
        s_lclPartParaName = ""
        s_lclSqlstatement = ""
        For i_lclJobNo = 0 To (i_lcljobCount - 1)
            i_lclJobReadCount = UBound(j_lclJobs(i_lclJobNo).JobPrameters)
            d_TempSampleNo = j_lclJobs(i_lclJobNo).l_JobSerialNumber
            For d_TempPartParaIndNo = 0 To (i_lclJobReadCount - 1)
                s_lclPartParaName = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).s_Code
                '--- (xbar or d_SampleNo)will be displayed in the list as previously saved against sample no
                s_lclSqlstatement = "Select xbar,SampleRange,stddeviation ," & _
                            "SampleNo,SampleDate,SampleTime " & _
                             " From JobSample " & _
                             " Where JobSample.PartParaCode = '" & _
                              Replace(s_lclPartParaName, "'", "''") & "' And " & _
                              "JobSample.JobSerialNo = " & d_TempSampleNo & _
                              " And ( HomogenizationInd is null or HomogenizationInd = 'N') Order By SampleNo"
                rs_SampleData = DataSetReturn(s_lclSqlstatement)

                If rs_SampleData.Tables(0).Rows.Count = 0 Then
                    ReDim j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(rs_SampleData.Tables(0).Rows.Count)
                End If
                ' ReDim without Preserve discards earlier sample data. The upper bound equals the
                ' row count, so the array has one slot more than there are rows, and a single slot
                ' when there are none.
                ReDim j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(rs_SampleData.Tables(0).Rows.Count)

                If rs_SampleData.Tables(0).Rows.Count > 0 Then
                    i_lclParaNo = 0
                    For i_lclParaCount = 0 To (rs_SampleData.Tables(0).Rows.Count - 1)
                        i_lclParaNo = i_lclParaCount
                        ' A null column is skipped, so that slot keeps its default value. Text
                        ' values are converted to the field types implicitly.
                        If Not IsDBNull(rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("xbaR")) Then _
                            j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(i_lclParaNo).d_SampleXBar = rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("xbaR").ToString

                        If Not IsDBNull(rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("samplerange")) Then _
                            j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(i_lclParaNo).d_SampleRange = rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("samplerange").ToString

                        If Not IsDBNull(rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("StdDeviation")) Then _
                           j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(i_lclParaNo).d_SampleStdDev = rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("StdDeviation").ToString

                        If Not IsDBNull(rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("SampleNo")) Then _
                           j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(i_lclParaNo).l_SampleNo = rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("SampleNo").ToString

                        If Not IsDBNull(rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("SampleDate")) Then _
                        j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(i_lclParaNo).s_SampleDate = rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("SampleDate").ToString

                        If Not IsDBNull(rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("SampleTime")) Then _
                        j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).JobSampleData(i_lclParaNo).s_SampleTime = rs_SampleData.Tables(0).Rows(i_lclParaCount).Item("SampleTime").ToString

                    Next i_lclParaCount
                    ' Copies the parameter's counts and sums into form-level fields; l_SampleCount
                    ' and l_HomogenizedSampleCount come from GetSampleNo. Values are rounded to
                    ' i_PrecisionInd + 1 digits.
                    l_lclSampleCount = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).l_SampleCount
                    i_lclHomogenizedSamples = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).l_HomogenizedSampleCount
                    i_lclPrecisionInd = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).i_PrecisionInd + 1
                    i_lclSampleSize = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).i_SampleSize
                    d_lclSDSum = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_SDSum
                    d_lclXBarSum = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_XBarSum
                    ' Called after the sample size is loaded and before d_lclB3, d_lclB4 and
                    ' s_lclA3 are read below.
                    FetchStatsConstants()

                    ' With a sample count of zero the division is skipped, so d_lclSDBar keeps its
                    ' value from the previous parameter or call. The same holds for
                    ' d_lclXDoubleBar below.
                    If l_lclSampleCount > 0 Then d_lclSDBar = d_lclSDSum / l_lclSampleCount
                    d_lclSDBar = FormatNumber(d_lclSDBar, i_lclPrecisionInd)
                    If l_lclSampleCount > 0 Then d_lclXDoubleBar = d_lclXBarSum / l_lclSampleCount

                    ' The S limits use the already rounded SDBar. For example, SDBar 0.2 with
                    ' example constants B3 0 and B4 2 gives limits 0 and 0.4.
                    d_lclLCLs = d_lclB3 * d_lclSDBar
                    d_lclUCLs = d_lclB4 * d_lclSDBar

                    d_lclLCLs = FormatNumber(d_lclLCLs, i_lclPrecisionInd)
                    d_lclUCLs = FormatNumber(d_lclUCLs, i_lclPrecisionInd)

                    j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_LCLs = d_lclLCLs
                    j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_UCLs = d_lclUCLs

                    ' The X-bar limits are the grand mean plus or minus A3 times SDBar; mean 10,
                    ' SDBar 0.2 and A3 1.5 give 10.3 and 9.7 before rounding. A parameter with no
                    ' sample rows keeps its earlier limits.
                    d_lclUCLxS = d_lclXDoubleBar + (s_lclA3 * d_lclSDBar)
                    d_lclLCLxS = d_lclXDoubleBar - (s_lclA3 * d_lclSDBar)

                    d_lclUCLxS = FormatNumber(d_lclUCLxS, i_lclPrecisionInd)
                    d_lclLCLxS = FormatNumber(d_lclLCLxS, i_lclPrecisionInd)

                    j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_sdLCLX = d_lclLCLxS
                    j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_sdUCLX = d_lclUCLxS
                End If
            Next d_TempPartParaIndNo
        Next i_lclJobNo
        ' Only the dataset from the last pass is disposed here; the earlier ones are simply
        ' replaced.
        If rs_SampleData IsNot Nothing Then rs_SampleData.Dispose()
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "") 'Call the ErrorLog Class and Log the Error Message
    End Sub
    ''' <summary>
    ''' For each parameter, reads the stored reading value and variation at the sample and reading
    ''' position set by GetSampleNo, and places them in d_LastReading and d_Variations.
    ''' </summary>
    Private Sub GetLastReadings()
        Dim i_lclJobNo As Short, d_TempPartParaIndNo As Short
        Dim i_lclJobReadCount As Short
        Dim i_lclSamplesizeno As Short
        Dim d_TempSampleNo As Integer, i_lclSampsizeno As Integer
        Dim s_lclPartParaName As String
        Dim rs_getLastReadingDetails As DataSet
        Dim s_lclSqlstatement As String
        On Error GoTo ErrHandler
        i_lclJobNo = 0
        i_lclJobReadCount = 0
        i_lclSamplesizeno = 0
        d_TempSampleNo = 0
        s_lclPartParaName = ""
        s_lclSqlstatement = ""

        For i_lclJobNo = 0 To (i_lcljobCount - 1)
            i_lclJobReadCount = UBound(j_lclJobs(i_lclJobNo).JobPrameters)
            d_TempSampleNo = j_lclJobs(i_lclJobNo).l_JobSerialNumber
            For d_TempPartParaIndNo = 0 To (i_lclJobReadCount - 1)
                s_lclPartParaName = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).s_Code
                ' A reading number of 0 with g_LGNetwork set looks up the final reading of the
                ' previous sample. Example: sample size 5 and next sample 4 give sample 3, reading
                ' 5.
                If g_LGNetwork And (j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).i_ReadingNumber = 0) Then
                    i_lclSamplesizeno = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).i_SampleSize
                    i_lclSampsizeno = (j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).l_SampleNumber - 1)
                Else
                    ' Otherwise the current sample and reading number are used as they are,
                    ' including reading 0 when g_LGNetwork is off.
                    i_lclSampsizeno = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).l_SampleNumber
                    i_lclSamplesizeno = j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).i_ReadingNumber
                End If
                s_lclSqlstatement = "Select Reading,Variation from JobReading JR " & _
                                    "  where  JR.PartParaCode = '" & Replace(Trim(s_lclPartParaName), "'", "''") & "' and " & _
                                    " JR.JobSerialNo = " & Trim(d_TempSampleNo) & " and " & _
                                    " JR.SampleNo = " & Trim(i_lclSampsizeno) & " and " & _
                                    " JR.ReadingSerialNo = " & Trim(i_lclSamplesizeno)
                rs_getLastReadingDetails = DataSetReturn(s_lclSqlstatement)
                ' When no matching reading row exists, or a column is null, the previous
                ' d_LastReading or d_Variations value is kept.
                If rs_getLastReadingDetails.Tables(0).Rows.Count > 0 Then

                    If Not (IsDBNull(rs_getLastReadingDetails.Tables(0).Rows(0).Item("Reading"))) Then _
                        j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_LastReading = rs_getLastReadingDetails.Tables(0).Rows(0).Item("Reading").ToString

                    If Not (IsDBNull(rs_getLastReadingDetails.Tables(0).Rows(0).Item("Variation"))) Then _
                        j_lclJobs(i_lclJobNo).JobPrameters(d_TempPartParaIndNo).d_Variations = rs_getLastReadingDetails.Tables(0).Rows(0).Item("Variation").ToString

                End If
                rs_getLastReadingDetails.Dispose()
            Next d_TempPartParaIndNo
        Next i_lclJobNo
        Exit Sub
ErrHandler:
        DisplayError(Err.Number, Err.Description, "", "") 'Call the ErrorLog Class and Log the Error Message

    End Sub

End Class
