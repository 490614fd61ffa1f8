Option Strict Off

''' <summary>The reading screen's load and refresh (frmReadingData).</summary>
Public Class ReadingScreenTests
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub RefreshShowsLastReadingSampleAndReadingNumbers(ByVal b_Ofm As Boolean)
        TestDb.Fresh("SellanexCommonFile", "SellanexEngineCSVFile", If(b_Ofm, "Ofm", ""))
        TestDb.SeedJobs(2, 3)
        TestDb.Exec("insert into ConfigureFolderPath (PCSFolderpath, ScanningFrequency) values (?, 1)", IO.Path.GetTempPath())
        For n = 1 To 2
            TestDb.Exec("insert into JobReading (JobSerialNo, PartParaCode, SampleNo, ReadingSerialNo, Reading, Variation) values (1, 'PC2', 1, ?, ?, ?)", n, 9.9 + n / 10, n / 100)
        Next
        ' Job 2's PC3 has moved on to a second sample, with no sample closed yet.
        For Each a In {New Object() {1, 1, 9.8}, New Object() {1, 2, 9.9}, New Object() {2, 1, 10.2}}
            TestDb.Exec("insert into JobReading (JobSerialNo, PartParaCode, SampleNo, ReadingSerialNo, Reading) values (2, 'PC3', ?, ?, ?)", a(0), a(1), a(2))
        Next
        TestDb.Exec("update WoQapParameter set CriticalInd = 'C' where PartParaCode = 'PC1'")
        ModCommon.g_PartCode = "'P100'"
        Using f As New frmReadingData
            TestDb.Open(f)
            Dim g = f.grdReadings
            Assert.Equal(6, g.RowCount)
            ' Rows of job 2 come first; row 5 is job 1's PC2.
            Assert.Equal({"PC2 || Para 2", "10.1", "1", "2/5"}, {g.get_CellValue(5, "Parameter"), CStr(g.get_CellValue(5, "Reading")), CStr(g.get_CellValue(5, "SampleNo")), g.get_CellValue(5, "ReadingNo")})
            Assert.Equal({"0", "", "0/5"}, {CStr(g.get_CellValue(1, "Reading")), CStr(g.get_CellValue(1, "SampleNo")), g.get_CellValue(1, "ReadingNo")})
            ' Row 3, job 2's PC3, shows the highest sample's last reading.
            Assert.Equal({"PC3 || Para 3", "10.2", "2", "1/5"}, {g.get_CellValue(3, "Parameter"), CStr(g.get_CellValue(3, "Reading")), CStr(g.get_CellValue(3, "SampleNo")), g.get_CellValue(3, "ReadingNo")})
            ' The Ofm variant adds the last reading's stored variation.
            If b_Ofm Then Assert.Equal({"0.02", "0"}, {CStr(g.get_CellValue(5, "Variation")), CStr(g.get_CellValue(1, "Variation"))})
            Assert.Empty(TestDb.Messages)
        End Using
    End Sub
End Class
