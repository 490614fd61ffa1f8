' Reads one record of instrument data into a zero-based string array. Global mode flags pick the
' source: a worksheet opened through Excel automation, one row of a supplied DataView, or a
' fixed-width or tab-separated string. The largest mapped sequence number caps how many fields are
' read, though in some DataView modes the column count overrides it. The shared folder name and
' instrument type choose the cell or character positions, and the shared batch number may be set
' from the sheet as a side effect. Excel is closed and released both on success and in the error
' handler.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
    '********************************************************************************************************************
    'Objective : This Module contains the function required for data conversion and CSV files
    'Created   : Aug.2007
    '********************************************************************************************************************

	Function CSVColumnData(ByRef i_MappedSequenceNo() As Short, ByVal s_FileName As String, Optional ByVal DtView As DataView = Nothing, Optional ByVal i_RowIndex As Integer = 0, Optional ByVal s_MirabexStr As String = "") As String()
        ' objRange holds the fixed worksheet cell block, and rowcount is the last index the read
        ' loop may reach.
        Dim objRange As Object
        Dim rowcount, i, value As Short
        Dim max As Short = 0
		Dim fs As New Scripting.FileSystemObject
		Dim F As Scripting.File
		Dim s_FileDateTime As String
		Dim RowNo As Integer
		' i_FromRowNo is 1 for worksheet rows, which are 1-based. It is 0 for DataView columns and
		' the string modes.
		Dim i_FromRowNo As Integer = 0
		Dim Remaining As TimeSpan
		Dim strRpclColdata() As String

		On Error GoTo PROC_ERR
		value = 0
		rowcount = 0
		RowNo = 0
		' When none of the DataView or string flags is set, the source is a workbook. Only a fixed
		' range of its active sheet is read.
		If Not g_SELLANEXSanand And Not g_MirabexPFocus And Not g_MirabexMySQL And Not g_Telrevex And Not g_WhirlPool Then
			objExcelApp = CreateObject("Excel.Application")
            objExcelApp.DisplayAlerts = False
            objExcelApp.ScreenUpdating = False
            objExcelApp.EnableEvents = False
            objExcelApp.WorkBooks.Open(s_FileName)
            objExcelApp.Visible = False

			' The range sets rowcount to 500 rows for the SCL layout and 200 otherwise. The loop
			' still stops early at the largest mapped sequence number.
			If g_ExcelSCL Then
				objRange = objExcelApp.Range("A1:H500")
			Else
				objRange = objExcelApp.Range("A1:C200")
			End If
			rowcount = objRange.Rows.Count
			i_FromRowNo = 1
		Else
			If g_SELLANEXSanand Or g_MirabexMySQL Or g_Telrevex Or g_WhirlPool Then
				' In the DataView modes the loop walks the columns of one row, so rowcount is the
				' last column index.
				rowcount = DtView.Table.Columns.Count - 1
				i_FromRowNo = 0
			ElseIf g_MirabexPFocus Then
				rowcount = 0
				i_FromRowNo = 0
			End If
		End If
		' Finds the largest mapped sequence number. For example, {3, 7, 5} gives 7, so the
		' worksheet array is sized 0 to 7 and rows above 7 are skipped. On the last index the
		' element is compared with itself, so the loop never reads past the end.
		value = i_MappedSequenceNo(0)
		For i = 0 To UBound(i_MappedSequenceNo)
			If i = UBound(i_MappedSequenceNo) Then
				If value < i_MappedSequenceNo(i) Then value = i_MappedSequenceNo(i)
			Else
				If value < i_MappedSequenceNo(i + 1) Then value = i_MappedSequenceNo(i + 1)
			End If
		Next i

		If Not g_SELLANEXSanand And Not g_MirabexPFocus And Not g_MirabexMySQL And Not g_Telrevex And Not g_WhirlPool Then
			ReDim strRpclColdata(value)
		Else
			If g_SELLANEXSanand Or g_MirabexMySQL Or g_Telrevex Or g_WhirlPool Then
				ReDim strRpclColdata(DtView.Table.Columns.Count)
				' In non-vertical Telrevex mode, value takes the column count here and drops by
				' one below. With 10 columns, value ends at 9, so columns 0 to 9 are all copied.
				If g_Telrevex And Not g_TelrevexVertical Then
					value = DtView.Table.Columns.Count
				Else
					If g_WhirlPool Then
						value = DtView.Table.Columns.Count - 1
					End If
				End If
			ElseIf g_MirabexPFocus Then
				ReDim strRpclColdata(VB.Len(s_MirabexStr))
			End If
		End If

		If g_Telrevex And Not g_TelrevexVertical Then value = value - 1

		For i = i_FromRowNo To rowcount
			If i > value Then Exit For
			' Sheet rows are 1-based and stored at i - 1, so row 1 lands in element 0.
			If g_SellanexCsvFile Then
                If i = 6 Then
                    strRpclColdata(i - 1) = objRange.Cells(i, 2).value()
                Else
                    strRpclColdata(i - 1) = objRange.Cells(i, 3).value()
                End If
            ElseIf g_SellanexEngineCSVFile Then
                If i = 2 Then
                    ' Row 2 overwrites element 0, which row 1 filled, with the file's modification
                    ' time. It also takes the batch number from cell B2.
                    F = fs.GetFile(s_FileName)
                    s_FileDateTime = FileDateTime(F.Path)
                    strRpclColdata(0) = s_FileDateTime
                    s_lclCSVBatchNo = objRange.Cells(2, 2).value()
                    strRpclColdata(i - 1) = objRange.Cells(i, 4).value()
                Else
                    strRpclColdata(i - 1) = objRange.Cells(i, 4).value()
                End If
            ElseIf g_ExcelSCL Then
                ' In the SCL layout the folder name decides which columns hold values. Any folder
                ' other than CMM1 to CMM3 leaves the array empty.
                If UCase(s_lclFolderName) = "CMM1" Then
                    If i = 5 Then
                        strRpclColdata(i - 1) = objRange.Cells(i, 7).value()
                    ElseIf i = 1 Then
                        ' Row 1 supplies the batch number rather than a value and falls back to a
                        ' resource string when blank, so element 0 stays empty.
                        s_lclCSVBatchNo = Trim(objRange.Cells(i, 1).value())
                        s_lclCSVBatchNo = IIf(s_lclCSVBatchNo = "", objLanguage.GetResString(3985), s_lclCSVBatchNo)
                    Else
                        strRpclColdata(i - 1) = objRange.Cells(i, 6).value()
                    End If
                ElseIf UCase(s_lclFolderName) = "CMM2" Then
                    If i = 5 Or i = 8 Then
                        If i = 8 Then
                            ' Worksheet times are stored as fractions of a day, so 0.5 becomes
                            ' "12:00:00".
                            Remaining = System.TimeSpan.FromDays(objRange.Cells(i, 4).value())
                            strRpclColdata(i - 1) = Remaining.ToString
                        Else
                            strRpclColdata(i - 1) = CDate(objRange.Cells(i, 4).value())
                        End If
                    ElseIf i = 1 Then
                        s_lclCSVBatchNo = Trim(objRange.Cells(i, 1).value())
                        s_lclCSVBatchNo = IIf(s_lclCSVBatchNo = "", objLanguage.GetResString(3985), s_lclCSVBatchNo)
                    Else
                        strRpclColdata(i - 1) = objRange.Cells(i, 2).value()
                    End If
                ElseIf UCase(s_lclFolderName) = "CMM3" Then
                    ' CMM3 sheets carry no batch number, so a single space is stored instead.
                    s_lclCSVBatchNo = " "
                    If i = 2 Then
                        strRpclColdata(i - 1) = CDate(objRange.Cells(i, 1).value())
                    Else
                        strRpclColdata(i - 1) = objRange.Cells(i, 2).value()
                    End If
                End If
            ElseIf g_SELLANEXSanand Or g_MirabexMySQL Or g_Telrevex Or g_WhirlPool Then
                ' Strips a trailing unit. In "12.5 CM3/MN" the unit starts at position 6, so Left
                ' keeps 4 characters, "12.5", which also drops the separating space.
                If DtView(i_RowIndex).Item(i).ToString.IndexOf("CM3/MN") <> -1 Then
                    strRpclColdata(i) = VB.Left(DtView(i_RowIndex).Item(i).ToString, InStr(DtView(i_RowIndex).Item(i).ToString, "CM3/MN") - 2)
                Else
                    strRpclColdata(i) = DtView(i_RowIndex).Item(i).ToString
                End If

            ElseIf g_MirabexPFocus Then
                ' These strings are fixed-width. Only set character positions are read, and each
                ' is stored at its position minus one. The first PFOCUS field is divided by 100.
                If s_lclInstrumentType = "PFOCUS" Then
                    For RowNo = 0 To s_MirabexStr.Length - 1
                        If RowNo = 141 Then
                            strRpclColdata(RowNo - 1) = Val(Mid(s_MirabexStr, RowNo, 6)) / 100
                        ElseIf RowNo = 171 Then
                            strRpclColdata(RowNo - 1) = Mid(s_MirabexStr, RowNo - 1, 5)
                        ElseIf RowNo = 177 Then
                            strRpclColdata(RowNo - 1) = Mid(s_MirabexStr, RowNo, 19)
                        ElseIf RowNo = 222 Then
                            strRpclColdata(RowNo - 1) = Mid(s_MirabexStr, RowNo, 19)
                        End If
                    Next
                ElseIf s_lclInstrumentType = "PFCMAC" Then
                    For RowNo = 0 To s_MirabexStr.Length - 1
                        If RowNo = 181 Then
                            strRpclColdata(RowNo - 1) = Val(Mid(s_MirabexStr, RowNo, 7))
                        ElseIf RowNo = 191 Then
                            strRpclColdata(RowNo - 1) = Mid(s_MirabexStr, RowNo - 1, 7)
                        ElseIf RowNo = VB.Len(s_MirabexStr) - 20 Then
                            ' The last PFCMAC field is the final 21 characters of the string.
                            strRpclColdata(RowNo - 1) = Mid(s_MirabexStr, RowNo, 21)
                        End If
                    Next
                Else
                    ' Other instrument types are tab-separated and replace the array wholesale, so
                    ' its size follows the field count.
                    strRpclColdata = Split(s_MirabexStr, vbTab)
                End If
            End If
        Next i
        ' Closes the workbook without saving, quits Excel and releases the COM object so the Excel
        ' process does not linger.
        If Not g_SELLANEXSanand And Not g_MirabexPFocus And Not g_MirabexMySQL And Not g_Telrevex And Not g_WhirlPool Then
			objExcelApp.ActiveWorkbook.Close(0)
			objExcelApp.Quit()
			If System.Runtime.InteropServices.Marshal.IsComObject(objExcelApp) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objExcelApp)
			objExcelApp = Nothing
		End If

		CSVColumnData = VB6.CopyArray(strRpclColdata)

		Exit Function
' On any error the message is shown, Excel is shut down if it was started, and the function
' returns Nothing because no result was assigned.
PROC_ERR: 
		'*** Generic Procedure Error Handler

		DisplayError(Err.Number, Err.Description, "", "")
		If Not g_SELLANEXSanand And Not g_MirabexPFocus And Not g_MirabexMySQL And Not g_Telrevex And Not g_WhirlPool Then
			If Not objExcelApp Is Nothing Then
				If Not objExcelApp.ActiveWorkbook Is Nothing Then objExcelApp.ActiveWorkbook.Close(0)
				objExcelApp.Quit()
				If System.Runtime.InteropServices.Marshal.IsComObject(objExcelApp) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objExcelApp)
				objExcelApp = Nothing
			End If
		End If
	End Function
	
End Class
