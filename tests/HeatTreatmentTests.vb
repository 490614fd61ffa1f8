Option Strict Off
Imports System.IO

''' <summary>Heat treatment readings pulled from the plant historian on Scan.</summary>
Public Class HeatTreatmentTests
    ''' <summary>Open jobs 1 (tags PC1, PC2; samples of 2) and 2 (tag PC2; samples of 3), the historian holding s_Lines and averaging over s_AverageType; Scan and one poll.</summary>
    Private Shared Function Scan(ByVal s_AverageType As String, ByVal s_LastAccess As Object, ParamArray s_Lines() As String) As frmReadingData
        TestDb.Fresh("SellanexCommonFile", "HeatTreatment")
        TestDb.SeedJobs(2, 2)
        TestDb.Exec("delete from JobParameter where JobSerialNo = 2 and PartParaCode = 'PC1'")
        TestDb.Exec("update JobParameter set SampleSize = JobSerialNo + 1")
        TestDb.Exec("update Company set ServerName = 'PHT1', AverageType = ?, LastAccessDate = ?", s_AverageType, s_LastAccess)
        Dim s_File As String = Path.Combine(Path.GetTempPath(), TestDb.Name & ".csv")
        File.WriteAllLines(s_File, s_Lines)
        Environment.SetEnvironmentVariable("PROREAD_PLANTSCAPE", s_File)
        Dim f As New frmReadingData
        TestDb.Open(f)
        TestDb.Scan(f)
        Return f
    End Function

    <Fact>
    Public Sub ScanSavesHistorianValuesAndMovesLastAccessDate()
        Dim s_At = Function(i As Integer) Format(Now.AddMinutes(i - 6), "yyyy-MM-dd HH:mm:00")
        Using f = Scan("1 Min", Format(Now.AddMinutes(-10), "dd-MMM-yyyy hh:mm:00 tt"), "PC1," & s_At(0) & ",0.2", "PC1," & s_At(1) & ",0.4",
                       "PC2," & s_At(0) & ",-0.1", "PC2," & s_At(1) & ",0.3", "PC2," & s_At(2) & ",0.4")
        End Using
        Assert.Equal({"1|PC1|1|10.2", "1|PC1|1|10.4", "1|PC2|1|9.9", "1|PC2|1|10.3", "1|PC2|2|10.4", "2|PC2|1|9.9", "2|PC2|1|10.3", "2|PC2|1|10.4"},
                     TestDb.Rows("Select JobSerialNo, PartParaCode, SampleNo, Reading from JobReading order by 1, 2, 3, ReadingSerialNo").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        ' Each sample is closed on its own job: X-bar and range of its own readings.
        Assert.Equal({"1|PC1|10.3|0.2", "1|PC2|10.1|0.4", "2|PC2|10.2|0.5"},
                     TestDb.Rows("Select JobSerialNo, PartParaCode, round(XBar, 3), round(SampleRange, 3) from JobSample order by 1, 2").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        Assert.True(CDate(TestDb.Rows("Select LastAccessDate from Company")(0)(0)) > Now.AddMinutes(-2))
        Assert.Empty(TestDb.Messages)
    End Sub

    <Fact>
    Public Sub NoValuesBlinkTheServerMessage()
        Using f = Scan("1 Min", DBNull.Value)
            Assert.True(f.lblServer.Visible And f.tmrBlink.Enabled)
            Assert.Equal(ModCommon.objLanguage.GetResString(4070), f.lblServer.Text)
        End Using
        Assert.Equal(1, TestDb.Rows("Select * from TrapPlantScape where ServerName = 'PHT1'").Count)
    End Sub

    <Fact>
    Public Sub FewerValuesThanTheWindowHoldAreTimedBackFromItsEnd()
        ' A 10-minute window counts as 2 steps of 6 minutes, a full answer as 3 values (the last at its start); the historian gives 2.
        Dim s_At = Function(i As Integer) Format(Now.AddMinutes(i), "yyyy-MM-dd HH:mm:00")
        Using f = Scan("6 Min", Format(Now.AddMinutes(-10), "dd-MMM-yyyy hh:mm:00 tt"), "PC2," & s_At(-7) & ",0.1", "PC2," & s_At(-1) & ",0.3")
        End Using
        ' Newest value at the window end, the other one step before it; RequestTime 1 adds 1 minute and takes off txtDisplayHr's 2.
        Dim d_End As Date = CDate(TestDb.Rows("Select LastAccessDate from Company")(0)(0))
        Assert.Equal({"10.1|" & Format(d_End.AddMinutes(-7), "dd-MM-yyyy HH:mm"), "10.3|" & Format(d_End.AddMinutes(-1), "dd-MM-yyyy HH:mm")},
                     TestDb.Rows("Select Reading, ReadingDate, ReadingTime from JobReading where JobSerialNo = 1 and PartParaCode = 'PC2' order by ReadingSerialNo").Cast(Of DataRow).Select(Function(r) r(0) & "|" & Format(CDate(r(1)).Date.Add(CDate(r(2)).TimeOfDay), "dd-MM-yyyy HH:mm")))
    End Sub
End Class
