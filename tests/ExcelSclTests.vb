Option Strict Off
Imports System.IO
Imports System.Reflection

''' <summary>CMM sheets in the ticked share folders become readings (Excel SCL mode).</summary>
Public Class ExcelSclTests
    ' tests/data/cmm1.xls (made with python3-xlwt) is a CMM1 sheet: batch A1, date/time G5, part B8 (P100),
    ' machine F10 (M1), readings F12 and F13; cmm3.xls a CMM3 sheet: machine I1 (M1), date A2, part B6
    ' (P100), readings B12 and B13. Each put in the other's folder has no part in the cell that folder reads.
    <Fact>
    Public Sub ScanSavesReadingsFillsTabsAndMovesFiles()
        TestDb.Fresh("SellanexCommonFile", "ExcelSCL")
        TestDb.SeedJobs(1, 2)
        TestDb.Exec("update JobParameter set MappedSequence = MappedSequence + 11")
        TestDb.Exec("update WoQapParameter set PrecisionInd = 1 where PartParaCode = 'PC2'")
        Dim s_Share As String = Path.Combine(Path.GetTempPath(), "proread_j4")
        Dim s_App As String = Path.Combine(Path.GetDirectoryName(GetType(frmReadingData).Assembly.Location), "SCLExcelFiles")
        If Directory.Exists(s_Share) Then Directory.Delete(s_Share, True)
        If Directory.Exists(s_App) Then Directory.Delete(s_App, True)
        For Each s In {"CMM1\good1.xls|cmm1", "CMM1\nopart1.xls|cmm3", "CMM3\good3.xls|cmm3", "CMM3\nopart3.xls|cmm1"}
            Dim s_File As String = Path.Combine(s_Share, s.Split("|"c)(0).Replace("\"c, "/"c))
            Directory.CreateDirectory(Path.GetDirectoryName(s_File))
            File.Copy(Path.Combine(TestDb.Repo, "tests", "data", s.Split("|"c)(1) & ".xls"), s_File)
            File.SetLastWriteTime(s_File, Now.AddMinutes(-10))
        Next
        ' The ticked folders as frmPartSelection hands them on, Windows paths ending in \CMM1 and \CMM3.
        ModCommon.g_PartCode = s_Share & "\CMM1," & s_Share & "\CMM3"

        Using f As New frmReadingData
            TestDb.Open(f)
            TestDb.Scan(f)

            Assert.Empty(TestDb.Messages)
            Dim grids() As DataGridView = GetType(frmReadingData).GetField("DgvFileStatus", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
            For i As Integer = 0 To 1
                Assert.Equal("CMM" & (2 * i + 1), f.SSTFileStatus.TabPages(i).Text)
                Assert.Equal({"All Files - 2", "Scanned Files - 1", "Unscanned Files - 1"}, grids(i).Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
                Assert.Equal("nopart" & (2 * i + 1) & ".xls", grids(i).Rows(0).Cells("AFile").Value)
            Next
        End Using

        ' Setting value 10 added, rounded to the parameter's precision + 1 decimals (3 + 1, 1 + 1).
        Assert.Equal({"good1 PC1 10.0123", "good1 PC2 9.98", "good3 PC1 10.0346", "good3 PC2 10.05"},
                     TestDb.Rows("select RollNo, PartParaCode, Reading from JobReading order by RollNo, PartParaCode").Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & r(2)))
        Assert.Equal(2, TestDb.Rows("select * from ScanUnscanFile where ScanFile = ''").Count)
        Dim s_Month As String = Format(Now, "MMMyyyy")
        Assert.True(File.Exists(Path.Combine(s_App, "HistoryFiles", "CMM1", "P100", s_Month, "good1.xls")))
        Assert.True(File.Exists(Path.Combine(s_App, "HistoryFiles", "Unscanned", "CMM3", s_Month, "nopart3.xls")))
        Assert.Empty(Directory.GetFiles(s_Share, "*", SearchOption.AllDirectories))
    End Sub

    ''' <summary>Started again the same day, a folder's tab shows its one file of the day.</summary>
    <Fact>
    Public Sub DaysOneFileShownOnStart()
        TestDb.Fresh("SellanexCommonFile", "ExcelSCL")
        TestDb.Exec("insert into ScanUnscanFile values ('CMM1', ?, ?, '08:00:00 AM', 'a.xls', 'a.xls', '')", ModCommon.gblLocalHostName, Today)
        ModCommon.g_PartCode = "C:\CMM1"
        Using f As New frmReadingData
            TestDb.Open(f)
            Dim g As DataGridView = GetType(frmReadingData).GetField("DgvFileStatus", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)(0)
            Assert.Equal({"All Files - 1", "Scanned Files - 1", "Unscanned Files - 0"}, g.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
            Assert.Equal("a.xls", g.Rows(0).Cells("AFile").Value)
        End Using
    End Sub
End Class
