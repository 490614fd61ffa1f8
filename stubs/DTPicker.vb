' Stand-in for AxMSComCtl2.AxDTPicker (the wrapper of the ActiveX date/time picker of the Windows Common
' Controls-2, which Mono cannot host): a DateTimePicker whose Value reads as FrmFurnace compares it.
Imports System.ComponentModel

Namespace AxMSComCtl2

    Public Enum FormatConstants
        dtpLongDate = 0
        dtpShortDate = 1
        dtpTime = 2
        dtpCustom = 3
    End Enum

    ''' <summary>
    ''' A date picker, or a time picker once its Format is dtpTime. Format lives in OcxState, which this
    ''' stand-in cannot read, so a picker whose Format was not set becomes a time picker when it is given a
    ''' time of day with no date part (as TimeOfDay and CDate("3:05 PM") give).
    ''' </summary>
    Public Class AxDTPicker
        Inherits DateTimePicker
        Implements ISupportInitialize

        Private m_formatSet As Boolean

        Public Sub New()
            MyBase.Format = DateTimePickerFormat.Short
        End Sub

        ''' <summary>Accepted and not read.</summary>
        Public Property OcxState() As AxHost.State

        Public Shadows Property Format() As FormatConstants
            Get
                Select Case MyBase.Format
                    Case DateTimePickerFormat.Long : Return FormatConstants.dtpLongDate
                    Case DateTimePickerFormat.Time : Return FormatConstants.dtpTime
                    Case DateTimePickerFormat.Custom : Return FormatConstants.dtpCustom
                End Select
                Return FormatConstants.dtpShortDate
            End Get
            Set(ByVal Value As FormatConstants)
                m_formatSet = True
                SetFormat(Value)
            End Set
        End Property

        Private Sub SetFormat(ByVal Value As FormatConstants)
            Dim v As Date = _Value
            Select Case Value
                Case FormatConstants.dtpLongDate : MyBase.Format = DateTimePickerFormat.Long
                Case FormatConstants.dtpTime : MyBase.Format = DateTimePickerFormat.Time
                Case FormatConstants.dtpCustom : MyBase.Format = DateTimePickerFormat.Custom
                Case Else : MyBase.Format = DateTimePickerFormat.Short
            End Select
            ShowUpDown = (Value = FormatConstants.dtpTime)
            _Value = v
        End Sub

        ''' <summary>The picker's value (a Date or text that reads as one); see _Value.</summary>
        Public Shadows Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal Value As Object)
                _Value = CDate(Value)
            End Set
        End Property

        ''' <summary>
        ''' A time picker holds the time of day on the zero date (#1/1/0001#), so DateDiff against
        ''' CDate("hh:mm AM/PM") compares times alone; a date picker holds the date alone, so
        ''' date &amp; " " &amp; time reads back as one Date.
        ''' </summary>
        Public Property _Value() As Date
            Get
                If MyBase.Format = DateTimePickerFormat.Time Then Return Date.MinValue.Add(MyBase.Value.TimeOfDay)
                Return MyBase.Value.Date
            End Get
            Set(ByVal Value As Date)
                If Not m_formatSet AndAlso Value.Date = Date.MinValue AndAlso MyBase.Format <> DateTimePickerFormat.Time Then
                    SetFormat(FormatConstants.dtpTime)
                End If
                If MyBase.Format = DateTimePickerFormat.Time Then
                    MyBase.Value = Date.Today.Add(Value.TimeOfDay)
                Else
                    MyBase.Value = Value.Date
                End If
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
