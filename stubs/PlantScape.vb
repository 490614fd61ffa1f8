' Stand-in for prjPlantScape.clsPlantScape, the client of the plant historian (a host that cannot
' be had here). It serves the archived values of a tag from a data file: plantscape.csv beside the
' program, or the file named by the environment variable PROREAD_PLANTSCAPE, with lines
' "tag,yyyy-MM-dd HH:mm:ss,value" written by a test or a trial. Without that file, with no values
' in it, or with no server name, it answers as a server that does not respond.

Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace prjPlantScape

    <ProgId("prjPlantScape.clsPlantScape")>
    Public Class clsPlantScape

        ''' <summary>
        ''' Values of TagName at each step of AverageType ("1 Min", "6 Min", "1 Hr", "8 Hr", "1 Day")
        ''' from the window's end back to its start, newest first: element k is the mean of the
        ''' archived values in the step that ends k steps before the window's end; a step with no
        ''' number gives its last text value (a status) or "". The archive file name is not needed
        ''' here. A server that does not respond gives a single "" instead.
        ''' </summary>
        Public Function RetrieveData(ByVal ServerName As String, ByVal ArchiveFile As String, ByVal DateFrom As Date, ByVal TimeFrom As String, ByVal DateTo As Date, ByVal TimeTo As String, ByVal AverageType As String, ByVal TagName As String) As String()
            Dim notResponding() As String = {""}
            Dim stepMinutes As Integer
            Select Case AverageType
                Case "1 Min" : stepMinutes = 1
                Case "6 Min" : stepMinutes = 6
                Case "1 Hr" : stepMinutes = 60
                Case "8 Hr" : stepMinutes = 480
                Case "1 Day" : stepMinutes = 1440
                Case Else : Return notResponding
            End Select
            Dim path As String = Environment.GetEnvironmentVariable("PROREAD_PLANTSCAPE")
            If String.IsNullOrEmpty(path) Then path = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "plantscape.csv")
            If Trim(ServerName) = "" OrElse Not File.Exists(path) Then Return notResponding

            Dim windowStart As Date = DateFrom.Date.Add(CDate(TimeFrom).TimeOfDay)
            Dim windowEnd As Date = DateTo.Date.Add(CDate(TimeTo).TimeOfDay)
            Dim steps As Integer = CInt(Math.Floor((windowEnd - windowStart).TotalMinutes / stepMinutes))
            If steps < 0 Then Return notResponding
            Dim sums(steps) As Double, counts(steps) As Integer, texts(steps) As String
            Dim anyValue As Boolean = False
            For Each line As String In File.ReadAllLines(path)
                Dim f() As String = line.Split(","c)
                Dim at As Date
                If f.Length < 3 OrElse Not Date.TryParseExact(f(1).Trim(), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, at) Then Continue For
                anyValue = True
                If Not String.Equals(f(0).Trim(), TagName, StringComparison.OrdinalIgnoreCase) Then Continue For
                ' The step k covers (end - (k+1) steps, end - k steps].
                Dim minutesBack As Double = (windowEnd - at).TotalMinutes
                If minutesBack < 0 Then Continue For
                Dim k As Integer = CInt(Math.Floor(minutesBack / stepMinutes))
                If k > steps Then Continue For
                Dim v As Double
                If Double.TryParse(f(2).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then
                    sums(k) += v
                    counts(k) += 1
                Else
                    texts(k) = f(2).Trim()
                End If
            Next
            If Not anyValue Then Return notResponding

            Dim result(steps) As String
            For k As Integer = 0 To steps
                result(k) = If(counts(k) > 0, CStr(sums(k) / counts(k)), If(texts(k), ""))
            Next
            Return result
        End Function

    End Class

End Namespace
