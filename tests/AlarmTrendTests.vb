Option Strict Off

''' <summary>Cell colours and the buzzer, the overdue-sample check, the trend families.</summary>
Public Class AlarmTrendTests

    ''' <summary>Feeds one reading and returns its cell colour and whether the buzzer sounds.</summary>
    Private Shared Function Fed(ByVal f As frmReadingData, ByVal Feed As Action(Of Double), ByVal d_Reading As Double) As String
        Feed(d_Reading)
        Return f.grdReadings.Rows(0).Cells("Reading").Style.BackColor.Name & " " & SamplePipelineTests.Field(f, "b_lclBuzzerPlay")
    End Function

    <Fact>
    Public Sub ColoursBuzzerUntilStoppedAndSampleInSolbetixMode()
        ' Solbetix mode, whose samples name a die code and supervisor.
        TestDb.Fresh("OPCServer", "IsSolbetix")
        SamplePipelineTests.Seed()
        SamplePipelineTests.WithScreen(
            Sub(f, Feed)
                Assert.True(f.ChkBuzzer.Checked)
                ' Offsets from the setting value 10; control limits 9.5-10.5, spec 9-11. Red, then
                ' stopped by its button; yellow, then F12 in the grid; red, then unticking.
                Assert.Equal("Lime False", Fed(f, Feed, 0))
                Assert.Equal("Red True", Fed(f, Feed, 1.5))
                TestDb.Fire(f, "btnStopBuzzer_Click")
                Assert.Equal("Yellow True", Fed(f, Feed, 0.7))
                SamplePipelineTests.Invoke(f.grdReadings, "OnKeyDown", New KeyEventArgs(Keys.F12))
                Assert.Equal("Lime False", Fed(f, Feed, -0.2))
                Assert.Equal("Red True", Fed(f, Feed, -2))
                f.ChkBuzzer.Checked = False
                Assert.False(SamplePipelineTests.Field(f, "b_lclBuzzerPlay"))
            End Sub)
        Assert.Empty(TestDb.Messages)
        Assert.Equal(1, TestDb.Rows("Select 1 from JobSample").Count)
    End Sub

    <Fact>
    Public Sub OverdueSampleRaisesItsMessageForEachParameter()
        TestDb.Fresh("OPCServer", "CriticalParaMonitor")
        TestDb.SeedJobs(1, 2)
        TestDb.Exec("update Machine set OPCServerUrl = ?", "http://127.0.0.1:8214/OPCXMLDA")
        TestDb.Exec("update WoQapParameter set SampleFrequency = 0")
        TestDb.Exec("insert into Users values ('SV1', 'SUPER')")
        ' Both samples are due at once; after that only PC2 gets readings, so only PC2 is due again.
        SamplePipelineTests.WithScreen(Sub(f, Feed)
                                           Feed(0)
                                           Feed(0)
                                       End Sub, "Para 2")
        Assert.Equal({"PC1", "PC2", "PC2"}, TestDb.Rows("Select Message from Messages").Cast(Of DataRow).Select(Function(r) Left(r(0), 3)).OrderBy(Function(s) s))
    End Sub

    ''' <summary>
    ''' Samples of two ("mean/range" offsets from 10) under fixed limits (mean 9.5-10.5, range 0-1) and
    ''' the rule flags of SamplePipelineTests.Settings; each trend in s_Trends gets its corrective
    ''' action (one written -N none), updated from its Trends row (the unmanned path through the
    ''' analyser's result), and each sample is stored with no error shown; the job on machine s_Machine.
    ''' </summary>
    <Theory>
    <InlineData("NNNNNNNNNNNNNNNNNNNNNNNNNN", "0.7/0.2 0/1.2", "2 3")>
    <InlineData("NNNNNNNNNNNNNNNNNNNNNNNNNN", "0.7/0.2 0/1.2", "2 3", "M'1")>
    <InlineData("NNNYYNNNNNNNNNNNNNNNNNNNNN", "0.3/0.1 0.2/0.2 0.1/0.3 0/0.4 -0.1/0.5 -0.2/0.6 -0.3/0.7", "5 6")>
    <InlineData("NNNNNNYNNYNNNNNNNNNNNNNNNN", "0.1/0.2 0.1/0.2 0.1/0.2 0.1/0.2 0.1/0.2 0.1/0.2 0.1/0.2", "8 11")>
    <InlineData("NNNNNNNNNNYNNNNNNNNNNNNNNN", "0/0.5 0/0.5 0/0.5 0/0.5", "12")>
    <InlineData("NNNNNNNNNNNNYNNNNNNNNNNNNN", "0.4/0.2 0.4/0.2", "18")>
    <InlineData("NNNNNNNNNNNNNNNYNNNNNNNNNN", "0/0.9 0/0.9", "24 28")>
    <InlineData("NNNNNNNNNNNNNNNNNYNNNNNNNN", "0/0.2 0/0.2 0/0.2 0/0.2 0/0.2 0/0.2 0/0.2 0/0.2 0/0.2 0/0.8 0/0.2", "-21")>
    Public Sub TrendFamiliesRaiseTheirCorrectiveActions(ByVal s_Flags As String, ByVal s_Samples As String, ByVal s_Trends As String, Optional ByVal s_Machine As String = "M1")
        TestDb.Fresh("OPCServer")
        SamplePipelineTests.Seed()
        TestDb.Exec("update Machine, Job, JobParameter set Machine.MachineNo = ?, Job.MachineNo = ?, JobParameter.MachineNo = ?", s_Machine, s_Machine, s_Machine)
        TestDb.Exec("update JobParameter set ReCalcLimitAfterSamples = 0, SampleSize = 2")
        SamplePipelineTests.Settings(s_Flags)
        TestDb.Exec("update XBarSettings set RaisePpkTrend = ?", If(s_Trends.Contains("28"), "Y", "N"))
        TestDb.Exec("delete from Trends")
        For i As Integer = 1 To 28
            TestDb.Exec("insert into Trends values (?, 'Act', 'RC')", i)
        Next
        SamplePipelineTests.WithScreen(Sub(f, Feed)
                                           f.ChkBuzzer.Checked = False
                                           For Each s_Sample In s_Samples.Split(" "c)
                                               Dim d() As Double = s_Sample.Split("/"c).Select(Function(x) Val(x)).ToArray()
                                               Feed(d(0) - d(1) / 2)
                                               Feed(d(0) + d(1) / 2)
                                           Next
                                       End Sub)
        For Each s_Trend In s_Trends.Split(" "c)
            ' A trend written -N must not be raised.
            Dim r = TestDb.Rows("Select 1 from CorrectiveAction where Trend = ? and RootCause = 'RC'", Math.Abs(CInt(s_Trend)))
            If s_Trend.StartsWith("-") Then Assert.Empty(r) Else Assert.NotEmpty(r)
        Next
        Assert.Equal(s_Samples.Split(" "c).Length, TestDb.Rows("Select 1 from JobSample where MachineNo = ?", s_Machine).Count)
        Assert.Empty(TestDb.Messages)
    End Sub
End Class
