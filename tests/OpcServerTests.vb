Option Strict Off
Imports System.IO

''' <summary>OPC server mode, values read from the OPC XML-DA server of the job's machine.</summary>
Public Class OpcServerTests
    ''' <summary>
    ''' Checks that one scan against the OPC XML-DA server stores each parameter's value and shows
    ''' it in the grid. It also checks that only the sample the new reading completes gets a
    ''' JobSample row.
    ''' </summary>
    <Fact>
    Public Sub TickSavesAndShowsTheServersValues()
        TestDb.Fresh("OPCServer")
        TestDb.SeedJobs(1, 2)
        ' With the setting value at 0, the stored readings equal the server's values. The
        ' plant-table tests keep the seeded 10, so there a raw 0.1 becomes 10.1.
        TestDb.Exec("update WoQapParameter set SettingValue = 0")
        ' PC2, the job's second parameter, has its own sample size, 2, and the first reading of a sample.
        TestDb.Exec("update JobParameter set SampleSize = 2 where PartParaCode = 'PC2'")
        ' This seeded 10.1 is the first reading of PC2's two-reading sample, so the scanned value
        ' closes that sample. PC1's sample size is still 5, so its single reading closes nothing.
        TestDb.Exec("insert into JobReading (JobSerialNo, PartParaCode, SampleNo, ReadingSerialNo, Reading, JobStartDate, JobStartTime, ReadingDate, ReadingTime) values (1, 'PC2', 1, 1, 10.1, ?, '08:00:00 AM', ?, '09:00:00 AM')", Today, Today)
        Dim s_Values As String = Path.GetTempFileName()
        ' The keys are the parameter descriptions that SeedJobs gives PC1 and PC2.
        File.WriteAllText(s_Values, "{""Para 1"": 10.123, ""Para 2"": 9.876}")
        ' StartOpc returns only after the server prints its first line, so the URL can be set
        ' right away.
        Dim p As Process = TestDb.StartOpc(s_Values, 8191)
        Try
            TestDb.Exec("update Machine set OPCServerUrl = 'http://127.0.0.1:8191/OPCXMLDA'")
            Using f As New frmReadingData
                f.s_lclJobSerialNo = {"1"}
                TestDb.Open(f)
                TestDb.Scan(f)
                ' Sorting ReadingSerialNo descending puts PC2's new reading (serial 2) ahead of
                ' the seeded 10.1, so r(1) is the scanned value.
                Dim r = TestDb.Rows("select PartParaCode, Reading from JobReading order by PartParaCode, ReadingSerialNo desc")
                Assert.Equal({"PC1 10.123", "PC2 9.876"}, {r(0)(0) & " " & r(0)(1), r(1)(0) & " " & r(1)(1)})
                Assert.Equal({"10.123", "9.876"}, {CStr(f.grdReadings.CellValue(1, "Reading")), CStr(f.grdReadings.CellValue(2, "Reading"))})
                r = TestDb.Rows("select PartParaCode, XBar, SampleRange from JobSample")
                ' The mean is (10.1 + 9.876) / 2 = 9.988, and the range is 10.1 - 9.876 = 0.224.
                Assert.Equal("PC2 9.988 0.224", r(0)(0) & " " & r(0)(1) & " " & r(0)(2))
                Assert.Equal(1, r.Count)
                Assert.Empty(TestDb.Messages)
            End Using
        Finally
            ' This runs in Finally, so the server process is stopped and the values file is
            ' removed even when an assertion fails.
            p.Kill()
            File.Delete(s_Values)
        End Try
    End Sub
End Class
