Imports iGrid210_75B4A91C
Imports VB = Microsoft.VisualBasic
Imports VBA = Microsoft.VisualBasic.Strings
Imports adodb
Imports System.Math
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
	
	' New Stats Constants variable
	
	''' <summary>
	''' Loads readings for the parameters of each job, stores each reading's moving range, and
	''' derives MR-bar, moving-range limits and individual X limits. Any runtime error jumps to the
	''' handler. Later parameters are then left unprocessed and the current one partly filled.
	''' </summary>
	Private Sub GetReadings(Optional ByRef l_JobSrNo As Integer = 0, Optional ByRef s_PartParaCode As String = "", Optional ByRef b_PassValue As Boolean = False)
		
		On Error GoTo GetReadings_Error
		
		Dim rsReadings As DataSet
		
		Dim n_mean, n_UCL, n_LCL, n_UCLMR, n_LCLMR, n_MR, n_MRSum As Double
		
		Dim k As Integer
		
        Dim i_TotalJobs As Integer = 0

		Dim i As Short
		Dim j As Short
		Dim p As Short
		Dim q As Short
		Dim s, q_varReading As Integer
		
		Dim l_ReadingsCount As Integer
		
		Dim r_ReadingIndex As Double
		
		q = 0
		
		l_ReadingsCount = 0
		
		r_ReadingIndex = 0
		
		n_UCLMR = 0
		n_LCLMR = 0
		n_UCL = 0
		n_LCL = 0
		n_MR = 0
		n_MRSum = 0
		n_mean = 0
		
		Dim s_PartParaCodeTemp, s_QueryString As String
		
		s_PartParaCodeTemp = ""
		s_QueryString = ""
		
        For i = 0 To i_lcljobCount - 1
            j = UBound(j_lclJobs(i).JobPrameters)

            ' Assign job serial number to display values
            i_TotalJobs = j_lclJobs(i).l_JobSerialNumber

            ' Parameter slots 0 to UBound - 1 are visited, the same bound used in CalculateMedian
            ' and UpdateGrid.
            For p = 0 To j - 1
                ' Assign part para code from job array
                s_PartParaCodeTemp = j_lclJobs(i).JobPrameters(p).s_Code

                ' Assign Part Para code and Job Serial No to blank variable for getting average value of first part para code
                If s_PartParaCode = "" Then
                    ' Both arguments are ByRef, so the caller sees the seeded code and job serial
                    ' number.
                    s_PartParaCode = s_PartParaCodeTemp
                    l_JobSrNo = i_TotalJobs
                End If

                ' Query Part para code with same job serial no and part para code
                If l_JobSrNo = l_JobSrNo And s_PartParaCode = s_PartParaCodeTemp Then
                    s = j_lclJobs(i).JobPrameters(p).l_SampleNumber
                    q_varReading = j_lclJobs(i).JobPrameters(p).i_ReadingNumber

                    ' For rounding off reading values which are stored in db
                    i_lclPrecisionInd = j_lclJobs(i).JobPrameters(p).i_PrecisionInd + 1
                    ' i_lclSampleSize must be set before FetchStatsConstants runs below, because
                    ' the constants query selects the row for this sample size.
                    i_lclSampleSize = j_lclJobs(i).JobPrameters(p).i_SampleSize

                    s_QueryString = "Select JR.SampleNo,JR.Reading,JR.ReadingDate,  " & _
                    "JR.ReadingTime,JR.ReadingSerialNo from JobReading JR  " & _
                    "where JR.JobSerialNo= " & i_TotalJobs & " and JR.PartParaCode  = '" & Replace(Trim(s_PartParaCodeTemp), "'", "''") & "' And (JR.HomogenizationInd Is Null Or JR.HomogenizationInd='N') " & _
                    " order by JR.SampleNo, JR.ReadingSerialNo"

                    rsReadings = DataSetReturn(s_QueryString)

                    l_ReadingsCount = rsReadings.Tables(0).Rows.Count

                    ' Fetch the relevant constants for Stats Calculations.
                    FetchStatsConstants()

                    ' Each array gets l_ReadingsCount + 1 slots, indexed by row position. A row
                    ' with a null Reading leaves its slot at the default value.
                    ReDim j_lclJobs(i).JobPrameters(p).d_arrReadings(l_ReadingsCount)
                    ReDim j_lclJobs(i).JobPrameters(p).s_ReadingDate(l_ReadingsCount)
                    ReDim j_lclJobs(i).JobPrameters(p).s_ReadingTime(l_ReadingsCount)
                    ReDim j_lclJobs(i).JobPrameters(p).d_arrMRValue(l_ReadingsCount)
                    ReDim j_lclJobs(i).JobPrameters(p).i_SampleReadingNoForChart(l_ReadingsCount)
                    ReDim j_lclJobs(i).JobPrameters(p).l_SampleNoForChart(l_ReadingsCount)

                    q = 0
                    n_MR = 0
                    n_MRSum = 0
                    n_mean = 0

                    ' With no rows, the stored MR-bar, sums and limits for this parameter keep
                    ' their previous values.
                    If l_ReadingsCount > 0 Then
                        For k = 0 To rsReadings.Tables(0).Rows.Count - 1

                            If Not IsDBNull(rsReadings.Tables(0).Rows(k)("Reading")) Then
                                q = k
                                j_lclJobs(i).JobPrameters(p).d_arrReadings(q) = rsReadings.Tables(0).Rows(k)("Reading").ToString
                                j_lclJobs(i).JobPrameters(p).s_ReadingDate(q) = rsReadings.Tables(0).Rows(k)("ReadingDate").ToString
                                j_lclJobs(i).JobPrameters(p).s_ReadingTime(q) = rsReadings.Tables(0).Rows(k)("ReadingTime").ToString
                                'Skip Calculating the Moving range for the first reading.
                                If q = 0 Then
                                    n_MR = 0
                                Else
                                    n_MR = Math.Abs(r_ReadingIndex - CDbl(rsReadings.Tables(0).Rows(k)("Reading").ToString))
                                End If

                                j_lclJobs(i).JobPrameters(p).d_arrMRValue(q) = n_MR
                                r_ReadingIndex = CDbl(rsReadings.Tables(0).Rows(k)("Reading").ToString)

                                n_MRSum = n_MRSum + n_MR
                                n_mean = n_mean + CDbl(rsReadings.Tables(0).Rows(k)("Reading").ToString)

                                j_lclJobs(i).JobPrameters(p).i_SampleReadingNoForChart(q) = rsReadings.Tables(0).Rows(k)("ReadingSerialNo").ToString
                                j_lclJobs(i).JobPrameters(p).l_SampleNoForChart(q) = CInt(rsReadings.Tables(0).Rows(k)("SampleNo").ToString)

                            End If

                        Next k
                        ' The moving range sum is divided by the full row count, so the zero range
                        ' of the first reading counts in the average. Example: readings 10.2, 10.5
                        ' and 10.1 give ranges 0, 0.3 and 0.4. That is a sum of 0.7 and an MR-bar
                        ' of 0.7 / 3 = 0.233 at three decimals.
                        j_lclJobs(i).JobPrameters(p).d_MRBarSum = n_MRSum
                        j_lclJobs(i).JobPrameters(p).d_XBarSums = n_mean

                        'Calculate Average value for all Moving Ranges
                        n_MRSum = FormatNumber((n_MRSum / l_ReadingsCount), i_lclPrecisionInd)
                        'Calculate the average reading for all samples
                        n_mean = FormatNumber((n_mean / l_ReadingsCount), i_lclPrecisionInd)


                        'Calculate UCLMR using  D4
                        n_UCLMR = FormatNumber((d_lclD4 * n_MRSum), i_lclPrecisionInd)
                        'Calculate LCLMR using  D3
                        n_LCLMR = FormatNumber((d_lclD3 * n_MRSum), i_lclPrecisionInd)

                        'Calculate UCLX using  E2
                        n_UCL = n_mean + (d_lclE2 * n_MRSum)
                        ' FormatNumber rounds to i_lclPrecisionInd decimals and returns text,
                        ' which is converted back to Double. With i_PrecisionInd 2 the value
                        ' 10.26667 becomes 10.267.
                        n_UCL = FormatNumber(n_UCL, i_lclPrecisionInd)

                        'Calculate LCLX using  E2
                        n_LCL = n_mean - (d_lclE2 * n_MRSum)
                        n_LCL = FormatNumber(n_LCL, i_lclPrecisionInd)

                        j_lclJobs(i).JobPrameters(p).d_MRBar = n_MRSum
                        j_lclJobs(i).JobPrameters(p).d_UCLMRValue = n_UCLMR
                        j_lclJobs(i).JobPrameters(p).d_LCLMRValue = n_LCLMR

                        ' X limits are the rounded mean plus or minus E2 times the rounded MR-bar.
                        ' A mean of 10.267 and an MR-bar of 0.233 give 10.267 ± 0.233 × E2.
                        j_lclJobs(i).JobPrameters(p).d_UCLXMR = n_UCL
                        j_lclJobs(i).JobPrameters(p).d_LCLXMR = n_LCL

                    End If

                End If

                ' When b_PassValue is False the code is cleared after every parameter, so the next
                ' one re-seeds it and every parameter of every job is queried. When True, only
                ' parameters whose code equals the passed or first seeded code are queried.
                If b_PassValue = False Then
                    s_PartParaCode = ""
                End If

            Next p

        Next i

        If rsReadings IsNot Nothing Then rsReadings.Dispose()

        Exit Sub

GetReadings_Error:

        Call DisplayError(Err.Number, Err.Description, "", "")

	End Sub
	''' <summary>
	''' Splits each parameter's readings into samples of i_lclSampleSize consecutive rows, in
	''' SampleNo and ReadingSerialNo order. It takes each sample's median and sets the median chart
	''' limits. The centre line is the average of the sample medians. The constants are fetched for
	''' each parameter's own sample size.
	''' </summary>
	Private Sub CalculateMedian()
		
		On Error GoTo CalculateMedian_Error
		
		' Used from index 1, so slot 0 is never filled or sorted. Each ReDim Preserve sets the
		' upper bound to the running count, which shrinks it back to 1 at the start of each
		' sample.
		Dim Arr_Sorted_Reading() As Double '-- for sorting  reading sample in ascending order
		Dim rs_MedianReadings As DataSet

		Dim s_TotalSamples As Short '-- Total no of Sample
		
		Dim n_Median As Double '-- for calculating as an average of all samples.
		
		Dim i_ReadingsForMedianNo As Integer '-- stores total no of reading available in sample.
		
		Dim j_Medians, j_tempMedian1, j_tempMedian2, j_SampleID_A2Median As Short '-- counters
		
		Dim i_MedianNo, j_MedianNo_Readings, i_JobsCount, j_PartPara As Short

        Dim l_ReadingJobNo, s_SampleNo_Reading, l_JobSrNo As Integer

		Dim sumRange, sumSD, medianValue, sum_a2median, rangeValue, SDValue, s_a2medianValue, n_UCL, n_LCL As Double

        Dim s_PartParaCode, s_Query As String
		
		j_MedianNo_Readings = 0
		i_MedianNo = 0
		
		l_ReadingJobNo = 0
		s_SampleNo_Reading = 0
		l_JobSrNo = 0
		
		j_Medians = 0
		j_tempMedian1 = 0
		j_tempMedian2 = 0
		j_SampleID_A2Median = 0
		
		sumRange = 0
		sumSD = 0
        medianValue = 0
		sum_a2median = 0
		rangeValue = 0
		SDValue = 0
		s_a2medianValue = 0
		
		s_PartParaCode = ""
		s_Query = ""
		
        For i_JobsCount = 0 To i_lcljobCount - 1

            j_PartPara = UBound(j_lclJobs(i_JobsCount).JobPrameters)
            l_JobSrNo = j_lclJobs(i_JobsCount).l_JobSerialNumber

            ' Generate Loop for number of stored Part para code
            For i_MedianNo = 0 To j_PartPara - 1

                ' Initialize Variables of Each Part Para code
                s_TotalSamples = 0
                sum_a2median = 0

                ' Assign Part Para code to variable
                s_PartParaCode = j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).s_Code

                ' Assign Sample Size and Precision to variable
                i_lclPrecisionInd = j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).i_PrecisionInd + 1
                i_lclSampleSize = j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).i_SampleSize
                FetchStatsConstants()

                ' Assign Sum Range of X Bar and Median
                sumRange = j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_RangeSum

                ' Assign Sum SD of X Bar and Median
                sumSD = j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_SDSum


                s_Query = "Select JR.SampleNo,JR.Reading,JR.ReadingDate,JR.ReadingTime  from JobReading JR  " & _
                    "where JR.PartParaCode = '" & Replace(Trim(s_PartParaCode), "'", "''") & "' and  JR.JobSerialNo = " & Trim(CStr(l_JobSrNo)) & " And (JR.HomogenizationInd Is Null Or JR.HomogenizationInd='N') " & _
                    "Order by JR.SampleNo, JR.ReadingSerialNo"


                ' The Reading column is converted here without a null check. A null value raises
                ' an error that ends the method through the handler.
                rs_MedianReadings = DataSetReturn(s_Query)

                ' Total Number of reading from recordset
                s_SampleNo_Reading = rs_MedianReadings.Tables(0).Rows.Count

                ' Reinitialize Readings array
                ReDim Preserve j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_arrReadings(s_SampleNo_Reading)


                ' Calculate Total Samples present in the selected job for specific Part Para

                ' Check whether the Sample Size is zero for spl. case calc, Sample=0
                If i_lclSampleSize = 0 Or s_SampleNo_Reading = 0 Then
                    ' A sample size of 0 also means no median is ever completed, because the
                    ' reading counter is already 1 when first compared.
                    s_TotalSamples = 0
                Else
                    ' Only full samples get a median: 13 readings in samples of 5 give 2.
                    s_TotalSamples = s_SampleNo_Reading \ i_lclSampleSize
                End If

                ' ReDeclare Medians Array for storing Medians
                ReDim Preserve j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_arrMedianValue(s_TotalSamples)


                ' Process to Calculate Median

                ' Processing Readings only if Reading Exists
                If s_SampleNo_Reading > 0 Then

                    'Set Count for Medians
                    j_Medians = 0
                    j_SampleID_A2Median = 0
                    j_tempMedian1 = 0
                    j_tempMedian2 = 0
                    i_ReadingsForMedianNo = 0

                    ' Loop Through to read all Samples and Readings within it
                    For l_ReadingJobNo = 0 To rs_MedianReadings.Tables(0).Rows.Count - 1

                        ' Storing Sample No
                        j_SampleID_A2Median = l_ReadingJobNo

                        ' Assign Values of readings to Readings Array.
                        j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_arrReadings(j_SampleID_A2Median) = rs_MedianReadings.Tables(0).Rows(l_ReadingJobNo)("Reading").ToString

                        ' Increment reading counter of the current sample.
                        i_ReadingsForMedianNo = i_ReadingsForMedianNo + 1

                        ' Declare Median Array for sample wise Storing data
                        ReDim Preserve Arr_Sorted_Reading(i_ReadingsForMedianNo)

                        ' Assign value
                        Arr_Sorted_Reading(i_ReadingsForMedianNo) = rs_MedianReadings.Tables(0).Rows(l_ReadingJobNo)("Reading").ToString

                        ' Readings left over after the last full sample produce no median.
                        If i_ReadingsForMedianNo = i_lclSampleSize Then

                            '@- Find size of Array to find Median
                            i_ReadingsForMedianNo = UBound(Arr_Sorted_Reading)

                            ' Sort the readings of the sample in ascending order
                            Array.Sort(Arr_Sorted_Reading, 1, i_ReadingsForMedianNo)

                            ' Calculate Sample No for Median
                            If i_ReadingsForMedianNo Mod 2 > 0 Then
                                ' If Sample No is ODD then follow this step
                                j_tempMedian1 = (Int(i_ReadingsForMedianNo / 2))
                                ' Odd example: 5 readings give Int(2.5) + 1 = 3, the middle of
                                ' sorted slots 1 to 5.
                                j_tempMedian1 = j_tempMedian1 + 1
                                ' Assign individual calculated median for each sample / for ODD
                                medianValue = Arr_Sorted_Reading(j_tempMedian1)

                                ' Sum Up all Median values
                                sum_a2median = sum_a2median + medianValue

                            Else
                                ' If Sample No is EVEN then follow this step
                                j_tempMedian2 = CShort(i_ReadingsForMedianNo / 2)
                                ' Even example: 4 readings average sorted slots 2 and 3.
                                j_tempMedian1 = j_tempMedian2 + 1
                                ' Assign individual calculated median for each sample / for EVEN
                                medianValue = (Arr_Sorted_Reading(j_tempMedian2) + Arr_Sorted_Reading(j_tempMedian1)) / 2

                                ' Sum Up all Median values
                                sum_a2median = sum_a2median + medianValue

                            End If

                            ' Reinitialize temp variables
                            j_tempMedian1 = 0
                            j_tempMedian2 = 0

                            ' Store Median in Medians array
                            j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_arrMedianValue(j_Medians) = medianValue

                            ' Reinitialize Temporary Median Value to Zero
                            medianValue = 0

                            ' Increment counter for Median No and re-set counter for No of reading
                            j_Medians = j_Medians + 1
                            i_ReadingsForMedianNo = 0

                        End If

                    Next l_ReadingJobNo
                    ' once sample is over divide sum with no of sample.
                    ' Only Median for a sample - if samples are there
                    If s_TotalSamples <> 0 Then
                        ' Calculate Median of medians
                        n_Median = FormatNumber((sum_a2median / s_TotalSamples), i_lclPrecisionInd)

                        ' Calculate average Range
                        ' Calculate average Standard deviation
                        sumRange = FormatNumber((sumRange / s_TotalSamples), i_lclPrecisionInd)
                        sumSD = FormatNumber((sumSD / s_TotalSamples), i_lclPrecisionInd)

                        'A2Median = from Stats Constant Table

                        'Calculations of UCL using A2Median
                        'UCL/LCL Limits:
                        ' UCLx (Median) = Center line + A2Median * R

                        n_UCL = n_Median + (s_lclA2Median * sumRange)

                        'LCLx (Median) = Center line - A2Median * R

                        n_LCL = n_Median - (s_lclA2Median * sumRange)


                        ' Format numbers
                        n_UCL = FormatNumber(n_UCL, i_lclPrecisionInd)
                        ' Median limits are the centre line plus or minus A2Median times the
                        ' average range. That range is d_RangeSum divided by the sample count. A
                        ' centre of 10.2 and an average range of 0.5 give 10.2 ± 0.5 × A2Median.
                        n_LCL = FormatNumber(n_LCL, i_lclPrecisionInd)

                        ' store them in array for further calculations
                        j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_UCLxMedian = n_UCL
                        j_lclJobs(i_JobsCount).JobPrameters(i_MedianNo).d_LCLxMedian = n_LCL

                    End If

                    ' Reinitialize all Variables for finding next Median
                    n_Median = 0
                    sumRange = 0
                    sumSD = 0

                End If

            Next i_MedianNo

        Next i_JobsCount

		Exit Sub
		
CalculateMedian_Error: 
        Call DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
    ''' <summary>
    ''' Loads the constants for i_lclSampleSize, which must be set first. A null or empty column
    ''' gives 0. If no row matches, every constant keeps the value from the previous call.
    ''' </summary>
    Private Sub FetchStatsConstants()
		
		On Error GoTo FetchStatsConstants_Error
		
		Dim s_QueryString As String
		Dim rs_statsConst As DataSet
		
		'SampleSize
		s_QueryString = " Select A2, D3, D4, D2, B3, B4, E2,a3,a2median from StatsConstants " & " where SampleSize = " & CStr(i_lclSampleSize) & ""
		
		rs_statsConst = DataSetReturn(s_QueryString)
		
		If rs_statsConst.Tables(0).Rows.Count > 0 Then
			
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("A2")) Or rs_statsConst.Tables(0).Rows(0)("A2").ToString = "" Then
				d_lclA2 = 0
			Else
				d_lclA2 = rs_statsConst.Tables(0).Rows(0)("A2").ToString
			End If
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("D3")) Or rs_statsConst.Tables(0).Rows(0)("D3").ToString = "" Then
				d_lclD3 = 0
			Else
				d_lclD3 = rs_statsConst.Tables(0).Rows(0)("D3").ToString
			End If
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("D4")) Or rs_statsConst.Tables(0).Rows(0)("D4").ToString = "" Then
				d_lclD4 = 0
			Else
				d_lclD4 = rs_statsConst.Tables(0).Rows(0)("D4").ToString
			End If
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("D2")) Or rs_statsConst.Tables(0).Rows(0)("D2").ToString = "" Then
				d_lclD2 = 0
			Else
				d_lclD2 = rs_statsConst.Tables(0).Rows(0)("D2").ToString
			End If
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("B3")) Or rs_statsConst.Tables(0).Rows(0)("B3").ToString = "" Then
				d_lclB3 = 0
			Else
				d_lclB3 = rs_statsConst.Tables(0).Rows(0)("B3").ToString
			End If
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("B4")) Or rs_statsConst.Tables(0).Rows(0)("B4").ToString = "" Then
				d_lclB4 = 0
			Else
				d_lclB4 = rs_statsConst.Tables(0).Rows(0)("B4").ToString
			End If
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("E2")) Or rs_statsConst.Tables(0).Rows(0)("E2").ToString = "" Then
				d_lclE2 = 0
			Else
				d_lclE2 = rs_statsConst.Tables(0).Rows(0)("E2").ToString
			End If
			If IsDBNull(rs_statsConst.Tables(0).Rows(0)("a2median")) Or rs_statsConst.Tables(0).Rows(0)("a2median").ToString = "" Then
				s_lclA2Median = 0
			Else
				s_lclA2Median = rs_statsConst.Tables(0).Rows(0)("a2median").ToString
			End If
            If IsDBNull(rs_statsConst.Tables(0).Rows(0)("A3")) Or rs_statsConst.Tables(0).Rows(0)("A3").ToString = "" Then
                s_lclA3 = 0
            Else
                s_lclA3 = rs_statsConst.Tables(0).Rows(0)("A3").ToString
            End If

		End If
		
        rs_statsConst.Dispose()

        Exit Sub

FetchStatsConstants_Error:

        Call DisplayError(Err.Number, Err.Description, "", "")

	End Sub
	
	''' <summary>
	''' Writes each parameter's latest reading, reading count and optional variation into its grid
	''' row. It colours the reading cell by limits only when b_Refresh is True and a reading exists,
	''' and ticks chart boxes.
	''' </summary>
	Private Sub UpdateGrid(Optional ByRef b_Refresh As Boolean = False)
		
		On Error GoTo UpdateGrid_Error
		
		Dim i_JobNo, i_LastReading, OverAllVar As Double
		Dim i_JobCode, i_ReadingNumber As Short
		Dim i_readingNo_Bottom, i_SampleNo_Bottom, i_Job_Bottom As Double
		Dim j_Parameter, i_lcloldJobSerialNo, i_lclRowIndex, i_JobCount, i_ParaCount, i_lclGridRowIndex As Short
		
		i_readingNo_Bottom = 0
		i_SampleNo_Bottom = 0
		i_Job_Bottom = 0
		i_lcloldJobSerialNo = 0
		i_lclRowIndex = 0
		i_lclGridRowIndex = 0
		i_JobCode = 0
		i_ReadingNumber = 0
		i_LastReading = 0
		j_Parameter = 0
		i_JobNo = 0
		b_SaveReading = False
		
		
		
        Dim s_ReadingText As String
		
		s_ReadingText = ""
		i_lclChartCount = 0
		
		For i_JobCount = 0 To i_lcljobCount - 1
            j_Parameter = UBound(j_lclJobs(i_JobCount).JobPrameters)
            For i_ParaCount = 0 To j_Parameter - 1

                With grdReadings
                    i_lclGridRowIndex = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).i_GridRow

                    'To update reading number with actual comparer with LG
                    If g_LGNetwork = True And j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).i_ReadingNumber = 0 Then
                        ' On the LG network a parameter with reading number 0 but some samples
                        ' taken is shown as complete, for example 5/5 for sample size 5.
                        If j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).l_SampleCount > 0 Then
                            i_ReadingNumber = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).i_SampleSize
                        Else
                            i_ReadingNumber = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).i_ReadingNumber
                        End If
                    Else
                        i_ReadingNumber = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).i_ReadingNumber
                    End If

                    ' Update Reading / total samples
                    s_ReadingText = CStr(i_ReadingNumber) & "/" & CStr(j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).i_SampleSize)
                    'Get LSL and USL values
                    i_readingNo_Bottom = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).d_LSLvalue
                    ' From here i_readingNo_Bottom holds the LSL and i_Job_Bottom the USL.
                    i_Job_Bottom = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).d_USLvalue

                    ' Get Upper and Lower control Limits
                    i_SampleNo_Bottom = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).d_LCLx
                    ' i_SampleNo_Bottom holds the lower and i_JobNo the upper X control limit. The
                    ' colour tests below rely on these roles.
                    i_JobNo = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).d_UCLx

                    ' Take the last reading only if there is one
                    If j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).d_LastReading <> "" And i_ReadingNumber <> 0 Then
                        ' With no reading taken, the value shown is 0 rather than blank.
                        i_LastReading = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).d_LastReading
                    Else
                        i_LastReading = 0
                    End If

                    ' The Variation column is filled and coloured only when g_Ofm is True.
                    If g_Ofm = True Then
                        ' Assign variation to grid
                        OverAllVar = j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).d_Variations
                        .set_CellValue(i_lclGridRowIndex, "Variation", OverAllVar)
                    End If

                    'Display data in Decimals or Angles Units Of Measure(UOM)
                    If j_lclJobs(i_JobCount).JobPrameters(i_ParaCount).s_UOM = "ANG" Then
                        ' The converted text is read from S_ConvertDegree after the call.
                        Call ConvertDecToAngle(i_LastReading)
                        .set_CellValue(i_lclGridRowIndex, "Reading", S_ConvertDegree)
                    Else
                        .set_CellValue(i_lclGridRowIndex, "Reading", i_LastReading)
                    End If

                    .set_CellTextFlags(i_lclGridRowIndex, "ReadingNo", iGrid210_75B4A91C.ETextFormatFlags.igTextCenter)
                    .set_CellValue(i_lclGridRowIndex, "ReadingNo", s_ReadingText)

                    ' The three colour tests run in order and each may overwrite the one before,
                    ' so red wins over yellow and green. Green bounds are inclusive, so a value
                    ' equal to a control limit is green. If no test matches, the cell keeps its
                    ' earlier colour. Example: LCL 9.8, UCL 10.4, LSL 9.5 and USL 10.8 make 10.5
                    ' yellow and 10.9 red.
                    If i_ReadingNumber > 0 And b_Refresh = True Then
                        ' Check for Conditional color display

                        ' Range for Green: within control limits
                        If i_LastReading >= i_SampleNo_Bottom And i_LastReading <= i_JobNo Then
                            ' Change data color to GREEN
                            .set_CellBackColor(i_lclGridRowIndex, "Reading", ColorTranslator.ToOle(System.Drawing.Color.Lime))

                            If g_Ofm = True Then
                                .set_CellBackColor(i_lclGridRowIndex, "Variation", ColorTranslator.ToOle(System.Drawing.Color.Lime))
                            End If

                        End If

                        ' Range for Yellow: outside control limits but within specification limits
                        If (i_LastReading <= i_Job_Bottom And i_LastReading > i_JobNo) Or ( _
                         i_LastReading >=  i_readingNo_Bottom And  i_LastReading < i_SampleNo_Bottom) Then

                            ' Change data color to YELLOW
                            .set_CellBackColor(i_lclGridRowIndex, "Reading", ColorTranslator.ToOle(System.Drawing.Color.Yellow))
                            If g_Ofm = True Then
                                .set_CellBackColor(i_lclGridRowIndex, "Variation", ColorTranslator.ToOle(System.Drawing.Color.Yellow))
                            End If
                        End If

                        ' Range for RED - outside specification limits
                        If i_LastReading > i_Job_Bottom Or i_LastReading < i_readingNo_Bottom Then
                            ' Change data color to RED
                            .set_CellBackColor(i_lclGridRowIndex, "Reading", ColorTranslator.ToOle(System.Drawing.Color.Red))
                            If g_Ofm = True Then
                                .set_CellBackColor(i_lclGridRowIndex, "Variation", ColorTranslator.ToOle(System.Drawing.Color.Red))
                            End If
                        End If
                    End If

                End With

            Next i_ParaCount

        Next i_JobCount

        Exit Sub

UpdateGrid_Error:

        Call DisplayError(Err.Number, Err.Description, "", "")

	End Sub
End Class
