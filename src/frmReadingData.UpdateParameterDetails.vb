' Loads stored settings from the database into each parameter entry of the j_lclJobs array:
' specification limits, sample size, control limits, capability figures, chart choice and the
' running sums of earlier samples. Each parameter takes one joined query and one JobSample sums
' query through DataSetReturn. Results go onto the parameter entry and into shared class fields
' such as i_lclPrecisionInd, d_lclXBarSum and l_chkJobSrlNo. When the first parameter of the first
' job uses the ESYA interface, a first pass counts pairs of parameters that share an instrument
' address and sizes i_lclSampleReadingNo. The second pass then stores the ordinals of each such
' pair in that array. Any runtime error is passed to DisplayError.
Option Strict Off
Option Explicit On

Imports iGrid210_75B4A91C.iGrid210


Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports System.Web.Services
Imports System.IO.Ports
Imports System.Math
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks jobs 0 to i_lcljobCount - 1 and, within each job, parameter indexes 0 to
    ''' UBound(JobPrameters) - 1, filling the matching JobPrameters entry. s_ParaCode is only read,
    ''' never assigned. It matters only when b_DeleteFlag is True, and with its default "" it
    ''' matches only a parameter whose code is empty. j_lclJobs(0).JobPrameters(0) must exist,
    ''' because the ESYA test reads it before any loop runs.
    ''' </summary>
    Private Sub UpdateParameterDetails(Optional ByRef s_ParaCode As String = "")
        ' Every runtime error below jumps to the handler at the end. This includes CShort or CDbl
        ' on non-numeric text, an empty job array and a missing column. Parameters already filled
        ' keep their new values, and the remaining ones are left untouched.
        On Error GoTo UpdateParameterDetailsErr
        Dim i As Short
        Dim i_loopCount As Short
        Dim i_PrecisionInd As Short
        Dim i_InstrumentCount As Short
        Dim i_sampleCount As Short
        Dim i_noOfSample As Short

        Dim l_JobSerialNo As Integer


        Dim s_ParaIdentifier As String
        Dim b_InstFlag As Boolean
        Dim s_ParaCode1 As String
        Dim s_Para_code As String
        Dim s_XYZ As String
        Dim s_ABC As String
        Dim s_sql As String

        Dim s_sqL1 As String
        Dim s_WhereCondition As String
        Dim s_InstrumentNo As String
        Dim d_XBarSum As Double
        Dim d_RangeSum As Double
        Dim d_SDSum As Double
        Dim rs_JobresultDolt As DataSet
        Dim rs_lclDataSet As DataSet
        Dim rs_partDatSet As DataSet
        Dim b_ModifyFlag As Boolean
        Dim d_YellowUSLRangeL As Double
        Dim d_YellowLSLRangeU As Double
        Dim d_Value As Double
        Dim tmpStDev As Double

        Dim tmpXbar As Double
        Dim tmpRange As Double
        Dim i_Int As Integer
        Dim j_Int As Integer
        Dim i_InstCount As Integer
        Dim j_InstCount As Integer
        Dim i_DupCount As Short
        Dim s_ChartOrder As String
        Dim l_Time As Date
        Dim i_lclLoocount As Short
        Dim i_lclNoOfSample As Short

        Dim i_Arrno As Short
        Dim s_InstrumentAddress As String
        Dim s_Zlabel As String
        Dim b_lclSameJobFlag As Boolean
        Dim b_lcladdress As Boolean

        Dim i_lclInstCount As Short
        Dim b_lclRecordFlag As Boolean

        Dim s_sql2 As String
        Dim s_InstrumentId As String
        Dim i_OneSideInstCount As Short

        Dim i_Lsl_OneSide As Short
        Dim i_Usl_OneSide As Short
        Dim d_Usl_Lsl_Value As Double

        i_lclInstCount = 0
        Call Err.Clear()
        i_lclLoocount = 0
        i_lclNoOfSample = 0

        ' i_Arrno and i_lclInstCount run across the whole job list, not per job. The ordinals
        ' stored in i_lclSampleReadingNo therefore number parameters in the order this method
        ' visits them over all jobs.
        i_Arrno = 0

        i_lclInstCount = 0
        i_lclNoOfSample = 0
        b_lclRecordFlag = False
        b_lcladdress = False
        b_lclSameJobFlag = False
        i_OneSideInstCount = 0

        ' First pass, taken only when the first parameter of the first job uses the ESYA
        ' interface. It counts how many slots i_lclSampleReadingNo needs before the second pass
        ' fills it.
        If j_lclJobs(0).JobPrameters(0).s_InterfaceCode = "ESYA" Then


            For i_lclLoocount = 0 To i_lcljobCount - 1

                ' Same bounds as the second pass: indexes 0 to UBound - 1, so an array dimensioned
                ' 0 to 3 gives parameters 0, 1 and 2.
                i_noOfSample = UBound(j_lclJobs(i_lclLoocount).JobPrameters)
                l_JobSerialNo = j_lclJobs(i_lclLoocount).l_JobSerialNumber
                ' The remembered address is cleared once per job, not per parameter. A match can
                ' therefore pair the last address of one parameter with the first address of the
                ' next parameter in the same job.
                s_InstrumentAddress = ""
                For i = 0 To i_noOfSample - 1
                    s_Para_code = j_lclJobs(i_lclLoocount).JobPrameters(i).s_Code
                    ' Sorting by InstrumentAddress puts equal addresses next to each other, which
                    ' the pairing walk below relies on. Single quotes in the code are doubled so
                    ' the code stays inside the SQL literal.
                    s_Zlabel = "Select JP.InstrumentAddress FROM JobParameter JP where JP.JobSerialno =" & l_JobSerialNo & " And JP.PartParaCode = '" & Replace(s_Para_code, "'", "''") & "' order by InstrumentAddress"
                    rs_JobresultDolt = DataSetReturn(s_Zlabel)
                    For j As Integer = 0 To rs_JobresultDolt.Tables(0).Rows.Count - 1
                        ' Pairing walk: an address is remembered, and if the next row has the same
                        ' address the pair is counted and the memory cleared. A third equal
                        ' address then starts a new pair. Example: rows A, A, A, B, B add 2 for
                        ' the first two A rows, keep the third A, switch to B, then add 2 for B,
                        ' B, giving 4.
                        If s_InstrumentAddress = "" Then
                            s_InstrumentAddress = rs_JobresultDolt.Tables(0).Rows(j)("InstrumentAddress").ToString
                        Else
                            If s_InstrumentAddress = rs_JobresultDolt.Tables(0).Rows(j)("InstrumentAddress").ToString Then
                                s_InstrumentAddress = ""
                                ' Both branches add 2, because each matched pair reserves two
                                ' slots.
                                If i_lclNoOfSample = 0 Then
                                    i_lclNoOfSample = 2
                                Else
                                    i_lclNoOfSample = i_lclNoOfSample + 2
                                End If
                            Else
                                s_InstrumentAddress = rs_JobresultDolt.Tables(0).Rows(j)("InstrumentAddress").ToString
                            End If
                        End If
                    Next
                Next
            Next

            ' The upper bound is twice the pair count, so indexes 0 to i_lclNoOfSample exist, and
            ' with no pairs it is a single-slot array. Each time the second pass stores a pair, it
            ' resets the bound to its own running count with ReDim Preserve.
            ReDim i_lclSampleReadingNo(i_lclNoOfSample)

            ' These working variables are cleared because the second pass reuses them.
            i_lclLoocount = 0
            i = 0
            i_noOfSample = 0
            l_JobSerialNo = 0
            s_Para_code = ""

        End If

        ' Second pass: loads every visited parameter of every job from the database.
        For i_lclLoocount = 0 To i_lcljobCount - 1
            i_noOfSample = UBound(j_lclJobs(i_lclLoocount).JobPrameters)
            l_JobSerialNo = j_lclJobs(i_lclLoocount).l_JobSerialNumber
            s_InstrumentAddress = ""
            ' A job whose JobParameter rows name exactly one distinct InstrumentNo sets
            ' b_lclSameJobFlag. Nothing here sets it back to False, so once set it stays True for
            ' later jobs in this call.
            s_sqL1 = "SELECT distinct InstrumentNo  FROM JobParameter Where JobSerialno =" & l_JobSerialNo
            rs_lclDataSet = DataSetReturn(s_sqL1)
            If rs_lclDataSet.Tables(0).Rows.Count = 1 Then
                b_lclSameJobFlag = True
            End If

            ' Taken once per job, so every parameter loaded for the same job gets the identical
            ' v_lclStartTime.
            l_Time = Now
            For i = 0 To i_noOfSample - 1

                s_Para_code = j_lclJobs(i_lclLoocount).JobPrameters(i).s_Code
                ' Joins JobParameter to its work-order QAP parameter on part parameter code, work
                ' order number, work order date, part number and process code, and to the unit of
                ' measure. Only row 0 of the result is read below.
                s_sql = "SELECT JP.LSLValue, JP.USLValue, JP.SampleSize, JP.InstrumentNo,JP.RepetativeReCalc, "
                s_sql = s_sql & "JP.ReCalcLimitAfterSamples,JP.CentPercentInspInd, "
                s_sql = s_sql & " Jp.LCLXBar,Jp.UCLXBar,Jp.LCLr,Jp.UCLr,Jp.cpk ,Jp.PPK,Jp.LastCpk,Jp.LastPpk,"
                s_sql = s_sql & " WP.SampleFrequency,WP.SettingValue,WP.OneSidedind,WP.CriticalInd ,"
                s_sql = s_sql & " WP.PrecisionInd ,WP.PartParaSeqNo ,WP.Chart,JP.formulae,UM.UomCode,JP.NominalValue,"
                s_sql = s_sql & " JP.InstrumentType,JP.InstrumentAddress,JP.CpkPpkLastSamples "
                s_sql = s_sql & " FROM JobParameter  JP ,WoQapParameter  WP,UnitOfMeasurement UM"
                s_sql = s_sql & " Where JP.JobSerialno =" & l_JobSerialNo & " "
                s_sql = s_sql & " And JP.PartParaCode = '" & Replace(s_Para_code, "'", "''") & "'"
                s_sql = s_sql & " And JP.PartParaCode = WP.PartParaCode And JP.WorkOrderNo = WP.WorkOrderNo"
                s_sql = s_sql & " And JP.WorkOrderDate = WP.WorkOrderDate And JP.PartNo = WP.PartNo"
                s_sql = s_sql & " And JP.ProcessCode = WP.ProcessCode and JP.UomCode = UM.UomCode"


                rs_partDatSet = DataSetReturn(s_sql)
                ' A parameter with no matching row ends the whole method at once. Later parameters
                ' of this job and all later jobs are left unloaded for this call.
                If rs_partDatSet.Tables(0).Rows.Count = 0 Then
                    Exit Sub
                End If

                ' Delete path: for a job with s_SingleInstrument "N" while b_DeleteFlag is True,
                ' only the parameter whose code equals s_ParaCode is loaded here. Exit For then
                ' ends this job's parameter loop. Parameters before it go through the general path
                ' below, and those after it are skipped. Here RecalcLimitAfterSamples,
                ' SampleFrequency, SettingValue, the control limits and Cpk use CInt, CShort or
                ' CDbl, which raise an error on non-numeric text. The general path uses Val for
                ' these and gets 0 instead.
                If j_lclJobs(i_lclLoocount).s_SingleInstrument = "N" And b_DeleteFlag = True And s_Para_code = s_ParaCode Then


                    ' Each column is copied only when it is not null. A null leaves the
                    ' parameter's earlier value in place.
                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_100PercentInsp = rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd").ToString
                    End If
                    ' l_chkJobSrlNo is set only when all of these hold: g_Ofm and b_lclAutomatic
                    ' are True, there is exactly one job, that job uses a single distinct
                    ' InstrumentNo, and this parameter is marked "Y" for 100 percent inspection. A
                    ' null indicator gives an empty string through ToString, so it fails the test.
                    If g_Ofm = True And rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd").ToString = "Y" And i_lcljobCount = 1 And b_lclSameJobFlag = True And b_lclAutomatic = True Then
                        l_chkJobSrlNo = l_JobSerialNo
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("OneSidedInd")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_OneSidedInd = rs_partDatSet.Tables(0).Rows(0)("OneSidedInd").ToString
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("PrecisionInd")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).i_PrecisionInd = CShort(rs_partDatSet.Tables(0).Rows(0)("PrecisionInd").ToString)
                        ' i_lclPrecisionInd is the stored precision plus one and sets how many
                        ' decimals FormatNumber keeps for the sample sums below, so PrecisionInd 2
                        ' gives 3 decimals. Because it is a shared field, a null PrecisionInd
                        ' leaves the previous parameter's value in force.
                        i_lclPrecisionInd = Val(rs_partDatSet.Tables(0).Rows(0)("PrecisionInd").ToString) + 1
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Criticalind")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_Category = rs_partDatSet.Tables(0).Rows(0)("Criticalind").ToString
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LSLvalue")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue = CDbl(rs_partDatSet.Tables(0).Rows(0)("LSLvalue").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("USLValue")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue = CDbl(rs_partDatSet.Tables(0).Rows(0)("USLValue").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("SampleSize")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).i_SampleSize = CShort(rs_partDatSet.Tables(0).Rows(0)("SampleSize").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("CpkPpkLastSamples")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).i_CpkPpkLastSamples = CShort(rs_partDatSet.Tables(0).Rows(0)("CpkPpkLastSamples").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("InstrumentNo")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_InstrumentNo = rs_partDatSet.Tables(0).Rows(0)("InstrumentNo").ToString
                    End If

                    ' Counted for every parameter that reaches this point, across all jobs. It
                    ' gives the 1-based ordinal stored in i_lclSampleReadingNo.
                    i_lclInstCount = i_lclInstCount + 1

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("InstrumentType")) Then
                        ' ESYA pairing, as in the first pass. When this parameter's address equals
                        ' the one remembered from the previous ESYA parameter, both ordinals go
                        ' into the next two slots. Example: ordinals 1 and 2 at the same address
                        ' give i_Arrno 2, slot 0 = 1 and slot 1 = 2, and the memory is then
                        ' cleared.
                        If cStdQap.GetInterFaceCode(Trim(rs_partDatSet.Tables(0).Rows(0)("InstrumentType").ToString)) = "ESYA" Then

                            ' The address is recorded on the parameter whether or not a pair is
                            ' formed.
                            j_lclJobs(i_lclLoocount).JobPrameters(i).s_InstrumentAddress = rs_partDatSet.Tables(0).Rows(0)("InstrumentAddress").ToString
                            If rs_partDatSet.Tables(0).Rows(0)("InstrumentAddress").ToString = s_InstrumentAddress Then
                                i_Arrno = i_Arrno + 2
                                ' ReDim Preserve keeps the pairs already stored and sets the upper
                                ' bound to i_Arrno. The top index stays empty until the next pair
                                ' fills it.
                                ReDim Preserve i_lclSampleReadingNo(i_Arrno)
                                i_lclSampleReadingNo(i_Arrno - 2) = i_lclInstCount - 1
                                i_lclSampleReadingNo(i_Arrno - 1) = i_lclInstCount
                                s_InstrumentAddress = ""
                            Else
                                s_InstrumentAddress = rs_partDatSet.Tables(0).Rows(0)("InstrumentAddress").ToString
                            End If

                        End If

                    End If


                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("repetativeRecalc")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_RepeateRecalculation = rs_partDatSet.Tables(0).Rows(0)("repetativeRecalc").ToString
                    End If
                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("RecalcLimitAfterSamples")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).l_RecalculationSampleNo = CInt(rs_partDatSet.Tables(0).Rows(0)("RecalcLimitAfterSamples").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("SampleFrequency")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).i_SampleFrequency = CShort(rs_partDatSet.Tables(0).Rows(0)("SampleFrequency").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("SettingValue")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_Settingvalue = CDbl(rs_partDatSet.Tables(0).Rows(0)("SettingValue").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LCLXBar")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_LCLx = CDbl(rs_partDatSet.Tables(0).Rows(0)("LCLXBar").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("UCLXBar")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_UCLx = CDbl(rs_partDatSet.Tables(0).Rows(0)("UCLXBar").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LCLr")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_LCLr = CDbl(rs_partDatSet.Tables(0).Rows(0)("LCLr").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("UCLr")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_UCLr = CDbl(rs_partDatSet.Tables(0).Rows(0)("UCLr").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Cpk")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_Cpk = CDbl(rs_partDatSet.Tables(0).Rows(0)("Cpk").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Ppk")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_Ppk = CDbl(rs_partDatSet.Tables(0).Rows(0)("Ppk").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LastCpk")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_LastCpk = CDbl(rs_partDatSet.Tables(0).Rows(0)("LastCpk").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LastPpk")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_LastPpk = CDbl(rs_partDatSet.Tables(0).Rows(0)("LastPpk").ToString)
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Chart")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_Chart = rs_partDatSet.Tables(0).Rows(0)("Chart").ToString
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Formulae")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_Formulae = rs_partDatSet.Tables(0).Rows(0)("Formulae").ToString
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("UomCode")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_UOM = rs_partDatSet.Tables(0).Rows(0)("UomCode").ToString
                    End If

                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("NominalValue")) Then
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_Nominalvalue = CDbl(rs_partDatSet.Tables(0).Rows(0)("NominalValue").ToString)
                    End If

                    j_lclJobs(i_lclLoocount).JobPrameters(i).v_lclStartTime = l_Time


                    ' Sums xbar, range and standard deviation over this parameter's earlier
                    ' samples in the job, counting only samples whose HomogenizationInd is null or
                    ' 'N'. An aggregate without GROUP BY returns one row even when nothing
                    ' matches, and its sums are then null.
                    s_sql2 = "Select sum(JobSample.xbar),  sum(JobSample.SampleRange),sum(JobSample.stddeviation)  From JobSample  Where JobSample.PartParaCode = '" & Replace(s_Para_code, "'", "''") & "' And JobSample.JobSerialNo = " & l_JobSerialNo & " And ( HomogenizationInd is null or HomogenizationInd = 'N')"
                    rs_JobresultDolt = DataSetReturn(s_sql2)
                    If rs_JobresultDolt.Tables(0).Rows.Count > 0 Then
                        d_lclXBarSum = 0
                        d_lclRangeSum = 0

                        d_lclSDSum = 0

                    End If
                    If rs_JobresultDolt.Tables(0).Rows.Count > 0 Then
                        ' A null or empty sum becomes 0. Otherwise FormatNumber rounds it to
                        ' i_lclPrecisionInd decimals and the string converts back to Double, so
                        ' 12.34567 with 3 decimals becomes 12.346. Each sum is kept both in the
                        ' shared field and on the parameter.
                        If IsDBNull(rs_JobresultDolt.Tables(0).Rows(0)(0)) Or rs_JobresultDolt.Tables(0).Rows(0)(0).ToString = "" Then
                            d_lclXBarSum = 0
                        Else
                            d_lclXBarSum = FormatNumber(rs_JobresultDolt.Tables(0).Rows(0)(0).ToString, i_lclPrecisionInd)
                        End If
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_XBarSum = d_lclXBarSum
                        If IsDBNull(rs_JobresultDolt.Tables(0).Rows(0)(1)) Or rs_JobresultDolt.Tables(0).Rows(0)(1).ToString = "" Then
                            d_lclRangeSum = 0
                        Else
                            d_lclRangeSum = FormatNumber(rs_JobresultDolt.Tables(0).Rows(0)(1).ToString, i_lclPrecisionInd)
                        End If
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_RangeSum = d_lclRangeSum

                        If IsDBNull(rs_JobresultDolt.Tables(0).Rows(0)(2)) Or rs_JobresultDolt.Tables(0).Rows(0)(2).ToString = "" Then
                            d_lclSDSum = 0
                        Else
                            d_lclSDSum = FormatNumber(rs_JobresultDolt.Tables(0).Rows(0)(2).ToString, i_lclPrecisionInd)

                        End If
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_SDSum = d_lclSDSum
                        s_ChartOrder = ""
                        ' The default online chart comes from the registry under Pro-qms, Startup.
                        ' For 100 percent inspection the key is DefaultChartFor100PerCent with
                        ' fallback "XMR", otherwise DefaultChartForSampling with fallback "XBARR".
                        If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd")) And rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd").ToString = "Y" Then
                            s_ChartOrder = GetSetting("Pro-qms", "Startup", "DefaultChartFor100PerCent", "XMR")

                            ' A "2" as the fourth character of s_Chart forces "PCT". Otherwise an
                            ' existing s_OnlineChart is kept and the default only fills an empty
                            ' one. With default "XMR", an empty chart becomes "XMR" while "XBARR"
                            ' stays "XBARR".
                            If Mid(j_lclJobs(i_lclLoocount).JobPrameters(i).s_Chart, 4, 1) = "2" Then
                                j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "PCT"
                            Else
                                If s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart Then
                                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                                Else
                                    If j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "" Then
                                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                                    Else
                                        s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart
                                    End If
                                End If
                            End If


                        Else
                            s_ChartOrder = GetSetting("Pro-qms", "Startup", "DefaultChartForSampling", "XBARR")
                            If Mid(j_lclJobs(i_lclLoocount).JobPrameters(i).s_Chart, 4, 1) = "2" Then
                                j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "PCT"

                            Else
                                If s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart Then
                                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                                Else
                                    If j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "" Then
                                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                                    Else
                                        s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart
                                    End If
                                End If
                            End If
                        End If

                    End If

                    ' With g_MirabexTrend on, the yellow band inside each limit is one sixth of
                    ' USL minus LSL, or one third when OneSidedInd is "U", rounded to three
                    ' decimals. LSL 10 and USL 16 give 1.000, so the bands run 15 to 16 and 10 to
                    ' 11. The same limits marked one-sided give 2.000.
                    If g_MirabexTrend = True Then
                        d_Usl_Lsl_Value = 0
                        If j_lclJobs(i_lclLoocount).JobPrameters(i).s_OneSidedInd = "U" Then
                            d_Usl_Lsl_Value = Format((j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue - j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue) / 3, "#00.000")
                        Else
                            d_Usl_Lsl_Value = Format((j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue - j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue) / 6, "#00.000")
                        End If
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_YellowUSLRangeL = j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue - d_Usl_Lsl_Value
                        j_lclJobs(i_lclLoocount).JobPrameters(i).d_YellowLSLRangeU = j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue + d_Usl_Lsl_Value
                    End If
                    ' Leaves this job's parameter loop right after the target parameter, and the
                    ' outer loop moves on to the next job.
                    Exit For
                End If

                ' General path: the same copy as the delete path, for every parameter the delete
                ' test does not select.
                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_100PercentInsp = rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd").ToString
                End If
                ' Same l_chkJobSrlNo rule as in the delete path.
                If g_Ofm = True And rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd").ToString = "Y" And i_lcljobCount = 1 And b_lclSameJobFlag = True And b_lclAutomatic = True Then

                    l_chkJobSrlNo = l_JobSerialNo

                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("OneSidedInd")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_OneSidedInd = rs_partDatSet.Tables(0).Rows(0)("OneSidedInd").ToString
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("PrecisionInd")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).i_PrecisionInd = CShort(rs_partDatSet.Tables(0).Rows(0)("PrecisionInd").ToString)
                    ' Same precision rule as the delete path: the stored value plus one, kept in
                    ' the shared field for the rounding below.
                    i_lclPrecisionInd = Val(rs_partDatSet.Tables(0).Rows(0)("PrecisionInd").ToString) + 1
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Criticalind")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_Category = rs_partDatSet.Tables(0).Rows(0)("Criticalind").ToString
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LSLvalue")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue = CDbl(rs_partDatSet.Tables(0).Rows(0)("LSLvalue").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("USLValue")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue = CDbl(rs_partDatSet.Tables(0).Rows(0)("USLValue").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("SampleSize")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).i_SampleSize = CShort(rs_partDatSet.Tables(0).Rows(0)("SampleSize").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("CpkPpkLastSamples")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).i_CpkPpkLastSamples = CShort(rs_partDatSet.Tables(0).Rows(0)("CpkPpkLastSamples").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("InstrumentNo")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_InstrumentNo = rs_partDatSet.Tables(0).Rows(0)("InstrumentNo").ToString
                End If

                ' This counter is shared with the delete path, so both paths number parameters in
                ' one sequence.
                i_lclInstCount = i_lclInstCount + 1

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("InstrumentType")) Then
                    ' Same ESYA pairing as in the delete path. It uses the same remembered
                    ' address, so a pair can span a parameter from each path.
                    If cStdQap.GetInterFaceCode(Trim(rs_partDatSet.Tables(0).Rows(0)("InstrumentType").ToString)) = "ESYA" Then

                        j_lclJobs(i_lclLoocount).JobPrameters(i).s_InstrumentAddress = rs_partDatSet.Tables(0).Rows(0)("InstrumentAddress").ToString
                        If rs_partDatSet.Tables(0).Rows(0)("InstrumentAddress").ToString = s_InstrumentAddress Then
                            i_Arrno = i_Arrno + 2
                            ReDim Preserve i_lclSampleReadingNo(i_Arrno)
                            i_lclSampleReadingNo(i_Arrno - 2) = i_lclInstCount - 1
                            i_lclSampleReadingNo(i_Arrno - 1) = i_lclInstCount
                            s_InstrumentAddress = ""
                        Else
                            s_InstrumentAddress = rs_partDatSet.Tables(0).Rows(0)("InstrumentAddress").ToString
                        End If

                    End If

                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("repetativeRecalc")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_RepeateRecalculation = rs_partDatSet.Tables(0).Rows(0)("repetativeRecalc").ToString
                End If
                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("RecalcLimitAfterSamples")) Then
                    ' Val reads the leading number of the text and yields 0 when the text does not
                    ' start with one, so these columns raise no conversion error. The CDbl and
                    ' CShort conversions in this path still can.
                    j_lclJobs(i_lclLoocount).JobPrameters(i).l_RecalculationSampleNo = Val(rs_partDatSet.Tables(0).Rows(0)("RecalcLimitAfterSamples").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("SampleFrequency")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).i_SampleFrequency = Val(rs_partDatSet.Tables(0).Rows(0)("SampleFrequency").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("SettingValue")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_Settingvalue = Val(rs_partDatSet.Tables(0).Rows(0)("SettingValue").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LCLXBar")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_LCLx = Val(rs_partDatSet.Tables(0).Rows(0)("LCLXBar").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("UCLXBar")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_UCLx = Val(rs_partDatSet.Tables(0).Rows(0)("UCLXBar").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LCLr")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_LCLr = Val(rs_partDatSet.Tables(0).Rows(0)("LCLr").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("UCLr")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_UCLr = Val(rs_partDatSet.Tables(0).Rows(0)("UCLr").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Cpk")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_Cpk = Val(rs_partDatSet.Tables(0).Rows(0)("Cpk").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Ppk")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_Ppk = CDbl(rs_partDatSet.Tables(0).Rows(0)("Ppk").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LastCpk")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_LastCpk = CDbl(rs_partDatSet.Tables(0).Rows(0)("LastCpk").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("LastPpk")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_LastPpk = CDbl(rs_partDatSet.Tables(0).Rows(0)("LastPpk").ToString)
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Chart")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_Chart = rs_partDatSet.Tables(0).Rows(0)("Chart").ToString
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("Formulae")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_Formulae = rs_partDatSet.Tables(0).Rows(0)("Formulae").ToString
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("UomCode")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_UOM = rs_partDatSet.Tables(0).Rows(0)("UomCode").ToString
                End If

                If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("NominalValue")) Then
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_Nominalvalue = CDbl(rs_partDatSet.Tables(0).Rows(0)("NominalValue").ToString)
                End If
                ' Every parameter of this job gets the same start time taken before the loop.
                j_lclJobs(i_lclLoocount).JobPrameters(i).v_lclStartTime = l_Time

                ' Same non-homogenized JobSample sums as in the delete path.
                s_sql2 = "Select sum(JobSample.xbar),sum(JobSample.SampleRange),sum(JobSample.stddeviation) "
                s_sql2 = s_sql2 & "  From JobSample  "

                s_sql2 = s_sql2 & " Where JobSample.PartParaCode = '" & Replace(s_Para_code, "'", "''") & "'"

                s_sql2 = s_sql2 & "  And JobSample.JobSerialNo = " & l_JobSerialNo & ""
                s_sql2 = s_sql2 & " And ( HomogenizationInd is null or HomogenizationInd = 'N')"
                rs_JobresultDolt = DataSetReturn(s_sql2)
                If rs_JobresultDolt.Tables(0).Rows.Count > 0 Then
                    d_lclXBarSum = 0
                    d_lclRangeSum = 0

                    d_lclSDSum = 0

                End If



                If rs_JobresultDolt.Tables(0).Rows.Count > 0 Then
                    ' Null or empty sums become 0, and others are rounded to i_lclPrecisionInd
                    ' decimals before being stored on the parameter and in the shared fields.
                    If IsDBNull(rs_JobresultDolt.Tables(0).Rows(0)(0)) Or rs_JobresultDolt.Tables(0).Rows(0)(0).ToString = "" Then
                        d_lclXBarSum = 0
                    Else
                        d_lclXBarSum = FormatNumber(rs_JobresultDolt.Tables(0).Rows(0)(0).ToString, i_lclPrecisionInd)
                    End If
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_XBarSum = d_lclXBarSum
                    If IsDBNull(rs_JobresultDolt.Tables(0).Rows(0)(1)) Or rs_JobresultDolt.Tables(0).Rows(0)(1).ToString = "" Then
                        d_lclRangeSum = 0
                    Else
                        d_lclRangeSum = FormatNumber(rs_JobresultDolt.Tables(0).Rows(0)(1).ToString, i_lclPrecisionInd)
                    End If
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_RangeSum = d_lclRangeSum

                    If IsDBNull(rs_JobresultDolt.Tables(0).Rows(0)(2)) Or rs_JobresultDolt.Tables(0).Rows(0)(2).ToString = "" Then
                        d_lclSDSum = 0
                    Else
                        d_lclSDSum = FormatNumber(rs_JobresultDolt.Tables(0).Rows(0)(2).ToString, i_lclPrecisionInd)

                    End If
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_SDSum = d_lclSDSum
                    s_ChartOrder = ""
                    ' Same chart rule: "PCT" when the fourth character of s_Chart is "2",
                    ' otherwise an existing online chart is kept and an empty one takes the
                    ' registry default.
                    If Not IsDBNull(rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd")) And rs_partDatSet.Tables(0).Rows(0)("CentPercentInspInd").ToString = "Y" Then
                        s_ChartOrder = GetSetting("Pro-qms", "Startup", "DefaultChartFor100PerCent", "XMR")

                        If Mid(j_lclJobs(i_lclLoocount).JobPrameters(i).s_Chart, 4, 1) = "2" Then
                            j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "PCT"
                        Else
                            If s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart Then
                                j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                            Else
                                If j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "" Then
                                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                                Else
                                    s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart
                                End If
                            End If
                        End If

                    Else
                        s_ChartOrder = GetSetting("Pro-qms", "Startup", "DefaultChartForSampling", "XBARR")

                        If Mid(j_lclJobs(i_lclLoocount).JobPrameters(i).s_Chart, 4, 1) = "2" Then
                            j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "PCT"

                        Else
                            If s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart Then
                                j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                            Else
                                If j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = "" Then
                                    j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart = s_ChartOrder
                                Else
                                    s_ChartOrder = j_lclJobs(i_lclLoocount).JobPrameters(i).s_OnlineChart
                                End If
                            End If
                        End If


                    End If
                End If

                ' Same yellow band widths as in the delete path, applied to each parameter loaded
                ' through the general path.
                If g_MirabexTrend = True Then
                    d_Usl_Lsl_Value = 0
                    If j_lclJobs(i_lclLoocount).JobPrameters(i).s_OneSidedInd = "U" Then
                        d_Usl_Lsl_Value = Format((j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue - j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue) / 3, "#00.000")
                    Else
                        d_Usl_Lsl_Value = Format((j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue - j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue) / 6, "#00.000")
                    End If
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_YellowUSLRangeL = j_lclJobs(i_lclLoocount).JobPrameters(i).d_USLvalue - d_Usl_Lsl_Value
                    j_lclJobs(i_lclLoocount).JobPrameters(i).d_YellowLSLRangeU = j_lclJobs(i_lclLoocount).JobPrameters(i).d_LSLvalue + d_Usl_Lsl_Value
                End If

            Next
        Next

        ' Releases the DataSets each variable last held.
        If rs_partDatSet IsNot Nothing Then rs_partDatSet.Dispose()
        If rs_JobresultDolt IsNot Nothing Then rs_JobresultDolt.Dispose()
        If rs_lclDataSet IsNot Nothing Then rs_lclDataSet.Dispose()

        ' Keeps the normal path from running into the error handler.
        Exit Sub
UpdateParameterDetailsErr:
        ' Passes the error number and text to DisplayError, with empty strings for its last two
        ' arguments, and the method then ends.
        Call DisplayError(Err.Number, Err.Description, "", "")

    End Sub
End Class
