' Stand-in for Microsoft.VisualBasic.Compatibility.VB6 (the VB6 upgrade support library, which Mono
' lacks): Support (Format with VB6's format rules, CopyArray, twips conversions), BaseOcxArray (the base
' of upgraded ActiveX control arrays) and FileListBox. Only the members ProRead calls.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' Imitates the VB6 compatibility helpers with .NET formatting and Windows Forms. Format sends
    ''' a style down one of two paths: on the date path FormatDate splits the style into tokens and
    ''' renders each token from the current culture, and on the number path the style goes to
    ''' IFormattable.ToString. The twips conversions use the screen DPI, read once and then kept.
    ''' BaseOcxArray keeps a Short index for each control and hooks each control's events once,
    ''' after EndInit if indexed during initialisation. FileListBox reads its folder again on each
    ''' Path, Pattern or Refresh.
    ''' </summary>
    Public Module Support

        ''' <summary>
        ''' VB6's Format: a date style (d m y h n s w q c ttttt, AM/PM, am/pm, A/P, AMPM, or a named date
        ''' format) formats a Date; text that reads as a date is converted first, a number is taken as an
        ''' OLE date. m/mm right after an hour token, or right before a seconds token, means minutes.
        ''' Any other style formats a number (text that reads as a number is converted first).
        ''' </summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Expression Is Nothing OrElse IsDBNull(Expression) Then Return ""
            If Style Is Nothing Then Style = ""
            Dim numNamed As String = Nothing
            Select Case LCase(Style)
                Case "general number" : numNamed = ""
                Case "currency" : numNamed = "C"
                Case "fixed" : numNamed = "0.00"
                Case "standard" : numNamed = "#,##0.00"
                Case "percent" : numNamed = "0.00%"
                Case "scientific" : numNamed = "0.00E+00"
            End Select
            If numNamed Is Nothing AndAlso (NamedDateStyle(Style) IsNot Nothing OrElse IsDateStyle(Style) OrElse (Style = "" AndAlso TypeOf Expression Is Date)) Then
                Dim d As Date
                If TypeOf Expression Is Date Then
                    d = CDate(Expression)
                ElseIf TypeOf Expression Is String Then
                    If Not TextToDate(CStr(Expression), d) Then
                        If Not IsNumeric(Expression) Then Return CStr(Expression)
                        d = Date.FromOADate(CDbl(Expression))
                    End If
                ElseIf IsNumeric(Expression) Then
                    d = Date.FromOADate(CDbl(Expression))
                Else
                    Return CStr(Expression)
                End If
                If Style = "" Then Style = "General Date"
                Return FormatDate(d, Style)
            End If
            If numNamed IsNot Nothing Then Style = numNamed
            If TypeOf Expression Is Date Then Expression = CDate(Expression).ToOADate()
            If TypeOf Expression Is String Then
                ' VB6's Format also applies string styles to text, such as > for upper case, < for
                ' lower case and the @ and & placeholders. Here, text that does not read as a
                ' number comes back unchanged whatever the style, and numeric text is formatted as
                ' a number.
                If Style = "" OrElse Not IsNumeric(Expression) Then Return CStr(Expression)
                Expression = CDbl(Expression)
            End If
            If TypeOf Expression Is Boolean Then Expression = CDbl(Expression)
            If Style = "" OrElse Not TypeOf Expression Is IFormattable Then Return CStr(Expression)
            Return DirectCast(Expression, IFormattable).ToString(Style, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Text to Date: the locale's reading first, then day-before-month (VB6 swaps day and month when the locale's order cannot be a date).</summary>
        Private Function TextToDate(ByVal s As String, ByRef d As Date) As Boolean
            s = Trim(s)
            If s = "" OrElse IsNumeric(s) Then Return False
            If IsDate(s) Then
                d = CDate(s)
                Return True
            End If
            Return Date.TryParse(s, CultureInfo.GetCultureInfo("en-GB"), DateTimeStyles.AllowWhiteSpaces, d)
        End Function

        Private Function NamedDateStyle(ByVal Style As String) As String
            Select Case LCase(Style)
                Case "general date" : Return "c"
                Case "long date" : Return "dddddd"
                Case "medium date" : Return "dd-mmm-yy"
                Case "short date" : Return "ddddd"
                Case "long time" : Return "ttttt"
                Case "medium time" : Return "hh:nn AM/PM"
                Case "short time" : Return "hh:nn"
            End Select
            Return Nothing
        End Function

        ''' <summary>True when the style holds a date/time token outside quotes and backslash escapes.</summary>
        Private Function IsDateStyle(ByVal Style As String) As Boolean
            Dim i As Integer = 0
            Do While i < Style.Length
                Dim c As Char = Style(i)
                If c = """"c Then
                    i = Style.IndexOf(""""c, i + 1)
                    If i < 0 Then Exit Do
                ElseIf c = "\"c Then
                    i += 1
                ElseIf "dmyhnswqct".IndexOf(Char.ToLowerInvariant(c)) >= 0 OrElse IsDesignator(Style, i) > 0 Then
                    Return True
                End If
                i += 1
            Loop
            Return False
        End Function

        ''' <summary>Length of the AM/PM, A/P or AMPM designator starting at i (0 if none).</summary>
        Private Function IsDesignator(ByVal Style As String, ByVal i As Integer) As Integer
            For Each des As String In New String() {"am/pm", "ampm", "a/p"}
                If i + des.Length <= Style.Length AndAlso String.Compare(Style.Substring(i, des.Length), des, StringComparison.OrdinalIgnoreCase) = 0 Then Return des.Length
            Next
            Return 0
        End Function

        Private Function FormatDate(ByVal d As Date, ByVal Style As String) As String
            Dim dtf As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            Dim named As String = NamedDateStyle(Style)
            If named IsNot Nothing Then Style = named
            ' Split the style into tokens: letter runs (case-insensitive), designators and literals.
            Dim tokens As New List(Of String)
            Dim i As Integer = 0
            Do While i < Style.Length
                Dim c As Char = Style(i)
                Dim n As Integer = IsDesignator(Style, i)
                If n > 0 Then
                    tokens.Add(Style.Substring(i, n))
                    i += n
                ElseIf c = """"c Then
                    Dim j As Integer = Style.IndexOf(""""c, i + 1)
                    If j < 0 Then j = Style.Length
                    tokens.Add(ChrW(1) & Style.Substring(i + 1, j - i - 1))
                    i = j + 1
                ElseIf c = "\"c Then
                    If i + 1 < Style.Length Then tokens.Add(ChrW(1) & Style(i + 1))
                    i += 2
                ElseIf "dmyhnswqct".IndexOf(Char.ToLowerInvariant(c)) >= 0 Then
                    Dim j As Integer = i
                    Do While j < Style.Length AndAlso Char.ToLowerInvariant(Style(j)) = Char.ToLowerInvariant(c)
                        j += 1
                    Loop
                    tokens.Add(Style.Substring(i, j - i).ToLowerInvariant())
                    i = j
                Else
                    tokens.Add(ChrW(1) & If(c = ":"c, dtf.TimeSeparator, If(c = "/"c, dtf.DateSeparator, CStr(c))))
                    i += 1
                End If
            Loop
            Dim twelve As Boolean = tokens.Exists(Function(t) t.Length > 1 AndAlso t(0) <> ChrW(1) AndAlso "Aa".IndexOf(t(0)) >= 0)
            Dim hour As Integer = d.Hour
            If twelve Then hour = If(d.Hour Mod 12 = 0, 12, d.Hour Mod 12)
            Dim sb As New StringBuilder
            For k As Integer = 0 To tokens.Count - 1
                Dim t As String = tokens(k)
                If t(0) = ChrW(1) Then
                    sb.Append(t.Substring(1))
                    Continue For
                End If
                Select Case t(0)
                    Case "d"c
                        Select Case t.Length
                            Case 1 : sb.Append(d.Day)
                            Case 2 : sb.Append(d.Day.ToString("00"))
                            Case 3 : sb.Append(dtf.GetAbbreviatedDayName(d.DayOfWeek))
                            Case 4 : sb.Append(dtf.GetDayName(d.DayOfWeek))
                            Case 5 : sb.Append(d.ToString(dtf.ShortDatePattern, dtf))
                            Case Else : sb.Append(d.ToString(dtf.LongDatePattern, dtf))
                        End Select
                    Case "m"c
                        If t.Length <= 2 AndAlso IsMinute(tokens, k) Then
                            sb.Append(If(t.Length = 1, d.Minute.ToString(), d.Minute.ToString("00")))
                        ElseIf t.Length <= 2 Then
                            sb.Append(If(t.Length = 1, d.Month.ToString(), d.Month.ToString("00")))
                        ElseIf t.Length = 3 Then
                            sb.Append(dtf.GetAbbreviatedMonthName(d.Month))
                        Else
                            sb.Append(dtf.GetMonthName(d.Month))
                        End If
                    Case "n"c : sb.Append(If(t.Length = 1, d.Minute.ToString(), d.Minute.ToString("00")))
                    Case "s"c : sb.Append(If(t.Length = 1, d.Second.ToString(), d.Second.ToString("00")))
                    Case "h"c : sb.Append(If(t.Length = 1, hour.ToString(), hour.ToString("00")))
                    Case "y"c
                        Select Case t.Length
                            Case 1 : sb.Append(d.DayOfYear)
                            Case 2 : sb.Append((d.Year Mod 100).ToString("00"))
                            Case Else : sb.Append(d.Year.ToString("0000"))
                        End Select
                    Case "w"c
                        ' w and ww always count from Sunday, and week 1 is the week that holds 1
                        ' January (the defaults of Weekday and DatePart). This Format takes no
                        ' FirstDayOfWeek or FirstWeekOfYear arguments, unlike VB6's Format.
                        If t.Length = 1 Then sb.Append(Weekday(d)) Else sb.Append(DatePart(DateInterval.WeekOfYear, d))
                    Case "q"c : sb.Append((d.Month - 1) \ 3 + 1)
                    Case "c"c
                        Dim noDate As Boolean = d.Date = Date.MinValue OrElse d.Date = New Date(1899, 12, 30)
                        If Not noDate Then sb.Append(d.ToString(dtf.ShortDatePattern, dtf))
                        If d.TimeOfDay.Ticks <> 0 OrElse noDate Then
                            If Not noDate Then sb.Append(" ")
                            sb.Append(d.ToString(dtf.LongTimePattern, dtf))
                        End If
                    Case "t"c
                        If t.Length = 5 Then sb.Append(d.ToString(dtf.LongTimePattern, dtf)) Else sb.Append(t)
                    Case Else
                        ' Designators: AM/PM and A/P keep the case written in the style; AMPM is the locale's.
                        Dim pm As Boolean = d.Hour >= 12
                        If t.Length = 4 Then
                            Dim des As String = If(pm, dtf.PMDesignator, dtf.AMDesignator)
                            sb.Append(If(des = "", If(pm, "PM", "AM"), des))
                        ElseIf t.Length = 5 Then
                            sb.Append(If(pm, t.Substring(3, 2), t.Substring(0, 2)))
                        Else
                            sb.Append(If(pm, t(2), t(0)))
                        End If
                End Select
            Next
            Return sb.ToString()
        End Function

        ''' <summary>m/mm means minutes when the previous date token is an hour or the next one is seconds.</summary>
        Private Function IsMinute(ByVal tokens As List(Of String), ByVal k As Integer) As Boolean
            For p As Integer = k - 1 To 0 Step -1
                If tokens(p)(0) <> ChrW(1) Then
                    If tokens(p)(0) = "h"c Then Return True
                    Exit For
                End If
            Next
            For p As Integer = k + 1 To tokens.Count - 1
                If tokens(p)(0) <> ChrW(1) Then Return tokens(p)(0) = "s"c
            Next
            Return False
        End Function

        ''' <summary>A copy of the array (VB6 assigned arrays by value).</summary>
        Public Function CopyArray(ByVal Source As Array) As Array
            If Source Is Nothing Then Return Nothing
            Return DirectCast(Source.Clone(), Array)
        End Function

        Private s_dpiX, s_dpiY As Single

        Private Sub ReadDpi()
            If s_dpiX > 0 Then Return
            Try
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    s_dpiX = g.DpiX
                    s_dpiY = g.DpiY
                End Using
            Catch ex As Exception
                ' No display to ask: the usual 96 pixels per inch.
                s_dpiX = 96
                s_dpiY = 96
            End Try
        End Sub

        Public Function TwipsPerPixelX() As Single
            ReadDpi()
            Return 1440.0! / s_dpiX
        End Function

        Public Function TwipsPerPixelY() As Single
            ReadDpi()
            Return 1440.0! / s_dpiY
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixelX()
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixelY()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function

    End Module

    ''' <summary>
    ''' Base of an upgraded control array: keeps each control with its Short index and lets the derived
    ''' array hook the controls' events (HookUpControlEvents) to re-raise them as its own.
    ''' </summary>
    Public MustInherit Class BaseOcxArray
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly m_items As New SortedList(Of Short, Object)
        Private ReadOnly m_hooked As New List(Of Object)
        Private m_initializing As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Protected MustOverride Function GetControlInstanceType() As Type

        ''' <summary>The derived array adds its forwarding handlers to o here.</summary>
        Protected Overridable Sub HookUpControlEvents(ByVal o As Object)
        End Sub

        Protected Function BaseCanExtend(ByVal target As Object) As Boolean
            Return GetControlInstanceType().IsInstanceOfType(target)
        End Function

        Protected Function BaseGetIndex(ByVal o As Object) As Short
            Dim i As Integer = m_items.IndexOfValue(o)
            If i < 0 Then Return -1
            Return m_items.Keys(i)
        End Function

        Protected Sub BaseSetIndex(ByVal o As Object, ByVal Index As Short, Optional ByVal fIsRemovable As Boolean = False)
            Dim i As Integer = m_items.IndexOfValue(o)
            If i >= 0 Then m_items.RemoveAt(i)
            m_items(Index) = o
            If Not m_initializing AndAlso Not m_hooked.Contains(o) Then
                m_hooked.Add(o)
                HookUpControlEvents(o)
            End If
        End Sub

        Protected Sub BaseResetIndex(ByVal o As Object)
            Dim i As Integer = m_items.IndexOfValue(o)
            If i >= 0 Then m_items.RemoveAt(i)
        End Sub

        Protected Function BaseShouldSerializeIndex(ByVal o As Object) As Boolean
            Return m_items.ContainsValue(o)
        End Function

        Protected Function BaseGetItem(ByVal Index As Short) As Object
            Dim o As Object = Nothing
            If Not m_items.TryGetValue(Index, o) Then
                Throw New ArgumentOutOfRangeException("Index", "Control array element '" & Index & "' doesn't exist.")
            End If
            Return o
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_initializing = True
        End Sub

        ''' <summary>Controls indexed during initialisation are hooked here, once the form's handlers are attached.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_initializing = False
            For Each o As Object In m_items.Values
                If Not m_hooked.Contains(o) Then
                    m_hooked.Add(o)
                    HookUpControlEvents(o)
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A list of the names of the files in Path that match Pattern (wildcards * and ?, several patterns
    ''' split by ";", case-insensitive as on Windows), sorted by name. Setting Path or Pattern, or Refresh,
    ''' reads the folder again.
    ''' </summary>
    Public Class FileListBox
        Inherits ListBox

        Private m_path As String = Directory.GetCurrentDirectory()
        Private m_pattern As String = "*.*"

        Public Property Path() As String
            Get
                Return m_path
            End Get
            Set(ByVal Value As String)
                If Not Directory.Exists(Value) Then Throw New DirectoryNotFoundException("Path not found: " & Value)
                ' Setting Path or Pattern here only refills the list. Unlike the compatibility
                ' FileListBox, no PathChange or PatternChange event is raised.
                m_path = Value
                FillList()
            End Set
        End Property

        Public Property Pattern() As String
            Get
                Return m_pattern
            End Get
            Set(ByVal Value As String)
                m_pattern = Value
                FillList()
            End Set
        End Property

        Public Overrides Sub Refresh()
            FillList()
            MyBase.Refresh()
        End Sub

        Private Sub FillList()
            Dim parts As New List(Of String)
            For Each p As String In m_pattern.Split(";"c)
                p = p.Trim()
                If p = "" Then Continue For
                If p = "*.*" Then p = "*"
                parts.Add("^" & Regex.Escape(p).Replace("\*", ".*").Replace("\?", ".") & "$")
            Next
            Dim names As New List(Of String)
            If Directory.Exists(m_path) Then
                ' Directory.GetFiles lists hidden and system files too, so they appear here. The
                ' VB6 file list box leaves them out unless its Hidden or System property is set,
                ' and this stub has no such properties.
                For Each f As String In Directory.GetFiles(m_path)
                    Dim name As String = IO.Path.GetFileName(f)
                    If parts.Exists(Function(r) Regex.IsMatch(name, r, RegexOptions.IgnoreCase)) Then names.Add(name)
                Next
            End If
            names.Sort(StringComparer.OrdinalIgnoreCase)
            BeginUpdate()
            Items.Clear()
            For Each name As String In names
                Items.Add(name)
            Next
            EndUpdate()
        End Sub
    End Class

End Namespace
