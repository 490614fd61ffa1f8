' Turns one parsed record of a measurement file into saved readings for one job, one job parameter
' at a time. On the first parameter it reads the reading date and time from the cells used by
' whichever file-format flag is set. It stores them in shared form fields, which the logging,
' limit-check and save calls reuse for every later parameter. Each parameter's mapped cell is then
' checked. Missing, empty or non-numeric values are logged, zero values go to
' InsertIntoOutOfSpecReading, and the rest pass the limit check and are sent to SaveReading. The
' shared date and time are cleared at the end so the next record is parsed afresh.
#Region "Options"
Option Strict Off
Option Explicit On
#End Region

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Scripting
Imports ADODB
Imports Microsoft.Win32
Imports System.IO
Imports System.io.ports
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' s_ReadingData holds the record's cells, addressed by 1-based column numbers minus one, and
	''' i_ParaCount sets how many entries of the job's JobPrameters are walked. The array is passed
	''' ByRef, and the Chr(2) strip below writes back into it.
	''' </summary>
	Private Sub ProcessCSVFileData(ByVal i_JobIndex As Short, ByVal i_ParaCount As Short, ByVal s_FilePath As String, ByRef i_MappedSequenceNo() As Short, ByRef s_FileName As String, ByRef s_ReadingData() As String)
		
		Dim objFSO As New FileSystemObject
		Dim txt1 As Scripting.File
		Dim msg, tempstr, TempStr1, sentance As String
		Dim paraindex, linecount, datecount, datedelimiter, counter As Short
		Dim Sequence As Short
		Dim bDumpReading As Boolean
        Dim sReadingDateText, sreadingTime, SCL, ExcelPartcode, sReadingDate() As String
		Dim ParameterIndex As String = ""
		
		' Any runtime error ends the whole call: the remaining parameters and the field clearing
		' at the end are skipped. Examples are an index past the end of s_ReadingData, or a
		' missing delimiter that makes a Mid length negative.
		On Error GoTo ErrHandler
		msg = ""
		sentance = ""
		Sequence = 0
		datecount = 0
		linecount = 0
		datedelimiter = 0
		counter = 0
		bDumpReading = True
        For linecount = 0 To i_ParaCount - 1
			
			' i_MappedSeqNo is the 1-based column of this parameter's value in s_ReadingData; 0
			' means the parameter is unmapped.
			Sequence = j_lclJobs(i_JobIndex).JobPrameters(linecount).i_MappedSeqNo
            ' OPC records always take the value from the second cell (index 1), whatever the
            ' mapping says.
            If g_OPCServer = True Then
                Sequence = 2
            End If
			' The date and time are parsed only once per record and then held in the shared fields
			' for all later parameters.
			If linecount = 0 Then
                If g_SellanexCsvFile Then
                    ' Sellanex CSV: column 6 holds the date and time joined by the first "/". The
                    ' text before it is the date; the text after it is formatted as a time, with
                    ' any dots in the result turned into colons.
                    TempStr1 = Trim(s_ReadingData(5))
                    datecount = InStr(1, TempStr1, "/")
                    s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                    s_lclCSVFileReadingTime = Replace(VB6.Format(Mid(TempStr1, datecount + 1, Len(TempStr1)), "hh:mm:ss AM/PM"), ".", ":")
                ElseIf g_SellanexEngineCSVFile Then
                    ' Engine CSV: column 1 holds "date time", split at the first space.
                    TempStr1 = Trim(s_ReadingData(0))
                    datecount = InStr(1, TempStr1, " ")
                    s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                    s_lclCSVFileReadingTime = Trim(Mid(TempStr1, datecount + 1, Len(TempStr1) - datecount))
                ElseIf g_ExcelSCL Then
                    If VB.UCase(s_lclFolderName) = "CMM1" Then
                        ' CMM1: if column 5 is empty, the file's last-modified time in
                        ' ProcessFiles is used instead. It is formatted so the first space
                        ' separates "MM/dd/yyyy" from "hh:mm:ss tt". Otherwise column 5 is split
                        ' at its first "/".
                        If Trim(s_ReadingData(4)) = "" Then
                            txt1 = objFSO.GetFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles\" & s_FileName)
                            TempStr1 = FileSystem.FileDateTime(txt1.Path)
                            TempStr1 = Format(CDate(TempStr1), "MM/dd/yyyy hh:mm:ss tt")
                            datecount = InStr(1, TempStr1, " ")
                        Else
                            TempStr1 = Trim(s_ReadingData(4))
                            datecount = InStr(1, TempStr1, "/")
                        End If
                        s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                        s_lclCSVFileReadingTime = Trim(Mid(TempStr1, datecount + 1, Len(TempStr1) - datecount))
                    ElseIf VB.UCase(s_lclFolderName) = "CMM2" Then
                        ' CMM2: the date comes from column 5 and the time from column 8, as they
                        ' stand. If either is blank, both come from the file's last-modified time,
                        ' split at the first space of its default string form.
                        If Trim(s_ReadingData(4)) = "" Or Trim(s_ReadingData(7)) = "" Then
                            txt1 = objFSO.GetFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles\" & s_FileName)
                            TempStr1 = FileSystem.FileDateTime(txt1.Path)
                            datecount = InStr(1, TempStr1, " ")
                            s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                            s_lclCSVFileReadingTime = Trim(Mid(TempStr1, datecount + 1, Len(TempStr1) - datecount))
                        Else
                            TempStr1 = Trim(s_ReadingData(4))
                            s_lclCSVFileReadingDate = Trim(TempStr1)
                            TempStr1 = Trim(s_ReadingData(7))
                            s_lclCSVFileReadingTime = Trim(TempStr1)
                        End If
                    ElseIf VB.UCase(s_lclFolderName) = "CMM3" Then
                        ' CMM3: column 2 holds "date time", and the date part is rewritten as
                        ' unpadded month-day-year. For example, "2020-05-03 10:15" gives the date
                        ' "5-3-2020" and the time "10:15". A blank column 2 falls back to the file
                        ' time.
                        If VB.Trim(s_ReadingData(1)) = "" Then
                            txt1 = objFSO.GetFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles\" & s_FileName)
                            TempStr1 = FileSystem.FileDateTime(txt1.Path)
                            datecount = InStr(1, TempStr1, " ")
                            s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                            s_lclCSVFileReadingTime = Trim(Mid(TempStr1, datecount + 1, Len(TempStr1) - datecount))
                        Else
                            TempStr1 = Trim(s_ReadingData(1))
                            datecount = InStr(1, TempStr1, " ")
                            s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                            s_lclCSVFileReadingDate = Month(s_lclCSVFileReadingDate) & "-" & DateAndTime.Day(s_lclCSVFileReadingDate) & "-" & Year(s_lclCSVFileReadingDate)
                            s_lclCSVFileReadingTime = Trim(Mid(TempStr1, datecount + 1, Len(TempStr1)))
                        End If
                    End If
                ElseIf g_SELLANEXLorrevel Then
                    ' Lorrevel: column 2 is split at the first space, and the time is formatted as
                    ' for Sellanex CSV.
                    TempStr1 = Trim(s_ReadingData(1))
                    datecount = InStr(1, TempStr1, " ")
                    s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                    s_lclCSVFileReadingTime = Replace(VB6.Format(Mid(TempStr1, datecount + 1, Len(TempStr1)), "hh:mm:ss AM/PM"), ".", ":")
                ElseIf g_MirabexPFocus Then
                    If s_lclInstrumentType = "PFOCUS" Then
                        ' PFOCUS keeps its stamp in the 177th cell, split at the first colon;
                        ' PFCMAC uses the 338th cell, split at a space.
                        TempStr1 = Trim(s_ReadingData(176))
                        datecount = InStr(1, TempStr1, ":")
                        s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                        s_lclCSVFileReadingTime = Replace(VB6.Format(Mid(TempStr1, datecount + 1, Len(TempStr1)), "hh:mm:ss AM/PM"), ".", ":")
                    Else
                        If s_lclInstrumentType = "PFCMAC" Then
                            TempStr1 = Trim(s_ReadingData(337))
                            datecount = InStr(1, TempStr1, " ")
                            s_lclCSVFileReadingDate = Trim(Mid(TempStr1, 1, datecount - 1))
                            s_lclCSVFileReadingTime = Replace(VB6.Format(Mid(TempStr1, datecount + 1, Len(TempStr1)), "hh:mm:ss AM/PM"), ".", ":")
                        Else
                            TempStr1 = Replace(Trim(s_ReadingData(0)), ".", "/") & " " & Trim(s_ReadingData(1))
                            ' Builds "MM/D/YYYY" from a column-1 value laid out as "D.M.YYYY", with
                            ' day and month of one or two digits. A single-digit month is zero-padded.
                            TempStr1 = VB.Right("0" + Split(s_ReadingData(0), ".")(1), 2) + "/" + Split(s_ReadingData(0), ".")(0) + "/" + VB.Left(Split(s_ReadingData(0), ".")(2), 4)
                            ' ChangeDateFormat's result has its single quotes removed and column
                            ' 2's time appended. So this path carries date and time together in
                            ' s_lclCSVFileReadingDate and leaves s_lclCSVFileReadingTime unset.
                            s_lclCSVFileReadingDate = ChangeDateFormat(TempStr1)
                            s_lclCSVFileReadingDate = Replace(s_lclCSVFileReadingDate, "'", "") & " " & Trim(s_ReadingData(1))
                        End If
                    End If
                ElseIf g_MirabexMySQL Or g_Telrevex Then
                    ' MySQL and Telrevex read the date and time from their configured 1-based
                    ' columns. Dots in the time become colons both before and after formatting.
                    TempStr1 = Trim(s_ReadingData(gblMirabexMySQLDateSeq - 1))
                    datecount = InStr(1, TempStr1, " ")
                    s_lclCSVFileReadingDate = VB6.Format(TempStr1, "yyyy-MM-dd")
                    s_lclCSVFileReadingTime = Replace(VB6.Format(Replace(Trim(s_ReadingData(gblMirabexMySQLTimeSeq - 1)), ".", ":"), "hh:mm:ss AM/PM"), ".", ":")
                ElseIf g_OPCServer Then
                    'OPC Server Implementation
                    TempStr1 = Trim(s_ReadingData(2))
                    ' OPC: the date and the time both come from the single date-time value in the
                    ' third cell.
                    datecount = InStr(1, TempStr1, " ")
                    s_lclCSVFileReadingDate = VB6.Format(TempStr1, "yyyy-MM-dd")
                    s_lclCSVFileReadingTime = Replace(VB6.Format(Trim(s_ReadingData(2)), "hh:mm:ss AM/PM"), ".", ":")
                ElseIf g_WhirlPool Then
                    ' WhirlPool: the second-to-last cell is split on spaces into date, time and
                    ' AM/PM marker, so "5/3/2020 10:15:00 AM" yields the time "10:15:00 AM". A
                    ' value with fewer than three parts raises an error and ends in ErrHandler.
                    sReadingDate = s_ReadingData(s_ReadingData.Length - 2).Split(" "c)
                    s_lclCSVFileReadingDate = ChangeDateFormat(sReadingDate(0).ToString).Replace("'", "")
                    s_lclCSVFileReadingTime = sReadingDate(1).ToString & " " & sReadingDate(2).ToString
                End If
			End If
			If ((IsDBNull(Sequence)) = True Or (IsNumeric(Sequence) = False)) Then
                msg = objLanguage.GetResString(866)
				WriteSELLANEXLogFiles(i_JobIndex, linecount, s_lclCSVFileReadingDate, s_lclCSVFileReadingTime, s_ReadingData(Sequence - 1), j_lclJobs(i_JobIndex).JobPrameters(linecount).d_Settingvalue, msg, s_FileName)
            ElseIf Sequence = 0 And g_OPCServer = False Then
                msg = objLanguage.GetResString(866)
                Call WriteSELLANEXLogFiles(i_JobIndex, linecount, s_lclCSVFileReadingDate, s_lclCSVFileReadingTime, "", j_lclJobs(i_JobIndex).JobPrameters(linecount).d_Settingvalue, msg, s_FileName)
            Else
                ' An empty cell is logged with message 522 and nothing is saved for this
                ' parameter.
                If (s_ReadingData(Sequence - 1) = "") Then
                    msg = objLanguage.GetResString(522)
                    WriteSELLANEXLogFiles(i_JobIndex, linecount, s_lclCSVFileReadingDate, s_lclCSVFileReadingTime, s_ReadingData(Sequence - 1), j_lclJobs(i_JobIndex).JobPrameters(linecount).d_Settingvalue, msg, s_FileName)
                ElseIf ((IsNumeric(s_ReadingData(Sequence - 1)) = False) And (InStr(1, s_ReadingData(Sequence - 1), Chr(2)) = False)) Then
                    msg = objLanguage.GetResString(447)
                    WriteSELLANEXLogFiles(i_JobIndex, linecount, s_lclCSVFileReadingDate, s_lclCSVFileReadingTime, s_ReadingData(Sequence - 1), j_lclJobs(i_JobIndex).JobPrameters(linecount).d_Settingvalue, msg, s_FileName)
                Else
                    If (InStr(1, s_ReadingData(Sequence - 1), Chr(2)) > 0) Then
                        ' Drops the cell's final character, so "12.5" followed by Chr(2) becomes
                        ' "12.5", and writes the result back into the caller's array.
                        s_ReadingData(Sequence - 1) = VB.Left(s_ReadingData(Sequence - 1), Len(s_ReadingData(Sequence - 1)) - 1) 'Check for chr(2)
                    End If
                    If g_SellanexCsvFile Then
                        ' The batch number is the file name up to its first dot, so "B1042.csv"
                        ' gives "B1042". A name with no dot makes the Mid length -1, which raises
                        ' an error.
                        s_lclCSVBatchNo = Mid(s_FileName, 1, InStr(1, s_FileName, ".") - 1)
                    End If

                    ' bDumpReading is read right after this check, so what the check leaves in
                    ' b_lclDumpReading decides whether PFocus and MySQL/Telrevex/OPC readings are
                    ' saved.
                    CheckReadingInConfigLimit(i_JobIndex, linecount, s_ReadingData(Sequence - 1), s_lclCSVFileReadingDate, s_lclCSVFileReadingTime, s_FileName)
                    bDumpReading = b_lclDumpReading
                    If g_SellanexCsvFile Then
                        s_lclCSVBatchNo = Mid(s_FileName, 1, InStr(1, s_FileName, ".") - 1)
                    End If
                    If g_ExcelSCL Then
                        ' The SCL roll number is the file name up to its first dot, taken the same
                        ' way as the batch number.
                        s_lclRollNo = Mid(s_FileName, 1, InStr(1, s_FileName, ".") - 1)
                    End If
                    If g_SELLANEXLorrevel Then
                        ' The Lorrevel batch number is column 3 minus its first 12 characters, so
                        ' "LINE01-BATCH0042" gives "0042". A value of twelve or fewer characters
                        ' gives "".
                        s_lclCSVBatchNo = VB.Right(s_ReadingData(2), Len(s_ReadingData(2)) - Len(VB.Left(s_ReadingData(2), 12)))
                    End If


                    If g_MirabexMySQL Or g_Telrevex Then
                        ' For MySQL and Telrevex, the batch number is the cell at the configured
                        ' 1-based component column.
                        s_lclCSVBatchNo = s_ReadingData(gblMirabexMySQLComponentSeq - 1)
                    End If
                    If g_MirabexPFocus Then
                        If s_lclInstrumentType = "PFOCUS" Then
                            ' Left(...,0) is empty, so the batch number is the whole 222nd cell.
                            s_lclCSVBatchNo = VB.Right(s_ReadingData(221), Len(s_ReadingData(221)) - Len(VB.Left(s_ReadingData(221), 0)))
                        End If
                    End If
                    ' These are set before saving; the Telrevex/OPC branch below overwrites them
                    ' with looked-up indices.
                    i_lclParaIndex = linecount
                    i_lcljobIndex = i_JobIndex
                    If g_SellanexCommonFile And g_ExcelSCL = False And g_MirabexMySQL = False And g_Telrevex = False Then
                        ' Under Option Strict Off the cell text is compared numerically, so "0.00"
                        ' counts as zero. A zero reading is not saved. Instead d_lclReading
                        ' becomes the setting value (0 plus a setting of 5.2 gives 5.2) and is
                        ' stored as out of spec.
                        If Trim(s_ReadingData(Sequence - 1)) <> 0 Then
                            Call SaveReading(s_ReadingData(Sequence - 1), linecount, i_JobIndex, "", "")
                        Else
                            d_lclReading = CDbl(s_ReadingData(Sequence - 1)) + j_lclJobs(i_JobIndex).JobPrameters(linecount).d_Settingvalue
                            Call InsertIntoOutOfSpecReading(linecount, i_JobIndex, "", "")
                        End If
                    ElseIf g_SellanexCommonFile And g_ExcelSCL Then
                        ' Rounded to the parameter's own precision (plus one outside g_Ofm, as SaveReading
                        ' does): precision 1 saves "3.14159" as "3.14". FormatNumber
                        ' also adds group separators, so "1234.5" becomes "1,234.50".
                        Call SaveReading(FormatNumber(s_ReadingData(Sequence - 1), j_lclJobs(i_JobIndex).JobPrameters(linecount).i_PrecisionInd + IIf(g_Ofm, 0, 1)), linecount, i_JobIndex, "", "")
                    ElseIf g_MirabexPFocus Then
                        'for PFocus
                        If s_lclInstrumentType = "PFOCUS" Then
                            If Trim(s_ReadingData(Sequence - 1)) <> 0 Then
                                ' Column 171 decides which of the first two parameters is saved:
                                ' when it is zero only parameter 0 is kept, otherwise only
                                ' parameter 1. Parameters from index 2 on are always kept. Each
                                ' save also needs bDumpReading from the limit check.
                                If Trim(s_ReadingData(170)) = 0 And linecount = 0 Then
                                    If bDumpReading = True Then
                                        Call SaveReading(s_ReadingData(Sequence - 1), linecount, i_JobIndex, "", "")
                                    End If
                                ElseIf Val(Trim(s_ReadingData(170))) <> 0 And linecount = 1 Then
                                    If bDumpReading = True Then
                                        Call SaveReading(s_ReadingData(Sequence - 1), linecount, i_JobIndex, "", "")
                                    End If
                                ElseIf linecount > 1 Then
                                    If bDumpReading = True Then
                                        Call SaveReading(s_ReadingData(Sequence - 1), linecount, i_JobIndex, "", "")
                                    End If
                                End If
                            Else
                                ' Zero PFOCUS readings follow the same column-171 selection, but
                                ' go to out-of-spec storage without the bDumpReading check.
                                d_lclReading = CDbl(s_ReadingData(Sequence - 1)) + j_lclJobs(i_JobIndex).JobPrameters(linecount).d_Settingvalue
                                If Trim(s_ReadingData(170)) = 0 And linecount = 0 Then
                                    Call InsertIntoOutOfSpecReading(linecount, i_JobIndex, "", "")
                                ElseIf Val(Trim(s_ReadingData(170))) <> 0 And linecount = 1 Then
                                    Call InsertIntoOutOfSpecReading(linecount, i_JobIndex, "", "")
                                ElseIf linecount > 1 Then
                                    Call InsertIntoOutOfSpecReading(linecount, i_JobIndex, "", "")
                                End If
                            End If
                        Else
                            ' Other Mirabex instruments save any nonzero reading and send zero
                            ' readings to out-of-spec storage, without consulting bDumpReading.
                            If Trim(s_ReadingData(Sequence - 1)) <> 0 Then
                                SaveReading(s_ReadingData(Sequence - 1), linecount, i_JobIndex, "", "")
                            Else
                                d_lclReading = CDbl(s_ReadingData(Sequence - 1)) + j_lclJobs(i_JobIndex).JobPrameters(linecount).d_Settingvalue
                                Call InsertIntoOutOfSpecReading(linecount, i_JobIndex, "", "")
                            End If
                        End If
                    ElseIf g_MirabexMySQL Or g_Telrevex Or g_OPCServer Then
                        ' bDumpReading gates both the mapped save and the per-parameter save for
                        ' these sources.
                        If bDumpReading = True Then
                            ' And binds tighter than Or, so this reads (Telrevex and not vertical)
                            ' or OPC.
                            If g_Telrevex = True And g_TelrevexVertical = False Or g_OPCServer Then
                                If g_OPCServer Then
                                    ' GetParaIndex looks up the parameter named in the record: the
                                    ' first cell for OPC, the configured column for Telrevex. It
                                    ' returns "paraIndex||jobIndex", or an empty string when there
                                    ' is no mapping.
                                    ParameterIndex = GetParaIndex(s_ReadingData(0))
                                Else
                                    ParameterIndex = GetParaIndex(s_ReadingData(gblVeldalixMappedParameterCol - 1))
                                End If
                                If ParameterIndex.Length > 0 Then
                                    Dim PIndex() As String = Split(ParameterIndex, "||")
                                    ' The loop variable and job index are replaced by the
                                    ' looked-up pair. The value is therefore saved against the
                                    ' parameter the record names, not the one being iterated.
                                    linecount = PIndex(0).ToString
                                    i_JobIndex = PIndex(1).ToString
                                    i_lclParaIndex = linecount
                                    i_lcljobIndex = i_JobIndex
                                    Call SaveReading(s_ReadingData(Sequence - 1), linecount, i_JobIndex, "", "")
                                Else
                                    Dim sDtime As String = ""
                                    ' When date and time share one column, that value is used
                                    ' once; otherwise the two are joined with a space. The
                                    ' unmapped parameter is then written to the ProcessTime log
                                    ' with the part code and this timestamp.
                                    If gblMirabexMySQLDateSeq = gblMirabexMySQLTimeSeq Then
                                        sDtime = s_ReadingData(gblMirabexMySQLDateSeq - 1)
                                    Else
                                        sDtime = s_ReadingData(gblMirabexMySQLDateSeq - 1) & " " & s_ReadingData(gblMirabexMySQLTimeSeq - 1)
                                    End If
                                    WritrProcessTime(Application.StartupPath.ToString, "ProcessTime", objLanguage.Getresstring(4375) & s_lclExcelPartCode & objLanguage.Getresstring(3231) & " - " & objLanguage.Getresstring(4682) & objLanguage.Getresstring(3231) & s_ReadingData(gblVeldalixMappedParameterCol - 1) & " - " & objLanguage.Getresstring(4683) & objLanguage.Getresstring(3231) & sDtime)
                                End If

                                ' Leaves the loop after the first parameter that reaches this
                                ' point, mapped or not. So a horizontal Telrevex or OPC record
                                ' yields at most one saved reading.
                                Exit For
                            End If


                            ' MirabexMySQL and vertical Telrevex save one reading per mapped
                            ' parameter.
                            Call SaveReading(s_ReadingData(Sequence - 1), linecount, i_JobIndex, "", "")
                        End If
                    End If
                End If
            End If
		Next 
		' Clearing forces the next record to parse its own stamp on its first parameter. The batch
		' number is reset only for Sellanex CSV.
		s_lclCSVFileReadingDate = ""
		s_lclCSVFileReadingTime = ""
        If g_SellanexCsvFile Then
            s_lclCSVBatchNo = ""
        End If
		Exit Sub
		
ErrHandler: 
		' On this path the shared date, time and batch fields keep their current values.
		DisplayError(Err.Number, Err.Description,  , )
	End Sub
End Class
