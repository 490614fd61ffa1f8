Option Strict Off
Imports System.IO
Imports System.Reflection

''' <summary>Readings through the OPC mode into samples, limits, capability, trends and alarms.</summary>
Public Class SamplePipelineTests
    Private Const Port As Integer = 8214

    Friend Shared Sub Seed(Optional ByVal i_Params As Integer = 1)
        TestDb.SeedJobs(1, i_Params)
        TestDb.Exec("update JobParameter set ReCalcLimitAfterSamples = 5")
        TestDb.Exec("update Machine set OPCServerUrl = ?", "http://127.0.0.1:" & Port & "/OPCXMLDA")
        ' Flags in column order, PointsOutsideLimitMean to LessThanMeanRangeLevel2: limits, up mean.
        Settings("YNYNNNNNNNNNNNNNNNNNNNNNNN")
        TestDb.Exec("insert into Trends values (1, '', ''), (4, '', '')")
    End Sub

    ''' <summary>This station's trend settings: Cpk/Ppk limits 1.33, the 26 rule flags as Y/N letters, runs of 7.</summary>
    Friend Shared Sub Settings(ByVal s_Flags As String)
        TestDb.Exec("delete from XBarSettings")
        TestDb.Exec("insert into XBarSettings values (?, 1.33, 1.33, 'N', 'N', 'N', '" & String.Join("', '", s_Flags.Select(Function(c) CStr(c))) & "', 7, 7, 7, 7)", ModCommon.gblLocalHostName)
    End Sub

    Friend Shared Function Invoke(ByVal o As Object, ByVal s_Name As String, ParamArray a() As Object) As Object
        Return o.GetType().GetMethod(s_Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(o, a)
    End Function

    Friend Shared Function Field(ByVal o As Object, ByVal s_Name As String) As Object
        Return o.GetType().GetField(s_Name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(o)
    End Function

    ''' <summary>
    ''' The reading screen on job 1 in OPC mode after Scan, given to a_Test with a feed that serves one
    ''' reading of each of s_Items (Para 1 when none) from this test's OPC stand-in and lets the timer read it.
    ''' </summary>
    Friend Shared Sub WithScreen(ByVal a_Test As Action(Of frmReadingData, Action(Of Double)), ParamArray s_Items() As String)
        If s_Items.Length = 0 Then s_Items = {"Para 1"}
        Dim s_Values As String = Path.GetTempFileName()
        Dim p As Process = TestDb.StartOpc(s_Values, Port)
        Try
            Using f As New frmReadingData
                f.s_lclJobSerialNo = {"1"}
                TestDb.Open(f)
                f.cmdScan.PerformClick()
                a_Test(f, Sub(d_Reading)
                              File.WriteAllText(s_Values, "{" & String.Join(", ", s_Items.Select(Function(s) """" & s & """: " & d_Reading.ToString(Globalization.CultureInfo.InvariantCulture))) & "}")
                              If f.tmrSFrequency.Enabled Then TestDb.Fire(f, "tmrSFrequency_Tick")
                          End Sub)
            End Using
        Finally
            p.Kill()
            File.Delete(s_Values)
        End Try
    End Sub

    <Fact>
    Public Sub ReadingsFillSamplesLimitsCapabilityAndTrends()
        TestDb.Fresh("OPCServer")
        Seed(2)
        ' PC2 is read singly: each reading is its own sample, under the moving-range constants.
        TestDb.Exec("update JobParameter set SampleSize = 1 where PartParaCode = 'PC2'")
        ' Seven samples of five, each mean 0.05 above the one before, range 0.2.
        Dim d_Offsets() As Double = {-0.1, 0, 0.1, 0.05, -0.05}
        WithScreen(Sub(f, Feed)
                       f.ChkBuzzer.Checked = False
                       For i As Integer = 0 To 34
                           Feed(0.05 * (i \ 5) + d_Offsets(i Mod 5))
                       Next
                   End Sub, "Para 1", "Para 2")
        Assert.Empty(TestDb.Messages)
        Dim r As DataRowCollection = TestDb.Rows("Select SampleNo, XBar, SampleRange, LCLx, UCLx, Cp, Cpk, Pp, Ppk from JobSample where PartParaCode = 'PC2' order by SampleNo")
        Assert.Equal(35, r.Count)
        ' Sample 5 is reading 9.95 with range 0; the limits are the first five readings' mean 10 (R-bar 0),
        ' Pp = Ppk = 2 / (6 s) with s = sqrt(0.025 / 4) of those readings.
        Assert.Equal({9.95, 0, 10, 10, 0, 0, 4.2164, 4.2164}, r(4).ItemArray.Skip(1).Select(Function(v) CDbl(v)))
        r = TestDb.Rows("Select SampleNo, XBar, SampleRange, LCLx, UCLx, Cp, Cpk from JobSample where PartParaCode = 'PC1' order by SampleNo")
        Assert.Equal(7, r.Count)
        ' Sample 5: X-bar 10.2, range 0.2; X-double-bar (10+10.05+...+10.2)/5 = 10.1, R-bar 0.2,
        ' limits 10.1 -/+ 0.577 * 0.2.
        Assert.Equal(10.2, r(4)("XBar"), 4)
        Assert.Equal(0.2, r(4)("SampleRange"), 4)
        Assert.Equal(10.1 - 0.1154, r(4)("LCLx"), 4)
        Assert.Equal(10.1 + 0.1154, r(4)("UCLx"), 4)
        ' sigma = R-bar / d2 = 0.2 / 2.326: Cp = 2 / (6 sigma), Cpk = (11 - 10.1) / (3 sigma).
        Assert.Equal(3.8767, r(4)("Cp"), 4)
        Assert.Equal(3.489, r(4)("Cpk"), 4)
        Dim c As DataRowCollection = TestDb.Rows("Select Trend, SampleNo from CorrectiveAction where Trend = 4")
        Assert.Equal(1, c.Count)
        Assert.Equal(7, c(0)("SampleNo"))
    End Sub

    <Fact>
    Public Sub OfmStoresEachReadingOnce()
        TestDb.Fresh("OPCServer", "Ofm")
        Seed()
        WithScreen(Sub(f, Feed)
                       f.ChkBuzzer.Checked = False
                       Feed(0)
                       Feed(1.2)
                   End Sub)
        Assert.Equal("10;11.2", String.Join(";", From r As DataRow In TestDb.Rows("select Reading from JobReading order by ReadingSerialNo") Select CStr(r!Reading)))
        ' One corrective action for the out-of-spec reading.
        Assert.Equal(1, TestDb.Rows("select * from CorrectiveAction").Count)
    End Sub

    <Fact>
    Public Sub LastSamplePpIsZeroWithoutSpread()
        TestDb.Fresh("OPCServer")
        Seed()
        TestDb.Exec("update JobParameter set SampleSize = 2, CpkPpkLastSamples = 1")
        WithScreen(Sub(f, Feed)
                       For Each d As Double In {-0.5, 0.5, 0, 0}
                           Feed(d)
                       Next
                   End Sub)
        ' Pp over the last sample only: 2 / (6 s) for sample 1 (9.5, 10.5), 0 for sample 2 (10, 10).
        Assert.Equal({0.4714, 0}, From r As DataRow In TestDb.Rows("select Pp from JobSample order by SampleNo") Select CDbl(r!Pp))
    End Sub
End Class
