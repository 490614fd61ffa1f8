Option Strict Off
Imports System.IO
Imports System.Reflection

''' <summary>J5: heat treatment readings pulled from the plant historian on Scan.</summary>
Public Class HeatTreatmentTests
    ''' <summary>An open job with tags PC1 and PC2, the historian holding s_Lines; Scan and one poll.</summary>
    Private Shared Function Scan(ByVal s_LastAccess As Object, ParamArray s_Lines() As String) As frmReadingData
        TestDb.Fresh("SellanexCommonFile", "HeatTreatment")
        TestDb.SeedJobs(1, 2)
        TestDb.Exec("update Company set ServerName = 'PHT1', AverageType = '1 Min', LastAccessDate = ?", s_LastAccess)
        Dim s_File As String = Path.Combine(Path.GetTempPath(), TestDb.Name & ".csv")
        File.WriteAllLines(s_File, s_Lines)
        Environment.SetEnvironmentVariable("PROREAD_PLANTSCAPE", s_File)
        Dim f As New frmReadingData
        f.Show()
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        Tick(f, "tmrToFillGrid_Tick")
        f.cmdScan.PerformClick()
        Tick(f, "tmrSFrequency_Tick")
        Return f
    End Function

    Private Shared Sub Tick(ByVal f As frmReadingData, ByVal s_Handler As String)
        GetType(frmReadingData).GetMethod(s_Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub ScanSavesHistorianValuesAndMovesLastAccessDate()
        Dim s_At As String = Format(Now.AddMinutes(-5), "yyyy-MM-dd HH:mm:00")
        Using f = Scan(Format(Now.AddMinutes(-10), "dd-MMM-yyyy hh:mm:00 tt"), "PC1," & s_At & ",0.2", "PC2," & s_At & ",-0.1")
        End Using
        Assert.Equal({"PC1|10.2", "PC2|9.9"}, TestDb.Rows("Select PartParaCode, Reading from JobReading order by PartParaCode").Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
        Assert.True(CDate(TestDb.Rows("Select LastAccessDate from Company")(0)(0)) > Now.AddMinutes(-2))
        Assert.Empty(TestDb.Messages)
    End Sub

    <Fact>
    Public Sub NoValuesBlinkTheServerMessage()
        Using f = Scan(DBNull.Value)
            Assert.True(f.lblServer.Visible And f.tmrBlink.Enabled)
            Assert.Equal(ModCommon.objLanguage.GetResString(4070), f.lblServer.Text)
        End Using
        Assert.Equal(1, TestDb.Rows("Select * from TrapPlantScape where ServerName = 'PHT1'").Count)
    End Sub
End Class
