Option Strict Off
Imports System.IO

''' <summary>Sellanex CSV and Engine CSV files of the share folder become readings.</summary>
Public Class CsvFileTests
    ''' <summary>
    ''' Scan, then one tick, with two files of the open job's part (the first with a zero value, the
    ''' second with one value out of spec and one beyond the reject band) and one file of no part.
    ''' </summary>
    <Theory>
    <InlineData("SellanexCsvFile")>
    <InlineData("SellanexEngineCSVFile")>
    <InlineData("SellanexEngineCSVFile,Ofm")>
    Public Sub ScanTurnsFilesIntoReadings(ByVal s_Mode As String)
        TestDb.Fresh("SellanexCommonFile", s_Mode)
        TestDb.SeedJobs(1, 2)
        TestDb.Exec("update JobParameter set MappedSequence = MappedSequence + 6")
        TestDb.Exec("insert into ConfigurableParameter (RejectReadingPercentage) values (10)")
        Dim s_Share As String = Path.Combine(Path.GetTempPath(), "proread_j3_share")
        Dim s_App As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SellanexCsvFiles")
        For Each s In {s_Share, s_App}
            If Directory.Exists(s) Then Directory.Delete(s, True)
        Next
        Directory.CreateDirectory(s_Share)
        TestDb.Exec("insert into ConfigureFolderPath (PCSFolderpath, ScanningFrequency) values (?, 0)", s_Share)
        ModCommon.g_PartCode = "'P100'"
        ' Values in rows 7 and 8 (setting value 10 is added), column C (Sellanex: time in B6) or D
        ' (Engine: batch in B2, time of the file).
        Dim s_Col As String = If(s_Mode = "SellanexCsvFile", ",,", ",,,")
        For Each s In {"P100_1.csv|0.02|0", "P100_2.csv|1.1|2.5", "X9_1.csv|0|0"}
            Dim a() As String = s.Split("|"c)
            File.WriteAllText(Path.Combine(s_Share, a(0)), "Part,B7" & vbCrLf & "Batch,B7" & vbCrLf & "x" & vbCrLf & "x" & vbCrLf & "x" & vbCrLf &
                              "Date," & Format(Today, "yyyy-MM-dd") & "/10:15:00" & vbCrLf & "P1" & s_Col & a(1) & vbCrLf & "P2" & s_Col & a(2) & vbCrLf)
            File.SetLastWriteTime(Path.Combine(s_Share, a(0)), Now.AddMinutes(-10))
        Next

        Using f As New frmReadingData
            TestDb.Open(f)
            f.ChkBuzzer.Checked = False
            TestDb.Scan(f)
            Assert.Equal("Red", f.grdReadings.Rows(0).Cells("Reading").Style.BackColor.Name)
        End Using

        Dim s_Batch() As String = If(s_Mode = "SellanexCsvFile", {"P100_1", "P100_2"}, {"B7", "B7"})
        Assert.Equal(String.Format("PC1 10.02 {0};PC1 11.1 {1}", s_Batch), String.Join(";", From r As DataRow In TestDb.Rows("select * from JobReading order by Reading") Select r!PartParaCode & " " & r!Reading & " " & r!BatchNo))
        Assert.Equal("PC2 10;PC2 12.5", String.Join(";", From r As DataRow In TestDb.Rows("select * from OutOfSpecJobReading order by Reading") Select r!PartParaCode & " " & r!Reading))
        Assert.Empty(TestDb.Messages)
        ' The Ofm variant stores each reading's distance past the specification limit.
        If s_Mode.EndsWith("Ofm") Then Assert.Equal("0;0.1", String.Join(";", From r As DataRow In TestDb.Rows("select Variation from JobReading where PartParaCode = 'PC1' order by Reading") Select CStr(r!Variation)))
        Dim s_Month As String = Format(Today, "MMMyyyy"), s_Day As String = Today.Day & Today.Month & Today.Year & ".txt"
        Assert.Empty(Directory.GetFiles(s_Share))
        Assert.True(File.Exists(Path.Combine(s_App, "HistoryFiles", "P", s_Month, "P100_2.csv")))
        Assert.Contains("Unscan file name is X9_1.csv", File.ReadAllText(Path.Combine(s_App, "HistoryFiles", "Unscanned", s_Month, s_Day)))
        Assert.True(File.Exists(Path.Combine(s_App, "HistoryFiles", "Unscanned", s_Month, "X9_1.csv")))
        Assert.Contains("Scan CSV File P100_2.csv", File.ReadAllText(Path.Combine(s_App, "LogFiles", s_Day)))
        Assert.Contains("Total Time", File.ReadAllText(Path.Combine(s_App, "ProcessTime", s_Day)))
        Assert.Equal(s_Mode <> "SellanexCsvFile", File.Exists(Path.Combine(s_Share, "ProqmsBackup", s_Month, "P100_1.csv")))

        ' Ofm at precision 1: a whole reading keeps its digits (1 + 10 is stored as 11).
        If s_Mode.EndsWith("Ofm") Then
            TestDb.Exec("update WoQapParameter set PrecisionInd = 1")
            File.WriteAllText(Path.Combine(s_Share, "P100_3.csv"), "Part,B7" & vbCrLf & "Batch,B7" & vbCrLf & "x" & vbCrLf & "x" & vbCrLf & "x" & vbCrLf & "x" & vbCrLf & "P1,,,1" & vbCrLf)
            File.SetLastWriteTime(Path.Combine(s_Share, "P100_3.csv"), Now.AddMinutes(-10))
            Using f As New frmReadingData
                TestDb.Open(f)
                TestDb.Scan(f)
            End Using
            Assert.Equal(11, CDbl(TestDb.Rows("select Reading from JobReading order by ReadingSerialNo desc")(0)("Reading")))
        End If
    End Sub
End Class
