' Stand-in for the ActiveX grid control AxiGrid210_75B4A91C.AxiGrid (its AxHost wrapper, the
' __iGrid_* event types) and the enums of its type library iGrid210_75B4A91C. It is a
' DataGridView: rows and columns are 1-based, a column is named by its index or its key, and the
' grid events the program handles are raised from the DataGridView's own events.

Imports System.ComponentModel

Namespace iGrid210_75B4A91C

    Public Enum EHdrTextAlignFlags
        iTxtAlignLeft = 0
        alignLeft = 0
    End Enum

    Public Enum ECellTypes
        iCTCheckBox = 1
    End Enum

    <Flags()> Public Enum ETextFormatFlags
        igTextCenter = 1
    End Enum

End Namespace

Namespace AxiGrid210_75B4A91C

    ''' <summary>
    ''' The cell properties that some callers use as parameterized properties. They sit in a base
    ''' class so that AxiGrid can also offer them as get_/set_ methods, which a property of the same
    ''' class would clash with.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class AxiGridBase
        Inherits DataGridView

        Public Property CellValue(ByVal lRow As Integer, ByVal vCol As Object) As Object
            Get
                Return CellAt(lRow, vCol).Value
            End Get
            Set(ByVal value As Object)
                CellAt(lRow, vCol).Value = value
            End Set
        End Property

        ''' <summary>An OLE colour, as ColorTranslator.ToOle gives it.</summary>
        Public WriteOnly Property CellBackColor(ByVal lRow As Integer, ByVal vCol As Object) As UInteger
            Set(ByVal value As UInteger)
                CellAt(lRow, vCol).Style.BackColor = ColorTranslator.FromOle(BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public WriteOnly Property CellSelected(ByVal lRow As Integer, ByVal vCol As Object) As Boolean
            Set(ByVal value As Boolean)
                CellAt(lRow, vCol).Selected = value
            End Set
        End Property

        ''' <summary>A String is a column key (case is ignored), a number a 1-based column index.</summary>
        Protected Function ColumnOf(ByVal vCol As Object) As DataGridViewColumn
            If TypeOf vCol Is String Then
                For Each c As DataGridViewColumn In Columns
                    If String.Equals(c.Name, CStr(vCol), StringComparison.OrdinalIgnoreCase) Then Return c
                Next
            ElseIf CInt(vCol) >= 1 And CInt(vCol) <= Columns.Count Then
                Return Columns(CInt(vCol) - 1)
            End If
            Throw New ArgumentException("Column " & CStr(vCol) & " does not exist.")
        End Function

        Protected Function CellAt(ByVal lRow As Integer, ByVal vCol As Object) As DataGridViewCell
            If lRow < 1 Or lRow > Rows.Count Then Throw New ArgumentOutOfRangeException("lRow", "Row " & lRow & " does not exist.")
            Return Rows(lRow - 1).Cells(ColumnOf(vCol).Index)
        End Function
    End Class

    Public Class AxiGrid
        Inherits AxiGridBase

        ' Every event AxiGridArray forwards is declared. The grid raises those the forms handle:
        ' RequestEditEvent, AfterCommitEdit, ColHeaderClick, ColHeaderBeginDrag,
        ' StartColWidthChange, ColDividerDblClick, MouseMoveEvent and KeyDownEvent.
        Public Event AfterCommitEdit As __iGrid_AfterCommitEditEventHandler
        Public Event BeforeCommitEdit As __iGrid_BeforeCommitEditEventHandler
        Public Event CancelEditEvent As __iGrid_CancelEditEventHandler
        Public Event CellSelectionChange As __iGrid_CellSelectionChangeEventHandler
        Public Event ColDividerDblClick As __iGrid_ColDividerDblClickEventHandler
        Public Event ColHeaderBeginDrag As __iGrid_ColHeaderBeginDragEventHandler
        Public Event ColHeaderClick As __iGrid_ColHeaderClickEventHandler
        Public Event ColHeaderDblClick As __iGrid_ColHeaderDblClickEventHandler
        Public Event ColHeaderEndDrag As __iGrid_ColHeaderEndDragEventHandler
        Public Event ColWidthChanging As __iGrid_ColWidthChangingEventHandler
        Public Event ColWidthChanged As __iGrid_ColWidthChangedEventHandler
        Public Event CurCellChange As __iGrid_CurCellChangeEventHandler
        Public Event CustomDrawCell As __iGrid_CustomDrawCellEventHandler
        Public Event CustomDrawCellGetSize As __iGrid_CustomDrawCellGetSizeEventHandler
        Public Event DblClick As __iGrid_DblClickEventHandler
        Public Event HeaderRightClick As __iGrid_HeaderRightClickEventHandler
        Public Event KeyDownEvent As __iGrid_KeyDownEventHandler
        Public Event KeyPressEvent As __iGrid_KeyPressEventHandler
        Public Event KeyUpEvent As __iGrid_KeyUpEventHandler
        Public Event MouseDownEvent As __iGrid_MouseDownEventHandler
        Public Event MouseMoveEvent As __iGrid_MouseMoveEventHandler
        Public Event MouseUpEvent As __iGrid_MouseUpEventHandler
        Public Event RequestEditEvent As __iGrid_RequestEditEventHandler
        Public Event RequestRow As __iGrid_RequestRowEventHandler
        Public Event RequestRowData As __iGrid_RequestRowDataEventHandler
        Public Event StartColWidthChange As __iGrid_StartColWidthChangeEventHandler
        Public Event TextEditChange As __iGrid_TextEditChangeEventHandler
        Public Event TextEditKeyDown As __iGrid_TextEditKeyDownEventHandler
        Public Event TextEditKeyPress As __iGrid_TextEditKeyPressEventHandler
        Public Event TextEditKeyUp As __iGrid_TextEditKeyUpEventHandler

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowHeadersVisible = False
            ShowCellToolTips = False
            BackgroundColor = SystemColors.Window
        End Sub

        ''' <summary>The saved state of the ActiveX control; kept but not used.</summary>
        <Browsable(False)> Public Property OcxState As AxHost.State

        Public Property DefaultRowHeight As Integer
            Get
                Return RowTemplate.Height
            End Get
            Set(ByVal value As Integer)
                RowTemplate.Height = value
            End Set
        End Property

        Public Property HeaderFlat As Boolean
            Get
                Return Not EnableHeadersVisualStyles
            End Get
            Set(ByVal value As Boolean)
                EnableHeadersVisualStyles = Not value
                ColumnHeadersBorderStyle = If(value, DataGridViewHeaderBorderStyle.Single, DataGridViewHeaderBorderStyle.Raised)
            End Set
        End Property

        Public Property Editable As Boolean
            Get
                Return Not [ReadOnly]
            End Get
            Set(ByVal value As Boolean)
                [ReadOnly] = Not value
            End Set
        End Property

        Public ReadOnly Property ColCount As Integer
            Get
                Return Columns.Count
            End Get
        End Property

        ''' <summary>1-based row of the current cell, 0 when there is none.</summary>
        Public ReadOnly Property CurRow As Integer
            Get
                Return If(CurrentCell Is Nothing, 0, CurrentCell.RowIndex + 1)
            End Get
        End Property

        Public Sub AddCol()
            Dim c As New DataGridViewTextBoxColumn()
            c.SortMode = DataGridViewColumnSortMode.Programmatic
            Columns.Add(c)
        End Sub

        Public Sub AddRow()
            Rows.Add()
        End Sub

        ''' <summary>Removes all rows, and the columns too when bRemoveCols is True.</summary>
        Public Sub Clear(Optional ByVal bRemoveCols As Boolean = False)
            Rows.Clear()
            If bRemoveCols Then Columns.Clear()
        End Sub

        Public Sub set_ColKey(ByVal vCol As Object, ByVal sKey As String)
            ColumnOf(vCol).Name = sKey
        End Sub

        Public Function get_ColHeaderText(ByVal vCol As Object) As String
            Return ColumnOf(vCol).HeaderText
        End Function

        Public Sub set_ColHeaderText(ByVal vCol As Object, ByVal sText As String)
            ColumnOf(vCol).HeaderText = sText
        End Sub

        ''' <summary>
        ''' eFlags is ignored, and every header is set to middle-left alignment whatever is passed,
        ''' whereas the real grid aligns the header text as the flags ask.
        ''' </summary>
        Public Sub set_ColHeaderTextAlign(ByVal vCol As Object, ByVal eFlags As iGrid210_75B4A91C.EHdrTextAlignFlags)
            ' Left is the only alignment the enum has.
            ColumnOf(vCol).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        End Sub

        ''' <summary>Width in pixels; a width of 0 leaves the column out of sight.</summary>
        Public Sub set_ColWidth(ByVal vCol As Object, ByVal lWidth As Integer)
            If lWidth <= 0 Then
                ColumnOf(vCol).Visible = False
            Else
                ColumnOf(vCol).Width = lWidth
            End If
        End Sub

        Public Sub set_ColVisible(ByVal vCol As Object, ByVal bVisible As Boolean)
            ColumnOf(vCol).Visible = bVisible
        End Sub

        Public Shadows Function get_CellValue(ByVal lRow As Integer, ByVal vCol As Object) As Object
            Return CellValue(lRow, vCol)
        End Function

        Public Shadows Sub set_CellValue(ByVal lRow As Integer, ByVal vCol As Object, ByVal value As Object)
            CellValue(lRow, vCol) = value
        End Sub

        Public Shadows Sub set_CellBackColor(ByVal lRow As Integer, ByVal vCol As Object, ByVal value As UInteger)
            CellBackColor(lRow, vCol) = value
        End Sub

        ''' <summary>Makes the cell a check box (its value a Boolean) or, for any other type, text.</summary>
        Public Sub set_CellType(ByVal lRow As Integer, ByVal vCol As Object, ByVal eType As iGrid210_75B4A91C.ECellTypes)
            Dim old As DataGridViewCell = CellAt(lRow, vCol)
            Dim cell As DataGridViewCell
            If eType = iGrid210_75B4A91C.ECellTypes.iCTCheckBox Then
                cell = New DataGridViewCheckBoxCell()
                cell.Value = TypeOf old.Value Is Boolean AndAlso CBool(old.Value)
            Else
                cell = New DataGridViewTextBoxCell()
                cell.Value = old.Value
            End If
            cell.Style = old.Style
            ' Mono's cell collection inserts on an indexed set, so the old cell is removed first.
            Dim i As Integer = old.ColumnIndex
            Rows(lRow - 1).Cells.RemoveAt(i)
            Rows(lRow - 1).Cells.Insert(i, cell)
        End Sub

        Public Sub set_CellTextFlags(ByVal lRow As Integer, ByVal vCol As Object, ByVal eFlags As iGrid210_75B4A91C.ETextFormatFlags)
            CellAt(lRow, vCol).Style.Alignment = If((eFlags And iGrid210_75B4A91C.ETextFormatFlags.igTextCenter) <> 0, _
                DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft)
        End Sub

        ''' <summary>The 1-based cell under a point in pixels; 0 for the header row or outside.</summary>
        Public Sub CellFromPoint(ByVal x As Integer, ByVal y As Integer, ByRef lRow As Integer, ByRef lCol As Integer)
            Dim hit As HitTestInfo = HitTest(x, y)
            lRow = If(hit.RowIndex >= 0, hit.RowIndex + 1, 0)
            lCol = If(hit.ColumnIndex >= 0, hit.ColumnIndex + 1, 0)
        End Sub

        Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
            Dim a As New __iGrid_RequestEditEvent With {.lCol = e.ColumnIndex + 1}
            RaiseEvent RequestEditEvent(Me, a)
            e.Cancel = e.Cancel Or a.bCancel
            MyBase.OnCellBeginEdit(e)
        End Sub

        ' A check box commits at once, so each tick raises AfterCommitEdit.
        Protected Overrides Sub OnCurrentCellDirtyStateChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellDirtyStateChanged(e)
            If IsCurrentCellDirty AndAlso TypeOf CurrentCell Is DataGridViewCheckBoxCell Then CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        ' Mono's check box stays dirty without telling, so its click commits it once the click is done.
        Protected Overrides Sub OnCellContentClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            If TypeOf CurrentCell Is DataGridViewCheckBoxCell Then BeginInvoke(New MethodInvoker(Sub() If IsCurrentCellInEditMode Then CommitEdit(DataGridViewDataErrorContexts.Commit)))
        End Sub

        ' Only a value the user commits from the editor counts; values set by code do not. The edit
        ' then ends, so the editor's value is not committed again at the next click.
        Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellValueChanged(e)
            If IsCurrentCellInEditMode AndAlso CurrentCell.RowIndex = e.RowIndex AndAlso CurrentCell.ColumnIndex = e.ColumnIndex Then
                RaiseEvent AfterCommitEdit(Me, New __iGrid_AfterCommitEditEvent With {.lCol = e.ColumnIndex + 1})
                CancelEdit()
            End If
        End Sub

        ' The default of a header click is to sort by that column.
        Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            Dim a As New __iGrid_ColHeaderClickEvent With {.lCol = e.ColumnIndex + 1}
            If e.Button = MouseButtons.Left Then RaiseEvent ColHeaderClick(Me, a)
            If e.Button = MouseButtons.Left And a.bDoDefault Then
                Sort(Columns(e.ColumnIndex), If(SortedColumn Is Columns(e.ColumnIndex) And SortOrder = SortOrder.Ascending, _
                    ListSortDirection.Descending, ListSortDirection.Ascending))
            End If
            MyBase.OnColumnHeaderMouseClick(e)
        End Sub

        ' A press on a column divider may start a width change (or, pressed twice, asks for the
        ' divider's double-click default, fitting the width); a press elsewhere on a header may
        ' start a column drag. The answers are set before the DataGridView handles the press.
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left AndAlso HitTest(e.X, e.Y).Type = DataGridViewHitTestType.ColumnHeader Then
                Dim div As Integer = DividerAt(e.X)
                If div >= 0 And e.Clicks = 2 Then
                    Dim d As New __iGrid_ColDividerDblClickEvent()
                    RaiseEvent ColDividerDblClick(Me, d)
                    If d.bDoDefault Then AutoResizeColumn(div)
                ElseIf div >= 0 Then
                    Dim s As New __iGrid_StartColWidthChangeEvent With {.lCol = div + 1}
                    RaiseEvent StartColWidthChange(Me, s)
                    Columns(div).Resizable = If(s.bCancel, DataGridViewTriState.False, DataGridViewTriState.True)
                    AllowUserToResizeColumns = Not s.bCancel
                Else
                    Dim b As New __iGrid_ColHeaderBeginDragEvent()
                    RaiseEvent ColHeaderBeginDrag(Me, b)
                    AllowUserToOrderColumns = Not b.bCancel
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ' The divider double-click is answered in OnMouseDown.
        Protected Overrides Sub OnColumnDividerDoubleClick(ByVal e As DataGridViewColumnDividerDoubleClickEventArgs)
            e.Handled = True
            MyBase.OnColumnDividerDoubleClick(e)
        End Sub

        ''' <summary>0-based index of the visible column whose right edge is at x, or -1.</summary>
        Private Function DividerAt(ByVal x As Integer) As Integer
            For Each c As DataGridViewColumn In Columns
                If c.Visible Then
                    Dim r As Rectangle = GetColumnDisplayRectangle(c.Index, False)
                    If r.Width > 0 And x >= r.Right - 4 And x <= r.Right + 2 Then Return c.Index
                End If
            Next
            Return -1
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            RaiseEvent MouseMoveEvent(Me, New __iGrid_MouseMoveEvent With {.x = e.X, .y = e.Y})
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            RaiseEvent KeyDownEvent(Me, New __iGrid_KeyDownEvent With {.keyCode = CShort(e.KeyCode)})
            MyBase.OnKeyDown(e)
        End Sub
    End Class

    Public Class __iGrid_RequestEditEvent
        Inherits EventArgs
        Public lCol As Integer
        Public bCancel As Boolean
    End Class

    Public Class __iGrid_AfterCommitEditEvent
        Inherits EventArgs
        Public lCol As Integer
    End Class

    Public Class __iGrid_ColHeaderClickEvent
        Inherits EventArgs
        Public lCol As Integer
        Public bDoDefault As Boolean = True
    End Class

    Public Class __iGrid_StartColWidthChangeEvent
        Inherits EventArgs
        Public lCol As Integer
        Public bCancel As Boolean
    End Class

    Public Class __iGrid_ColHeaderBeginDragEvent
        Inherits EventArgs
        Public bCancel As Boolean
    End Class

    Public Class __iGrid_ColDividerDblClickEvent
        Inherits EventArgs
        Public bDoDefault As Boolean = True
    End Class

    ''' <summary>The mouse position in pixels, relative to the grid.</summary>
    Public Class __iGrid_MouseMoveEvent
        Inherits EventArgs
        Public x As Integer
        Public y As Integer
    End Class

    Public Class __iGrid_KeyDownEvent
        Inherits EventArgs
        Public keyCode As Short
    End Class

    ' Events no form handles: AxiGridArray names them only to forward them.
    Public Class __iGrid_BeforeCommitEditEvent : Inherits EventArgs : End Class
    Public Class __iGrid_CancelEditEvent : Inherits EventArgs : End Class
    Public Class __iGrid_CellSelectionChangeEvent : Inherits EventArgs : End Class
    Public Class __iGrid_ColHeaderDblClickEvent : Inherits EventArgs : End Class
    Public Class __iGrid_ColHeaderEndDragEvent : Inherits EventArgs : End Class
    Public Class __iGrid_ColWidthChangingEvent : Inherits EventArgs : End Class
    Public Class __iGrid_ColWidthChangedEvent : Inherits EventArgs : End Class
    Public Class __iGrid_CurCellChangeEvent : Inherits EventArgs : End Class
    Public Class __iGrid_CustomDrawCellEvent : Inherits EventArgs : End Class
    Public Class __iGrid_CustomDrawCellGetSizeEvent : Inherits EventArgs : End Class
    Public Class __iGrid_DblClickEvent : Inherits EventArgs : End Class
    Public Class __iGrid_HeaderRightClickEvent : Inherits EventArgs : End Class
    Public Class __iGrid_KeyPressEvent : Inherits EventArgs : End Class
    Public Class __iGrid_KeyUpEvent : Inherits EventArgs : End Class
    Public Class __iGrid_MouseDownEvent : Inherits EventArgs : End Class
    Public Class __iGrid_MouseUpEvent : Inherits EventArgs : End Class
    Public Class __iGrid_RequestRowEvent : Inherits EventArgs : End Class
    Public Class __iGrid_RequestRowDataEvent : Inherits EventArgs : End Class
    Public Class __iGrid_TextEditChangeEvent : Inherits EventArgs : End Class
    Public Class __iGrid_TextEditKeyDownEvent : Inherits EventArgs : End Class
    Public Class __iGrid_TextEditKeyPressEvent : Inherits EventArgs : End Class
    Public Class __iGrid_TextEditKeyUpEvent : Inherits EventArgs : End Class

    Public Delegate Sub __iGrid_AfterCommitEditEventHandler(ByVal sender As Object, ByVal e As __iGrid_AfterCommitEditEvent)
    Public Delegate Sub __iGrid_BeforeCommitEditEventHandler(ByVal sender As Object, ByVal e As __iGrid_BeforeCommitEditEvent)
    Public Delegate Sub __iGrid_CancelEditEventHandler(ByVal sender As Object, ByVal e As __iGrid_CancelEditEvent)
    Public Delegate Sub __iGrid_CellSelectionChangeEventHandler(ByVal sender As Object, ByVal e As __iGrid_CellSelectionChangeEvent)
    Public Delegate Sub __iGrid_ColDividerDblClickEventHandler(ByVal sender As Object, ByVal e As __iGrid_ColDividerDblClickEvent)
    Public Delegate Sub __iGrid_ColHeaderBeginDragEventHandler(ByVal sender As Object, ByVal e As __iGrid_ColHeaderBeginDragEvent)
    Public Delegate Sub __iGrid_ColHeaderClickEventHandler(ByVal sender As Object, ByVal e As __iGrid_ColHeaderClickEvent)
    Public Delegate Sub __iGrid_ColHeaderDblClickEventHandler(ByVal sender As Object, ByVal e As __iGrid_ColHeaderDblClickEvent)
    Public Delegate Sub __iGrid_ColHeaderEndDragEventHandler(ByVal sender As Object, ByVal e As __iGrid_ColHeaderEndDragEvent)
    Public Delegate Sub __iGrid_ColWidthChangingEventHandler(ByVal sender As Object, ByVal e As __iGrid_ColWidthChangingEvent)
    Public Delegate Sub __iGrid_ColWidthChangedEventHandler(ByVal sender As Object, ByVal e As __iGrid_ColWidthChangedEvent)
    Public Delegate Sub __iGrid_CurCellChangeEventHandler(ByVal sender As Object, ByVal e As __iGrid_CurCellChangeEvent)
    Public Delegate Sub __iGrid_CustomDrawCellEventHandler(ByVal sender As Object, ByVal e As __iGrid_CustomDrawCellEvent)
    Public Delegate Sub __iGrid_CustomDrawCellGetSizeEventHandler(ByVal sender As Object, ByVal e As __iGrid_CustomDrawCellGetSizeEvent)
    Public Delegate Sub __iGrid_DblClickEventHandler(ByVal sender As Object, ByVal e As __iGrid_DblClickEvent)
    Public Delegate Sub __iGrid_HeaderRightClickEventHandler(ByVal sender As Object, ByVal e As __iGrid_HeaderRightClickEvent)
    Public Delegate Sub __iGrid_KeyDownEventHandler(ByVal sender As Object, ByVal e As __iGrid_KeyDownEvent)
    Public Delegate Sub __iGrid_KeyPressEventHandler(ByVal sender As Object, ByVal e As __iGrid_KeyPressEvent)
    Public Delegate Sub __iGrid_KeyUpEventHandler(ByVal sender As Object, ByVal e As __iGrid_KeyUpEvent)
    Public Delegate Sub __iGrid_MouseDownEventHandler(ByVal sender As Object, ByVal e As __iGrid_MouseDownEvent)
    Public Delegate Sub __iGrid_MouseMoveEventHandler(ByVal sender As Object, ByVal e As __iGrid_MouseMoveEvent)
    Public Delegate Sub __iGrid_MouseUpEventHandler(ByVal sender As Object, ByVal e As __iGrid_MouseUpEvent)
    Public Delegate Sub __iGrid_RequestEditEventHandler(ByVal sender As Object, ByVal e As __iGrid_RequestEditEvent)
    Public Delegate Sub __iGrid_RequestRowEventHandler(ByVal sender As Object, ByVal e As __iGrid_RequestRowEvent)
    Public Delegate Sub __iGrid_RequestRowDataEventHandler(ByVal sender As Object, ByVal e As __iGrid_RequestRowDataEvent)
    Public Delegate Sub __iGrid_StartColWidthChangeEventHandler(ByVal sender As Object, ByVal e As __iGrid_StartColWidthChangeEvent)
    Public Delegate Sub __iGrid_TextEditChangeEventHandler(ByVal sender As Object, ByVal e As __iGrid_TextEditChangeEvent)
    Public Delegate Sub __iGrid_TextEditKeyDownEventHandler(ByVal sender As Object, ByVal e As __iGrid_TextEditKeyDownEvent)
    Public Delegate Sub __iGrid_TextEditKeyPressEventHandler(ByVal sender As Object, ByVal e As __iGrid_TextEditKeyPressEvent)
    Public Delegate Sub __iGrid_TextEditKeyUpEventHandler(ByVal sender As Object, ByVal e As __iGrid_TextEditKeyUpEvent)

End Namespace
