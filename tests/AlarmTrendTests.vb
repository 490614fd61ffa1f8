Option Strict Off

''' <summary>J12-J14 rules: cell colours and the buzzer, the overdue-sample check, the trend families.</summary>
Public Class AlarmTrendTests

    ''' <summary>Feeds one reading and returns its cell colour and whether the buzzer sounds.</summary>
    Private Shared Function Fed(ByVal f As frmReadingData, ByVal Feed As Action(Of Double), ByVal d_Reading As Double) As String
        Feed(d_Reading)
        Return f.grdReadings.Rows(0).Cells("Reading").Style.BackColor.Name & " " & SamplePipelineTests.Field(f, "b_lclBuzzerPlay")
    End Function

    <Fact>
    Public Sub ColoursAndBuzzerOnEachOutOfLimitReadingUntilStopped()
        TestDb.Fresh("OPCServer")
        SamplePipelineTests.Seed()
        SamplePipelineTests.WithScreen(
            Sub(f, Feed)
                Assert.True(f.ChkBuzzer.Checked)
                ' Offsets from the setting value 10; control limits 9.5-10.5, spec 9-11. Red, then
                ' stopped by its button; yellow, then F12 in the grid; red, then unticking.
                Assert.Equal("Lime False", Fed(f, Feed, 0))
                Assert.Equal("Red True", Fed(f, Feed, 1.5))
                SamplePipelineTests.Invoke(f, "btnStopBuzzer_Click", Nothing, EventArgs.Empty)
                Assert.Equal("Yellow True", Fed(f, Feed, 0.7))
                SamplePipelineTests.Invoke(f.grdReadings, "OnKeyDown", New KeyEventArgs(Keys.F12))
                Assert.Equal("Lime False", Fed(f, Feed, -0.2))
                Assert.Equal("Red True", Fed(f, Feed, -2))
                f.ChkBuzzer.Checked = False
                Assert.False(SamplePipelineTests.Field(f, "b_lclBuzzerPlay"))
            End Sub)
        Assert.Empty(TestDb.Messages)
    End Sub
End Class
