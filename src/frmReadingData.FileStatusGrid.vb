Option Strict Off
Option Explicit On

Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Appends s_FileName to the current tab's full file list, then rebuilds that tab's grid: every
	''' row is cleared and re-added, and the scanned and unscanned columns are then refilled by
	''' calling ScannedFile and UnScannedFile with no name, which only redraws them. The i_FileCnt
	''' argument is overwritten before it is read and serves only as a working counter.
	''' </summary>
	Private Sub AllScannedFile(ByVal s_FileName As String, ByVal i_FileCnt As Short)
		'' variable   | type        | description          | inp/out |
		''-----------------------------------------------------------------------
		''i_lclSSTabIndex|short        | local SSTab index    | input   |
		''-----------------------------------------------------------------------
		
		On Error GoTo AllFileErr
		Dim i_lclRowIndex As Short
		Dim i_lclColIndex As Short
		
        ' The list for the tab chosen by i_lclSSTabIndex counts as empty when it holds a single
        ' element whose name is "". The first name fills that slot instead of growing the array,
        ' so adding A and then B gives UBound 0 and then 1.
        With s_AllFstArrayFile(i_lclSSTabIndex)
            If UBound(.s_AllTwoArrayFile) = 0 And .s_AllTwoArrayFile(0).s_AllFile = "" Then
                i_FileCnt = UBound(.s_AllTwoArrayFile)
                .s_AllTwoArrayFile(i_FileCnt).s_AllFile = s_FileName
            Else
                i_FileCnt = UBound(.s_AllTwoArrayFile) + 1
                ' ReDim Preserve keeps the earlier names while adding one slot at the end.
                ReDim Preserve .s_AllTwoArrayFile(i_FileCnt)
                .s_AllTwoArrayFile(i_FileCnt).s_AllFile = s_FileName
            End If
            i_FileCnt = 0
            ' From here i_FileCnt holds the highest index, and the row loop below starts from it.
            i_FileCnt = UBound(.s_AllTwoArrayFile)
        End With

        ' Clearing the rows also removes the SFile and USFile values, which is why both columns
        ' are redrawn at the end.
        DgvFileStatus(i_lclSSTabIndex).Rows.Clear()
        ' Walking from the highest index down puts the newest name in the top row, so names A, B
        ' and C at indexes 0 to 2 appear as C, B, A.
        For i_lclRowIndex = i_FileCnt To 0 Step -1
            With DgvFileStatus(i_lclSSTabIndex)
                ' Rows.Add gives the added row's index; RowCount - 1 would be the grid's new-row line.
                i_lclColIndex = .Rows.Add()
                DgvFileStatus(i_lclSSTabIndex).Rows(i_lclColIndex).Cells("AFile").Value = s_AllFstArrayFile(i_lclSSTabIndex).s_AllTwoArrayFile(i_lclRowIndex).s_AllFile
            End With
        Next

        ' These calls must run after the rows are added, because they write into existing rows by
        ' index.
        Call ScannedFile("")
        Call UnScannedFile("")
        Exit Sub
		
AllFileErr: 
        ' Any runtime error in the body jumps here and is reported through DisplayError, and the
        ' scanned and unscanned columns are not redrawn.
        DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
	''' <summary>
	''' Adds s_FileName to the current tab's scanned list when the name is not empty, then writes
	''' the whole list into the SFile column, newest first. Calling it with no name only redraws the
	''' column.
	''' </summary>
	Private Sub ScannedFile(Optional ByVal s_FileName As String = "")
		'' variable   | type        | description          | inp/out |
		''-----------------------------------------------------------------------
		''i_lclSSTabIndex |short       | local SSTab index    | input   |
		''-----------------------------------------------------------------------
		
		On Error GoTo ScanFileErr
		Dim i_FileCnt As Short
		Dim i_lclCnt As Short
		Dim i_lclRowIndex As Short
		
		i_FileCnt = 0
		i_lclCnt = 0
		i_lclRowIndex = 0
		
		If s_FileName <> "" Then
            With s_ScanFstArrayFile(i_lclSSTabIndex)
                ' The same empty-slot rule as for the full list applies: a lone "" entry is
                ' replaced rather than followed.
                If UBound(.s_ScanTwoArrayFile) = 0 And .s_ScanTwoArrayFile(0).s_ScanFile = "" Then
                    i_FileCnt = UBound(.s_ScanTwoArrayFile)
                    .s_ScanTwoArrayFile(i_FileCnt).s_ScanFile = s_FileName
                Else
                    i_FileCnt = UBound(.s_ScanTwoArrayFile) + 1
                    ReDim Preserve .s_ScanTwoArrayFile(i_FileCnt)
                    .s_ScanTwoArrayFile(i_FileCnt).s_ScanFile = s_FileName
                End If
            End With
		End If
		
        With s_ScanFstArrayFile(i_lclSSTabIndex)
            i_FileCnt = 0
            i_FileCnt = UBound(.s_ScanTwoArrayFile)
            ' Rows are addressed from 0 upward while the list is read from its end, so row 0
            ' always gets the most recent scanned name. The rows must already exist, since
            ' AllScannedFile is what creates them.
            For i_lclCnt = i_FileCnt To 0 Step -1
                DgvFileStatus(i_lclSSTabIndex).Rows(i_lclRowIndex).Cells("SFile").Value = .s_ScanTwoArrayFile(i_lclCnt).s_ScanFile
                i_lclRowIndex = i_lclRowIndex + 1
            Next
        End With
        Exit Sub
		
ScanFileErr: 
        DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
	''' <summary>
	''' Mirrors ScannedFile for the unscanned list and the USFile column, with the same empty-slot
	''' rule and the same newest-first order.
	''' </summary>
	Private Sub UnScannedFile(Optional ByVal s_FileName As String = "")
		'' variable   | type        | description          | inp/out |
		''-----------------------------------------------------------------------
		''i_lclSSTabIndex     |short  | local SSTab index    | input   |
		''-----------------------------------------------------------------------
		
		On Error GoTo UnScanFileErr
		Dim i_FileCnt As Short
		Dim i_lclCnt As Short
		Dim i_lclRowIndex As Short
		
		i_FileCnt = 0
		i_lclCnt = 0
		i_lclRowIndex = 0
		
		If s_FileName <> "" Then
            With s_UnscanFstArrayFile(i_lclSSTabIndex)
                If UBound(.s_UnscanTwoArrayFile) = 0 And .s_UnscanTwoArrayFile(0).s_UnscanFile = "" Then
                    i_FileCnt = UBound(.s_UnscanTwoArrayFile)
                    .s_UnscanTwoArrayFile(i_FileCnt).s_UnscanFile = s_FileName
                Else
                    i_FileCnt = UBound(.s_UnscanTwoArrayFile) + 1
                    ReDim Preserve .s_UnscanTwoArrayFile(i_FileCnt)
                    .s_UnscanTwoArrayFile(i_FileCnt).s_UnscanFile = s_FileName
                End If
            End With
		End If
		
        With s_UnscanFstArrayFile(i_lclSSTabIndex)
            i_FileCnt = 0
            i_FileCnt = UBound(.s_UnscanTwoArrayFile)
            ' An empty list still writes its lone "" entry into row 0.
            For i_lclCnt = i_FileCnt To 0 Step -1
                DgvFileStatus(i_lclSSTabIndex).Rows(i_lclRowIndex).Cells("USFile").Value = .s_UnscanTwoArrayFile(i_lclCnt).s_UnscanFile
                i_lclRowIndex = i_lclRowIndex + 1
            Next
        End With
        Exit Sub

UnScanFileErr: 
        DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
	''' <summary>
	''' Counts the full, scanned and unscanned lists for the current tab and appends each count to
	''' the header of columns 0, 1 and 2 in that order.
	''' </summary>
	Private Sub ScannedFileCount()
		On Error GoTo ScanFileCountErr
		Dim i_TotalFileCnt As Short
		Dim i_ScanFileCnt As Short
		Dim i_UnScanFileCnt As Short
		
		i_TotalFileCnt = 0
		i_ScanFileCnt = 0
		i_UnScanFileCnt = 0
		
        With s_AllFstArrayFile(i_lclSSTabIndex)
            ' A lone "" entry counts as zero, because UBound is 0 in that case.
            If UBound(.s_AllTwoArrayFile) = 0 And .s_AllTwoArrayFile(0).s_AllFile = "" Then
                i_TotalFileCnt = UBound(.s_AllTwoArrayFile)
            Else
                ' And binds tighter than Or, so this test reads as one filled entry or more than
                ' one entry. Either way the count is UBound plus one, so UBound 2 gives 3.
                If UBound(.s_AllTwoArrayFile) = 0 And .s_AllTwoArrayFile(0).s_AllFile <> "" Or UBound(.s_AllTwoArrayFile) > 0 Then
                    i_TotalFileCnt = UBound(.s_AllTwoArrayFile) + 1
                End If
            End If
        End With
		
        With s_ScanFstArrayFile(i_lclSSTabIndex)
            If UBound(.s_ScanTwoArrayFile) = 0 And .s_ScanTwoArrayFile(0).s_ScanFile = "" Then
                i_ScanFileCnt = UBound(.s_ScanTwoArrayFile)
            Else
                If UBound(.s_ScanTwoArrayFile) = 0 And .s_ScanTwoArrayFile(0).s_ScanFile <> "" Or UBound(.s_ScanTwoArrayFile) > 0 Then
                    i_ScanFileCnt = UBound(.s_ScanTwoArrayFile) + 1
                End If
            End If
        End With
		
        With s_UnscanFstArrayFile(i_lclSSTabIndex)
            If UBound(.s_UnscanTwoArrayFile) = 0 And .s_UnscanTwoArrayFile(0).s_UnscanFile = "" Then
                i_UnScanFileCnt = UBound(.s_UnscanTwoArrayFile)
            Else
                If UBound(.s_UnscanTwoArrayFile) = 0 And .s_UnscanTwoArrayFile(0).s_UnscanFile <> "" Or UBound(.s_UnscanTwoArrayFile) > 0 Then
                    i_UnScanFileCnt = UBound(.s_UnscanTwoArrayFile) + 1
                End If
            End If
        End With
		
		' Each header shows the resource string from objLanguage, then " - ", then the count.
		DgvFileStatus(i_lclSSTabIndex).Columns(0).HeaderText = objLanguage.GetResString(3978) & " - " & i_TotalFileCnt
		DgvFileStatus(i_lclSSTabIndex).Columns(1).HeaderText = objLanguage.GetResString(3980) & " - " & i_ScanFileCnt
		DgvFileStatus(i_lclSSTabIndex).Columns(2).HeaderText = objLanguage.GetResString(3982) & " - " & i_UnScanFileCnt
		Exit Sub
		
ScanFileCountErr: 
        DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
    ''' <summary>
    ''' Cancelling every edit request keeps the status cells read-only.
    ''' </summary>
    Private Sub grdFileStatus_RequestEditEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_RequestEditEvent) Handles grdFileStatus.RequestEditEvent
		Dim Index As Short = grdFileStatus.GetIndex(eventSender)
		
		On Error GoTo DGVRequestEditErr
		eventArgs.bCancel = True
		Exit Sub
		
DGVRequestEditErr: 
        DisplayError(Err.Number, Err.Description, "", "")
	End Sub
	
    Private Sub grdFileStatus_ColDividerDblClick(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_ColDividerDblClickEvent) Handles grdFileStatus.ColDividerDblClick
		Dim Index As Short = grdFileStatus.GetIndex(eventSender)
		
		On Error GoTo DGVColDviderDblClickErr
		' Lets the grid's own handling of a divider double-click go ahead.
		eventArgs.bDoDefault = True
		Exit Sub
		
DGVColDviderDblClickErr:
        DisplayError(Err.Number, Err.Description, "", "")

    End Sub

    Private Sub grdFileStatus_ColHeaderBeginDrag(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_ColHeaderBeginDragEvent) Handles grdFileStatus.ColHeaderBeginDrag
        Dim Index As Short = grdFileStatus.GetIndex(eventSender)

        On Error GoTo DGVColHeaderBeginDragErr
        ' Cancelling stops the user from dragging columns into a new order, so the fixed positions
        ' 0, 1 and 2 used for the header counts stay in place.
        eventArgs.bCancel = True
        Exit Sub

DGVColHeaderBeginDragErr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    Private Sub grdFileStatus_ColHeaderClick(ByVal eventSender As System.Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_ColHeaderClickEvent) Handles grdFileStatus.ColHeaderClick
        Dim Index As Short = grdFileStatus.GetIndex(eventSender)

        On Error GoTo DGVColHeaderClickErr
        ' Setting bDoDefault to False stops the grid's default header-click handling from running.
        eventArgs.bDoDefault = False
        Exit Sub

DGVColHeaderClickErr:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
	Private Sub grdFileStatus_StartColWidthChange(ByVal eventSender As Object, ByVal eventArgs As AxiGrid210_75B4A91C.__iGrid_StartColWidthChangeEvent) Handles grdFileStatus.StartColWidthChange
		Dim Index As Short = grdFileStatus.GetIndex(eventSender)
		
		On Error GoTo DGVStartColWidthChangeErr
		' Cancelling stops users from resizing the column widths.
		eventArgs.bCancel = True
		Exit Sub
		
DGVStartColWidthChangeErr:
        DisplayError(Err.Number, Err.Description, "", "")
	End Sub

End Class
