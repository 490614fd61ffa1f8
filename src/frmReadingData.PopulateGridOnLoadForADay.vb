' Builds today's lists of all, scanned and unscanned file names for each share folder in
' s_lclShareFolderPath and shows them in one DataGridView per tab of SSTFileStatus. The first loop
' fills three form-level arrays of structures, indexed in step with s_lclShareFolderPath. The
' second loop reads those arrays back into the grids, so every array must be filled before any
' grid work starts. Tab 0 and grid 0 must already exist; later tabs and grids are created here.
' Option Strict Off lets Double column widths and Object cell values convert implicitly.
Option Strict Off
Option Explicit On

Imports System.Math
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form
    Private Sub PopulateGridOnLoadForADay()
        Dim i_cntFld As Integer
        Dim rsPopulateD As DataSet
        Dim i_lclIntCtr2 As Int16
        Dim i_lclIntCtr3 As Int16
        Dim S_ShareFoldName As String
        Dim S_Qry As String
        Dim i_intcntStatus As Int16
        Dim i_lclIntcntStatuscol As Int16
        ' Any runtime error from here on jumps to the handler at the end of the method.
        i_cntFld = 0
        Err.Clear()
        On Error GoTo PopulateGridOnLoadForADay_err
        ' Pass one runs a query per share folder, and each folder's results go into the array slot
        ' with the same index.
        For i_intcntStatus = 0 To s_lclShareFolderPath.Length - 1
            ReDim Preserve s_AllFstArrayFile(i_intcntStatus)
            ReDim Preserve s_ScanFstArrayFile(i_intcntStatus)
            ReDim Preserve s_UnscanFstArrayFile(i_intcntStatus)
            ' Preserving down to bound 0 leaves each inner list with a single slot, and slot 0
            ' keeps whatever it held. A new outer element gets one empty slot, which the row loop
            ' below treats as "nothing stored yet".
            ReDim Preserve s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile(0)
            ReDim Preserve s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile(0)
            ReDim Preserve s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile(0)
            ' Keeps the text after the first backslash found from position 3 on. For example,
            ' "\\server\share" has that backslash at 9 and length 14, so Right(…, 5) gives
            ' "share".
            S_ShareFoldName = Microsoft.VisualBasic.Right(s_lclShareFolderPath(i_intcntStatus), Len(s_lclShareFolderPath(i_intcntStatus)) - InStr(3, s_lclShareFolderPath(i_intcntStatus), "\"))
            ' Single quotes are doubled so that names containing a quote still form valid SQL
            ' literals. Rows are limited to today's date and ordered by FileTime, oldest first.
            S_Qry = "Select AllFile,ScanFile,UnscanFile from ScanUnscanFile where ShareFolderName='" & Replace(S_ShareFoldName, "'", "''") & "' and FileDate=" & ChangeDateFormat(System.DateTime.Now.Date) & ""
            ' The station value is g_StationplusUser when g_WindowsUser is set and the local host
            ' name otherwise.
            S_Qry = S_Qry & " and StationNo='" & Replace(CStr(IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName)), "'", "''") & "' order by FileTime"
            rsPopulateD = DataSetReturn(S_Qry)
            If rsPopulateD.Tables(0).Rows.Count > 0 Then
                ReDim Preserve s_AllFstArrayFile(i_intcntStatus)
                ReDim Preserve s_ScanFstArrayFile(i_intcntStatus)
                ReDim Preserve s_UnscanFstArrayFile(i_intcntStatus)
            End If
            ' Each row adds its AllFile, ScanFile and UnscanFile values to the three lists of this
            ' folder.
            For i_cntFld = 0 To rsPopulateD.Tables(0).Rows.Count - 1
                ' A single empty slot is overwritten instead of appended to. The AllFile list
                ' otherwise grows by one slot per row, even when the value is empty.
                If UBound(s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile) = 0 And s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile(0).s_AllFile = "" Then
                    i_lclIntCtr2 = UBound(s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile)
                    s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile(i_lclIntCtr2).s_AllFile = rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("AllFile").ToString
                Else
                    i_lclIntCtr2 = UBound(s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile) + 1
                    ReDim Preserve s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile(i_lclIntCtr2)
                    s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile(i_lclIntCtr2).s_AllFile = rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("AllFile").ToString
                End If
                i_lclIntCtr2 = 0
                If UBound(s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile) = 0 And s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile(0).s_ScanFile = "" Then
                    i_lclIntCtr2 = UBound(s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile)
                    s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile(i_lclIntCtr2).s_ScanFile = rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("ScanFile").ToString
                Else
                    ' Unlike AllFile, scanned and unscanned names are appended only when they are
                    ' non-empty. These lists can therefore end up shorter than the AllFile list.
                    i_lclIntCtr2 = UBound(s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile) + 1
                    If rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("ScanFile").ToString <> "" Then
                        ReDim Preserve s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile(i_lclIntCtr2)
                        s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile(i_lclIntCtr2).s_ScanFile = rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("ScanFile").ToString
                    End If
                End If

                i_lclIntCtr2 = 0
                If UBound(s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile) = 0 And s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile(0).s_UnscanFile = "" Then
                    i_lclIntCtr2 = UBound(s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile)
                    s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile(i_lclIntCtr2).s_UnscanFile = rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("UnScanFile").ToString
                Else
                    i_lclIntCtr2 = UBound(s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile) + 1
                    If rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("UnScanFile").ToString <> "" Then
                        ReDim Preserve s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile(i_lclIntCtr2)
                        s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile(i_lclIntCtr2).s_UnscanFile = rsPopulateD.Tables(0).Rows.Item(i_cntFld).Item("UnScanFile").ToString
                    End If
                End If
                i_lclIntCtr2 = 0

            Next
        Next
        ' Tabs and grids are built only when there are no more tabs than share folders; otherwise
        ' nothing is shown or changed.
        If SSTFileStatus.TabPages.Count > s_lclShareFolderPath.Length Then
        Else
            For i_intcntStatus = 0 To s_lclShareFolderPath.Length - 1
                i_lclSSTabIndex = i_intcntStatus
                S_ShareFoldName = Microsoft.VisualBasic.Right(s_lclShareFolderPath(i_intcntStatus), Len(s_lclShareFolderPath(i_intcntStatus)) - InStr(3, s_lclShareFolderPath(i_intcntStatus), "\"))
                If i_intcntStatus > 0 Then
                    ' Every folder after the first gets a new grid on a new tab. ColAssign adds
                    ' the AFile, SFile and USFile columns only while the grid is still empty.
                    DgvFileStatus(i_intcntStatus) = New DataGridView
                    SSTFileStatus.TabPages.Add(CStr(i_intcntStatus))
                    SSTFileStatus.SelectedIndex = i_intcntStatus
                    SSTFileStatus.TabPages.Item(i_intcntStatus).Text = S_ShareFoldName
                    DgvFileStatus(i_intcntStatus).Visible = True
                    DgvFileStatus(i_intcntStatus).Left = (Microsoft.VisualBasic.Compatibility.VB6.Support.TwipsToPixelsX(180) - 6)
                    DgvFileStatus(i_intcntStatus).Top = 10
                    DgvFileStatus(i_intcntStatus).Width = SSTFileStatus.Width
                    SSTFileStatus.TabPages.Item(i_intcntStatus).Controls.Add(DgvFileStatus(i_intcntStatus))
                    If DgvFileStatus(i_intcntStatus).Rows.Count = 0 And DgvFileStatus(i_intcntStatus).Columns.Count = 0 Then
                        ColAssign(DgvFileStatus(i_intcntStatus))
                    End If
                Else
                    SSTFileStatus.TabPages.Item(i_intcntStatus).Text = S_ShareFoldName
                    ' The existing first grid is widened only when it is more than 50 pixels
                    ' narrower than the tab control. For a width of 650, the grid becomes 630 and
                    ' each column gets (630-20)/3 = 203.33, stored as 203.
                    If DgvFileStatus(i_intcntStatus).Width >= (SSTFileStatus.Width - 50) Then
                    Else
                        DgvFileStatus(i_intcntStatus).Width = (SSTFileStatus.Width - 20)
                        DgvFileStatus(i_intcntStatus).Columns(0).Width = (DgvFileStatus(i_intcntStatus).Width - 20) / 3
                        DgvFileStatus(i_intcntStatus).Columns(1).Width = (DgvFileStatus(i_intcntStatus).Width - 20) / 3
                        DgvFileStatus(i_intcntStatus).Columns(2).Width = (DgvFileStatus(i_intcntStatus).Width - 20) / 3
                    End If
                End If
                i_lclIntCtr3 = 0
                ' The AllFile list is walked from its last slot down, so the newest FileTime lands
                ' in row 0. This loop also creates all the rows that the other two columns fill.
                i_lclIntCtr2 = UBound(s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile)
                For i_lclIntcntStatuscol = i_lclIntCtr2 To 0 Step -1
                    DgvFileStatus(i_intcntStatus).Rows.Add()
                    DgvFileStatus(i_intcntStatus).Rows.Item(i_lclIntCtr3).Cells.Item("AFile").Value = (s_AllFstArrayFile(i_intcntStatus).s_AllTwoArrayFile(i_lclIntcntStatuscol).s_AllFile)
                    i_lclIntCtr3 += 1
                Next
                If DgvFileStatus(i_intcntStatus).Rows.Item(0).Cells.Item("AFile").Value <> "" Then
                    ' The header shows the slot count, which is UBound + 1. A list with bounds 0
                    ' to 2 shows " - 3". If row 0 is empty, it shows " - 0" instead.
                    DgvFileStatus(i_intcntStatus).Columns.Item("AFile").HeaderText = objLanguage.GetResString(3978) & " - " & i_lclIntCtr2 + 1
                Else
                    DgvFileStatus(i_intcntStatus).Columns.Item("AFile").HeaderText = objLanguage.GetResString(3978) & " - " & CStr(0)
                End If

                i_lclIntCtr3 = 0
                i_lclIntCtr2 = UBound(s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile)

                ' Scanned names fill rows from the top, newest first. This relies on rows already
                ' added by the AllFile loop; an index past the last row raises an error that goes
                ' to the handler.
                For i_lclIntcntStatuscol = i_lclIntCtr2 To 0 Step -1
                    DgvFileStatus(i_intcntStatus).Rows.Item(i_lclIntCtr3).Cells.Item("SFile").Value = (s_ScanFstArrayFile(i_intcntStatus).s_ScanTwoArrayFile(i_lclIntcntStatuscol).s_ScanFile)
                    i_lclIntCtr3 += 1
                Next
                If DgvFileStatus(i_intcntStatus).Rows.Item(0).Cells.Item("SFile").Value <> "" Then
                    DgvFileStatus(i_intcntStatus).Columns.Item("SFile").HeaderText = objLanguage.GetResString(3980) & " - " & i_lclIntCtr2 + 1
                Else
                    DgvFileStatus(i_intcntStatus).Columns.Item("SFile").HeaderText = objLanguage.GetResString(3980) & " - " & CStr(0)
                End If
                i_lclIntCtr3 = 0
                i_lclIntCtr2 = UBound(s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile)
                ' Unscanned names are written into the same existing rows in the same reversed
                ' order.
                For i_lclIntcntStatuscol = i_lclIntCtr2 To 0 Step -1
                    DgvFileStatus(i_intcntStatus).Rows.Item(i_lclIntCtr3).Cells.Item("USFile").Value = (s_UnscanFstArrayFile(i_intcntStatus).s_UnscanTwoArrayFile(i_lclIntcntStatuscol).s_UnscanFile)
                    i_lclIntCtr3 += 1
                Next
                If DgvFileStatus(i_intcntStatus).Rows.Item(0).Cells.Item("USFile").Value <> "" Then
                    DgvFileStatus(i_intcntStatus).Columns.Item("USFile").HeaderText = objLanguage.GetResString(3982) & " - " & i_lclIntCtr2 + 1
                Else
                    DgvFileStatus(i_intcntStatus).Columns.Item("USFile").HeaderText = objLanguage.GetResString(3982) & " - " & CStr(0)
                End If
                ' When row 0 has no AFile value (no file today), that empty row is removed.
                If DgvFileStatus(i_intcntStatus).Rows.Item(0).Cells.Item("AFile").Value = "" Then
                    DgvFileStatus(i_intcntStatus).Rows.Remove(DgvFileStatus(i_intcntStatus).Rows.Item(0))
                End If
            Next
        End If

        ' Leaving here keeps the normal path from running into the error handler below.
        Exit Sub

PopulateGridOnLoadForADay_err:
        ' Reports the error number and text through DisplayError together with a routine label,
        ' then the method ends.
        DisplayError(Err.Number, Err.Description, "frmFileStatus.PopulateGridOnLoadForADay", "WholeLine")
    End Sub
End Class
