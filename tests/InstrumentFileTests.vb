Option Strict Off
Imports System.IO

''' <summary>Mirabex PFocus and WhirlPool: instrument files of a ticked job become readings.</summary>
Public Class InstrumentFileTests
    ''' <summary>i_Jobs ticked jobs whose parameters read instrument s_Instrument through interface s_Interface, the instrument's folder (name after a backslash, as the code cuts it) last scanned at s_LastScan.</summary>
    Private Function Setup(ByVal s_Interface As String, ByVal s_Instrument As String, ByVal s_LastScan As String, ByVal i_Map1 As Integer, ByVal i_Map2 As Integer, Optional ByVal i_Jobs As Integer = 1) As String
        TestDb.SeedJobs(i_Jobs, 2)
        TestDb.Exec("insert into InstrumentInterface (InterfaceCode) values (?)", s_Interface)
        TestDb.Exec("insert into InstrumentType (InstrumentType, InterfaceCode) values ('IT1', ?)", s_Interface)
        TestDb.Exec("update JobParameter set InstrumentNo = ?, InstrumentType = 'IT1'", s_Instrument)
        TestDb.Exec("update JobParameter set MappedSequence = ? where PartParaCode = 'PC1'", i_Map1)
        TestDb.Exec("update JobParameter set MappedSequence = ? where PartParaCode = 'PC2'", i_Map2)
        Dim s_Dir As String = Path.Combine(Path.GetTempPath(), TestDb.Name)
        If Directory.Exists(s_Dir) Then Directory.Delete(s_Dir, True)
        Directory.CreateDirectory(Path.Combine(s_Dir, s_Instrument))
        Dim s_History As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HistoryFiles")
        If Directory.Exists(s_History) Then Directory.Delete(s_History, True)
        TestDb.Exec("insert into ConfigureFolderPath (PCSFolderpath, ScanningFrequency, LastScanDateTime) values (?, 1, ?)", s_Dir & "\" & s_Instrument, CDate(s_LastScan))
        Return Path.Combine(s_Dir, s_Instrument)
    End Function

    ''' <summary>Opens the reading screen on jobs 1 to i_Jobs (activation, then the grid timer it starts), clicks Scan and lets the scan timer tick.</summary>
    Private Sub Scan(Optional ByVal i_Jobs As Integer = 1)
        Dim f As New frmReadingData
        f.s_lclJobSerialNo = Enumerable.Range(1, i_Jobs).Select(Function(n) CStr(n)).ToArray()
        TestDb.Open(f)
        TestDb.Scan(f)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub PFocusFileOfTodayBecomesReadings()
        TestDb.Fresh("MirabexPFocus")
        Dim s_Folder As String = Setup("PFOCUS", "PF01", Format(Today, "MM/dd/yyyy") & " 09:00:00 AM", 141, 141)
        ' Records on every other line: the value (two decimals implied) at 141, the parameter
        ' selector at 170 (0 the first parameter), "date:time" at 177 and the batch at 222.
        Dim s_Lines As New List(Of String)
        For Each o In {New Object() {1, "00000", "08:30:00", "B0"}, New Object() {2, "00000", "09:05:00", "B1"}, New Object() {3, "00001", "09:10:00", "B2"}, New Object() {0, "00001", "09:15:00", "B3"}}
            s_Lines.Add(Space(140) & Format(o(0), "000000") & Space(23) & o(1) & Space(2) & Format(Today, "MM/dd/yyyy") & ":" & o(2) & Space(26) & o(3))
            s_Lines.Add("")
        Next
        File.WriteAllLines(Path.Combine(s_Folder, Format(Today, "ddMyyyy") & ".txt"), s_Lines)

        Scan()

        Dim r = TestDb.Rows("select PartParaCode, Reading, ReadingTime, BatchNo from JobReading order by PartParaCode")
        Assert.Equal(2, r.Count)
        Assert.Equal({"PC1", "10.02", "09:05:00 AM", "B1"}, {r(0)(0), CStr(r(0)(1)), r(0)(2), Trim(r(0)(3))})
        Assert.Equal({"PC2", "10.03", "09:10:00 AM", "B2"}, {r(1)(0), CStr(r(1)(1)), r(1)(2), Trim(r(1)(3))})
        ' A zero is logged out of spec with its own value, not PC2's previous one.
        Assert.Equal("PC2 10", String.Join(";", From x As DataRow In TestDb.Rows("select * from OutOfSpecJobReading") Select x!PartParaCode & " " & x!Reading))
        Assert.Equal(CDate(Format(Today, "MM/dd/yyyy") & " 09:10:00 AM"), TestDb.Rows("select LastScanDateTime from ConfigureFolderPath")(0)(0))
        Assert.Single(Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HistoryFiles", "PF01", Format(Today, "MMMyyyy"))))
        Assert.Empty(TestDb.Messages)
    End Sub

    <Fact>
    Public Sub TxtWabcFileOfTodayBecomesReadings()
        TestDb.Fresh("MirabexPFocus")
        ' Six jobs on the instrument: the progress bar stays within its maximum up to the last one.
        Dim s_Folder As String = Setup("TXTWABC", "TXTWABC", Format(Today, "MM/dd/yyyy") & " 09:00:00 AM", 3, 4, 6)
        ' Today's file, named d.M.yyyy: a header line, then tab-separated rows of date (d.M.yyyy),
        ' time and one value per parameter.
        Dim s_Today As String = Format(Today, "d.M.yyyy")
        File.WriteAllLines(Path.Combine(s_Folder, s_Today & ".txt"), {"Date" & vbTab & "Time" & vbTab & "A" & vbTab & "B", s_Today & vbTab & "09:05:00" & vbTab & "0.02" & vbTab & "0.03"})

        Scan(6)

        Assert.Equal({1, 2, 3, 4, 5, 6}, TestDb.Rows("select distinct JobSerialNo from JobReading order by JobSerialNo").Cast(Of DataRow).Select(Function(x) CInt(x(0))))
        Dim r = TestDb.Rows("select PartParaCode, Reading, ReadingDate from JobReading where JobSerialNo = 1 order by PartParaCode")
        Dim d_Read As Date = Today.AddHours(9).AddMinutes(5)
        Assert.Equal({"PC1 10.02 " & d_Read, "PC2 10.03 " & d_Read}, r.Cast(Of DataRow).Select(Function(x) x(0) & " " & CStr(x(1)) & " " & CDate(x(2))))
        Assert.Equal(d_Read, TestDb.Rows("select LastScanDateTime from ConfigureFolderPath")(0)(0))
        Assert.Empty(TestDb.Messages)
    End Sub

    <Fact>
    Public Sub WhirlPoolXlsRowsAfterTheLastScanBecomeReadings()
        ' The code reads its dates back with AM/PM, as under US regional settings.
        Dim c_Culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            TestDb.Fresh("SellanexCommonFile", "WhirlPool")
            ' run1: rows of 15 March 2024 at 08:30, 09:05 and 09:10 (day, month, year, hour, minute,
            ' second), readings 0.01/0.02, 0.03/0.04, 0.05/0.06 in columns 7 and 8; run2, written
            ' later (listed first here, and first as text): a row of 1 October 2024 08:15, 0.07/0.08.
            Dim s_Folder As String = Setup("MDLINK", "WP01", "03/15/2024 09:00:00 AM", 7, 8)
            For Each s In {"whirlpool.xls|run1.xls|3/15/2024 9:15 AM", "whirlpool2.xls|run2.xls|10/1/2024 8:20 AM"}
                Dim a() As String = s.Split("|"c)
                File.Copy(Path.Combine(TestDb.Repo, "tests", "data", a(0)), Path.Combine(s_Folder, a(1)))
                File.SetLastWriteTime(Path.Combine(s_Folder, a(1)), CDate(a(2)))
            Next

            Scan()

            Dim r = TestDb.Rows("select PartParaCode, Reading from JobReading order by ReadingDate, ReadingTime, PartParaCode")
            Assert.Equal({"PC1 10.03", "PC2 10.04", "PC1 10.05", "PC2 10.06", "PC1 10.07", "PC2 10.08"}, r.Cast(Of DataRow).Select(Function(x) x(0) & " " & CStr(x(1))))
            ' Oldest file first: the last scan ends at the newest row.
            Assert.Equal(#10/1/2024 8:15:00 AM#, TestDb.Rows("select LastScanDateTime from ConfigureFolderPath")(0)(0))
            Assert.Empty(Directory.GetFiles(s_Folder))
            Assert.Equal(4, Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HistoryFiles", "WP01", Format(Today, "MMMyyyy"))).Length)
            Assert.Empty(TestDb.Messages)

            ' run1.xls written again this month goes to a subfolder of the month named from the time.
            Dim s_Month As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HistoryFiles", "WP01", Format(Today, "MMMyyyy"))
            File.Copy(Path.Combine(TestDb.Repo, "tests", "data", "whirlpool.xls"), Path.Combine(s_Folder, "run1.xls"))
            File.SetLastWriteTime(Path.Combine(s_Folder, "run1.xls"), Now.AddMinutes(-10))
            Scan()
            Assert.Empty(Directory.GetFiles(s_Folder))
            Assert.Equal(2, Directory.GetFiles(s_Month, "run1.xls", SearchOption.AllDirectories).Length)
            Assert.Empty(TestDb.Messages)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = c_Culture
        End Try
    End Sub
End Class
