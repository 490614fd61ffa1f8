' Groups AxiGrid ActiveX controls into one indexed collection in the manner of a VB6 control
' array. It builds on the compatibility library's BaseOcxArray and compiles only when the
' project's MyType is not Empty. Through IExtenderProvider and the ProvideProperty attribute, the
' designer gets an Index property on each grid, which it reads and writes through GetIndex,
' SetIndex, ResetIndex and ShouldSerializeIndex; all four pass straight to the base class. Each
' grid event is declared again here. HookUpControlEvents attaches a forwarding handler to a grid
' only for events that already have subscribers, and each handler re-raises with the original
' sender, so one subscription on the array covers every member.
Option Strict On
Option Explicit On

Imports System.ComponentModel

#If _MyType <> "Empty" Then

'''<summary>
''' Represents an array of AxiGrid210_75B4A91C.AxiGrid controls.
'''</summary>
<ProvideProperty("Index", GetType(AxiGrid210_75B4A91C.AxiGrid))> _
Public Class AxiGridArray
    Inherits Microsoft.VisualBasic.Compatibility.VB6.BaseOcxArray


    Implements IExtenderProvider
    ''' <summary>
    ''' The designer asks this for each component to decide whether to show the Index property on
    ''' it. EditorBrowsable Never hides the method from IntelliSense, but the designer still finds
    ''' it through the interface.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function CanExtend(ByVal target As Object) As Boolean Implements IExtenderProvider.CanExtend
        ' Any other type skips the If and reaches End Function without a Return, so the function
        ' yields the Boolean default, False. Only AxiGrid instances can get the Index property,
        ' and even then BaseCanExtend makes the final decision.
        If TypeOf target Is AxiGrid210_75B4A91C.AxiGrid Then
            Return BaseCanExtend(target)
        End If
    End Function

    ''' <summary>
    ''' This is the getter half of the extended Index property, and its name must match the Get plus
    ''' property-name pattern that ProvideProperty("Index") relies on. A subscriber can pass a
    ''' handler's sender here to learn which member raised an event.
    ''' </summary>
    Public Function GetIndex(ByVal o As AxiGrid210_75B4A91C.AxiGrid) As Short
        Return BaseGetIndex(o)
    End Function

    ''' <summary>
    ''' This is the setter half of the Index property, which designer-generated code calls per grid.
    ''' The third argument is fixed at False, and BaseSetIndex alone determines what it controls.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub SetIndex(ByVal o As AxiGrid210_75B4A91C.AxiGrid, ByVal Index As Short)
        BaseSetIndex(o, Index, False)
    End Sub
    ''' <summary>
    ''' The designer finds this method by the Reset plus property-name convention and calls it when
    ''' the user resets Index in the property grid.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub ResetIndex(ByVal o As AxiGrid210_75B4A91C.AxiGrid)
        BaseResetIndex(o)
    End Sub

    ''' <summary>
    ''' The designer calls this by name to decide whether to write a SetIndex call for a grid into
    ''' generated code. When it returns False, that grid's index is left out of the serialized form.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function ShouldSerializeIndex(ByVal o As AxiGrid210_75B4A91C.AxiGrid) As Boolean
        Return BaseShouldSerializeIndex(o)
    End Function

    ''' <summary>
    ''' This default property lets callers write arr(2) instead of arr.Item(2) to get the member
    ''' stored under index 2. The lookup goes by the Index value stored through SetIndex.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Short) As AxiGrid210_75B4A91C.AxiGrid
        Get
            ' Under Option Strict, the Object from BaseGetItem needs an explicit CType. The cast
            ' raises InvalidCastException if the stored object is not an AxiGrid, while a Nothing
            ' result passes through as Nothing.
            Item = CType(BaseGetItem(Index), AxiGrid210_75B4A91C.AxiGrid)
        End Get
    End Property

    ''' <summary>
    ''' Each event below copies one grid event with the same argument type. The sender a subscriber
    ''' receives is the member grid, not this array.
    ''' </summary>
    Public Event AfterCommitEdit(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_AfterCommitEditEvent)

    Public Event BeforeCommitEdit(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_BeforeCommitEditEvent)

    ''' <summary>
    ''' Because this name already ends in Event, the compiler names its hidden backing field
    ''' CancelEditEventEvent. That field is the one HookUpControlEvents tests.
    ''' </summary>
    Public Event CancelEditEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CancelEditEvent)

    Public Event CellSelectionChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CellSelectionChangeEvent)

    Public Event ColDividerDblClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColDividerDblClickEvent)

    Public Event ColHeaderBeginDrag(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderBeginDragEvent)

    Public Event ColHeaderClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderClickEvent)

    Public Event ColHeaderDblClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderDblClickEvent)

    Public Event ColHeaderEndDrag(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderEndDragEvent)

    Public Event ColWidthChanging(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColWidthChangingEvent)

    Public Event ColWidthChanged(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColWidthChangedEvent)

    Public Event CurCellChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CurCellChangeEvent)

    Public Event CustomDrawCell(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CustomDrawCellEvent)

    Public Event CustomDrawCellGetSize(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CustomDrawCellGetSizeEvent)

    Public Event DblClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_DblClickEvent)

    Public Event HeaderRightClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_HeaderRightClickEvent)

    ''' <summary>
    ''' The key events follow the same naming as CancelEditEvent, so their backing fields are
    ''' KeyDownEventEvent, KeyPressEventEvent and KeyUpEventEvent.
    ''' </summary>
    Public Event KeyDownEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_KeyDownEvent)

    Public Event KeyPressEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_KeyPressEvent)

    Public Event KeyUpEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_KeyUpEvent)

    ''' <summary>
    ''' The mouse events also end in Event, so the null checks in HookUpControlEvents use fields
    ''' such as MouseDownEventEvent.
    ''' </summary>
    Public Event MouseDownEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_MouseDownEvent)

    Public Event MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_MouseMoveEvent)

    Public Event MouseUpEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_MouseUpEvent)

    Public Event RequestEditEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_RequestEditEvent)

    Public Event RequestRow(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_RequestRowEvent)

    Public Event RequestRowData(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_RequestRowDataEvent)

    Public Event StartColWidthChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_StartColWidthChangeEvent)

    Public Event TextEditChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditChangeEvent)

    Public Event TextEditKeyDown(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditKeyDownEvent)

    Public Event TextEditKeyPress(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditKeyPressEvent)

    Public Event TextEditKeyUp(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditKeyUpEvent)

    ''' <summary>
    ''' This tells BaseOcxArray which control type belongs in this array. It must agree with the
    ''' casts in HookUpControlEvents and Item.
    ''' </summary>
    Protected Overrides Function GetControlInstanceType() As System.Type
        Return GetType(AxiGrid210_75B4A91C.AxiGrid)
    End Function
    ''' <summary>
    ''' This override receives one member control as Object and subscribes the array's forwarders to
    ''' that control's events.
    ''' </summary>
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        ' The cast raises InvalidCastException if o is not an AxiGrid, before any handler has been
        ' attached.
        Dim ctl As AxiGrid210_75B4A91C.AxiGrid = CType(o, AxiGrid210_75B4A91C.AxiGrid)
        ' The base class hooks its own handlers first, and only then are the grid-specific events
        ' attached below.
        MyBase.HookUpControlEvents(o)
        ' The compiler-generated backing field AfterCommitEditEvent stays Nothing until something
        ' subscribes to AfterCommitEdit. A grid hooked before that subscription gets no forwarder,
        ' so subscribe on the array before controls are hooked. Every check below follows the same
        ' rule.
        If Not (AfterCommitEditEvent Is Nothing) Then
            AddHandler ctl.AfterCommitEdit, New AxiGrid210_75B4A91C.__iGrid_AfterCommitEditEventHandler(AddressOf HandleAfterCommitEdit)
        End If
        If Not (BeforeCommitEditEvent Is Nothing) Then
            AddHandler ctl.BeforeCommitEdit, New AxiGrid210_75B4A91C.__iGrid_BeforeCommitEditEventHandler(AddressOf HandleBeforeCommitEdit)
        End If
        ' Here the event name is CancelEditEvent, so the generated field is that name plus Event,
        ' giving CancelEditEventEvent.
        If Not (CancelEditEventEvent Is Nothing) Then
            AddHandler ctl.CancelEditEvent, New AxiGrid210_75B4A91C.__iGrid_CancelEditEventHandler(AddressOf HandleCancelEditEvent)
        End If
        If Not (CellSelectionChangeEvent Is Nothing) Then
            AddHandler ctl.CellSelectionChange, New AxiGrid210_75B4A91C.__iGrid_CellSelectionChangeEventHandler(AddressOf HandleCellSelectionChange)
        End If
        If Not (ColDividerDblClickEvent Is Nothing) Then
            AddHandler ctl.ColDividerDblClick, New AxiGrid210_75B4A91C.__iGrid_ColDividerDblClickEventHandler(AddressOf HandleColDividerDblClick)
        End If
        If Not (ColHeaderBeginDragEvent Is Nothing) Then
            AddHandler ctl.ColHeaderBeginDrag, New AxiGrid210_75B4A91C.__iGrid_ColHeaderBeginDragEventHandler(AddressOf HandleColHeaderBeginDrag)
        End If
        If Not (ColHeaderClickEvent Is Nothing) Then
            AddHandler ctl.ColHeaderClick, New AxiGrid210_75B4A91C.__iGrid_ColHeaderClickEventHandler(AddressOf HandleColHeaderClick)
        End If
        If Not (ColHeaderDblClickEvent Is Nothing) Then
            AddHandler ctl.ColHeaderDblClick, New AxiGrid210_75B4A91C.__iGrid_ColHeaderDblClickEventHandler(AddressOf HandleColHeaderDblClick)
        End If
        If Not (ColHeaderEndDragEvent Is Nothing) Then
            AddHandler ctl.ColHeaderEndDrag, New AxiGrid210_75B4A91C.__iGrid_ColHeaderEndDragEventHandler(AddressOf HandleColHeaderEndDrag)
        End If
        If Not (ColWidthChangingEvent Is Nothing) Then
            AddHandler ctl.ColWidthChanging, New AxiGrid210_75B4A91C.__iGrid_ColWidthChangingEventHandler(AddressOf HandleColWidthChanging)
        End If
        If Not (ColWidthChangedEvent Is Nothing) Then
            AddHandler ctl.ColWidthChanged, New AxiGrid210_75B4A91C.__iGrid_ColWidthChangedEventHandler(AddressOf HandleColWidthChanged)
        End If
        If Not (CurCellChangeEvent Is Nothing) Then
            AddHandler ctl.CurCellChange, New AxiGrid210_75B4A91C.__iGrid_CurCellChangeEventHandler(AddressOf HandleCurCellChange)
        End If
        If Not (CustomDrawCellEvent Is Nothing) Then
            AddHandler ctl.CustomDrawCell, New AxiGrid210_75B4A91C.__iGrid_CustomDrawCellEventHandler(AddressOf HandleCustomDrawCell)
        End If
        If Not (CustomDrawCellGetSizeEvent Is Nothing) Then
            AddHandler ctl.CustomDrawCellGetSize, New AxiGrid210_75B4A91C.__iGrid_CustomDrawCellGetSizeEventHandler(AddressOf HandleCustomDrawCellGetSize)
        End If
        If Not (DblClickEvent Is Nothing) Then
            AddHandler ctl.DblClick, New AxiGrid210_75B4A91C.__iGrid_DblClickEventHandler(AddressOf HandleDblClick)
        End If
        If Not (HeaderRightClickEvent Is Nothing) Then
            AddHandler ctl.HeaderRightClick, New AxiGrid210_75B4A91C.__iGrid_HeaderRightClickEventHandler(AddressOf HandleHeaderRightClick)
        End If
        ' KeyDownEventEvent is the backing field of the array's KeyDownEvent, which gets its name
        ' from the same doubled suffix.
        If Not (KeyDownEventEvent Is Nothing) Then
            AddHandler ctl.KeyDownEvent, New AxiGrid210_75B4A91C.__iGrid_KeyDownEventHandler(AddressOf HandleKeyDownEvent)
        End If
        If Not (KeyPressEventEvent Is Nothing) Then
            AddHandler ctl.KeyPressEvent, New AxiGrid210_75B4A91C.__iGrid_KeyPressEventHandler(AddressOf HandleKeyPressEvent)
        End If
        If Not (KeyUpEventEvent Is Nothing) Then
            AddHandler ctl.KeyUpEvent, New AxiGrid210_75B4A91C.__iGrid_KeyUpEventHandler(AddressOf HandleKeyUpEvent)
        End If
        If Not (MouseDownEventEvent Is Nothing) Then
            AddHandler ctl.MouseDownEvent, New AxiGrid210_75B4A91C.__iGrid_MouseDownEventHandler(AddressOf HandleMouseDownEvent)
        End If
        If Not (MouseMoveEventEvent Is Nothing) Then
            AddHandler ctl.MouseMoveEvent, New AxiGrid210_75B4A91C.__iGrid_MouseMoveEventHandler(AddressOf HandleMouseMoveEvent)
        End If
        If Not (MouseUpEventEvent Is Nothing) Then
            AddHandler ctl.MouseUpEvent, New AxiGrid210_75B4A91C.__iGrid_MouseUpEventHandler(AddressOf HandleMouseUpEvent)
        End If
        If Not (RequestEditEventEvent Is Nothing) Then
            AddHandler ctl.RequestEditEvent, New AxiGrid210_75B4A91C.__iGrid_RequestEditEventHandler(AddressOf HandleRequestEditEvent)
        End If
        ' RequestRow and RequestRowData are checked separately, so subscribing to one attaches
        ' only that forwarder to the grid.
        If Not (RequestRowEvent Is Nothing) Then
            AddHandler ctl.RequestRow, New AxiGrid210_75B4A91C.__iGrid_RequestRowEventHandler(AddressOf HandleRequestRow)
        End If
        If Not (RequestRowDataEvent Is Nothing) Then
            AddHandler ctl.RequestRowData, New AxiGrid210_75B4A91C.__iGrid_RequestRowDataEventHandler(AddressOf HandleRequestRowData)
        End If
        If Not (StartColWidthChangeEvent Is Nothing) Then
            AddHandler ctl.StartColWidthChange, New AxiGrid210_75B4A91C.__iGrid_StartColWidthChangeEventHandler(AddressOf HandleStartColWidthChange)
        End If
        If Not (TextEditChangeEvent Is Nothing) Then
            AddHandler ctl.TextEditChange, New AxiGrid210_75B4A91C.__iGrid_TextEditChangeEventHandler(AddressOf HandleTextEditChange)
        End If
        If Not (TextEditKeyDownEvent Is Nothing) Then
            AddHandler ctl.TextEditKeyDown, New AxiGrid210_75B4A91C.__iGrid_TextEditKeyDownEventHandler(AddressOf HandleTextEditKeyDown)
        End If
        If Not (TextEditKeyPressEvent Is Nothing) Then
            AddHandler ctl.TextEditKeyPress, New AxiGrid210_75B4A91C.__iGrid_TextEditKeyPressEventHandler(AddressOf HandleTextEditKeyPress)
        End If
        If Not (TextEditKeyUpEvent Is Nothing) Then
            AddHandler ctl.TextEditKeyUp, New AxiGrid210_75B4A91C.__iGrid_TextEditKeyUpEventHandler(AddressOf HandleTextEditKeyUp)
        End If
    End Sub
    ''' <summary>
    ''' Each Handle method is the delegate target attached in HookUpControlEvents and does nothing
    ''' but re-raise. RaiseEvent passes sender unchanged, so the subscriber sees the grid that fired
    ''' rather than the array.
    ''' </summary>
    Private Sub HandleAfterCommitEdit(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_AfterCommitEditEvent)
        RaiseEvent AfterCommitEdit(sender, e)
    End Sub
    ''' <summary>
    ''' RaiseEvent calls subscribers synchronously, so whatever a BeforeCommitEdit subscriber does
    ''' to e happens before control returns to the grid.
    ''' </summary>
    Private Sub HandleBeforeCommitEdit(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_BeforeCommitEditEvent)
        RaiseEvent BeforeCommitEdit(sender, e)
    End Sub
    Private Sub HandleCancelEditEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CancelEditEvent)
        RaiseEvent CancelEditEvent(sender, e)
    End Sub
    Private Sub HandleCellSelectionChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CellSelectionChangeEvent)
        RaiseEvent CellSelectionChange(sender, e)
    End Sub
    Private Sub HandleColDividerDblClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColDividerDblClickEvent)
        RaiseEvent ColDividerDblClick(sender, e)
    End Sub
    Private Sub HandleColHeaderBeginDrag(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderBeginDragEvent)
        RaiseEvent ColHeaderBeginDrag(sender, e)
    End Sub
    Private Sub HandleColHeaderClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderClickEvent)
        RaiseEvent ColHeaderClick(sender, e)
    End Sub
    Private Sub HandleColHeaderDblClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderDblClickEvent)
        RaiseEvent ColHeaderDblClick(sender, e)
    End Sub
    Private Sub HandleColHeaderEndDrag(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColHeaderEndDragEvent)
        RaiseEvent ColHeaderEndDrag(sender, e)
    End Sub
    Private Sub HandleColWidthChanging(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColWidthChangingEvent)
        RaiseEvent ColWidthChanging(sender, e)
    End Sub
    Private Sub HandleColWidthChanged(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_ColWidthChangedEvent)
        RaiseEvent ColWidthChanged(sender, e)
    End Sub
    Private Sub HandleCurCellChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CurCellChangeEvent)
        RaiseEvent CurCellChange(sender, e)
    End Sub
    ''' <summary>
    ''' The grid's raising call does not return until every subscriber of CustomDrawCell has
    ''' finished, so subscriber work runs inside the grid's own event dispatch.
    ''' </summary>
    Private Sub HandleCustomDrawCell(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CustomDrawCellEvent)
        RaiseEvent CustomDrawCell(sender, e)
    End Sub
    ''' <summary>
    ''' CustomDrawCellGetSize is forwarded separately from CustomDrawCell, so a subscriber needs
    ''' both events to take part in both steps.
    ''' </summary>
    Private Sub HandleCustomDrawCellGetSize(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_CustomDrawCellGetSizeEvent)
        RaiseEvent CustomDrawCellGetSize(sender, e)
    End Sub
    Private Sub HandleDblClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_DblClickEvent)
        RaiseEvent DblClick(sender, e)
    End Sub
    Private Sub HandleHeaderRightClick(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_HeaderRightClickEvent)
        RaiseEvent HeaderRightClick(sender, e)
    End Sub
    ''' <summary>
    ''' The array's KeyDownEvent member is both the event raised here and, with Event appended, the
    ''' field tested in HookUpControlEvents.
    ''' </summary>
    Private Sub HandleKeyDownEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_KeyDownEvent)
        RaiseEvent KeyDownEvent(sender, e)
    End Sub
    Private Sub HandleKeyPressEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_KeyPressEvent)
        RaiseEvent KeyPressEvent(sender, e)
    End Sub
    Private Sub HandleKeyUpEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_KeyUpEvent)
        RaiseEvent KeyUpEvent(sender, e)
    End Sub
    Private Sub HandleMouseDownEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_MouseDownEvent)
        RaiseEvent MouseDownEvent(sender, e)
    End Sub
    Private Sub HandleMouseMoveEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_MouseMoveEvent)
        RaiseEvent MouseMoveEvent(sender, e)
    End Sub
    Private Sub HandleMouseUpEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_MouseUpEvent)
        RaiseEvent MouseUpEvent(sender, e)
    End Sub
    Private Sub HandleRequestEditEvent(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_RequestEditEvent)
        RaiseEvent RequestEditEvent(sender, e)
    End Sub
    ''' <summary>
    ''' RequestRow and RequestRowData re-raise one after the other only if the grid raises both.
    ''' Each forwarder runs independently of the other.
    ''' </summary>
    Private Sub HandleRequestRow(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_RequestRowEvent)
        RaiseEvent RequestRow(sender, e)
    End Sub
    Private Sub HandleRequestRowData(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_RequestRowDataEvent)
        RaiseEvent RequestRowData(sender, e)
    End Sub
    Private Sub HandleStartColWidthChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_StartColWidthChangeEvent)
        RaiseEvent StartColWidthChange(sender, e)
    End Sub
    Private Sub HandleTextEditChange(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditChangeEvent)
        RaiseEvent TextEditChange(sender, e)
    End Sub
    ''' <summary>
    ''' The TextEdit key events are separate from the grid's KeyDownEvent, KeyPressEvent and
    ''' KeyUpEvent, and each has its own forwarder and its own backing-field check.
    ''' </summary>
    Private Sub HandleTextEditKeyDown(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditKeyDownEvent)
        RaiseEvent TextEditKeyDown(sender, e)
    End Sub
    Private Sub HandleTextEditKeyPress(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditKeyPressEvent)
        RaiseEvent TextEditKeyPress(sender, e)
    End Sub
    Private Sub HandleTextEditKeyUp(ByVal sender As System.Object, ByVal e As AxiGrid210_75B4A91C.__iGrid_TextEditKeyUpEvent)
        RaiseEvent TextEditKeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' The parameterless constructor creates the array without a container, for code that builds it
    ''' outside the designer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' This constructor passes the container to the base class, where BaseOcxArray decides how the
    ''' array is tied to the container's components.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyBase.New(Container)
    End Sub

End Class
#End If
