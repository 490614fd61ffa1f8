Option Strict Off

''' <summary>A furnace stop and its start recorded through the reading screen's Furnace Stop/Start button and FrmFurnace.</summary>
Public Class FurnaceTests
    ''' <summary>Keys typed into t, each through its KeyPress and kept unless the handler drops it.</summary>
    Private Shared Sub Type(ByVal t As TextBox, ByVal s As String)
        For Each c As Char In s
            Dim e As New KeyPressEventArgs(c)
            GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(t, {e})
            If Not e.Handled Then t.AppendText(e.KeyChar)
        Next
    End Sub

    ''' <summary>Presses the button of d; a_Fill fills the dialog it shows, which is cancelled if it stays open.</summary>
    Private Shared Sub Press(ByVal d As frmReadingData, ByVal a_Fill As Action(Of FrmFurnace))
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim f As FrmFurnace = Application.OpenForms.OfType(Of FrmFurnace)().FirstOrDefault(Function(x) x.Visible)
                               If f Is Nothing Then Return
                               t.Stop()
                               TestDb.Activate(f)
                               a_Fill(f)
                               If f.Visible Then f.cmdCancel.PerformClick()
                           End Sub
        t.Start()
        d.cmdFurnaceStop.PerformClick()
        t.Dispose()
    End Sub

    <Fact>
    Public Sub StopBeforeLastStartRefusedThenStopAndStartRecorded()
        TestDb.Fresh("SellanexCommonFile", "HeatTreatment")
        TestDb.SeedJobs(1, 1)
        Dim d As Date = Today.AddDays(-1)
        TestDb.Exec("Insert Into FurnaceStartStop values (?,'a',?,'b')", d.AddHours(8), d.AddHours(10))
        Dim r As frmReadingData = Global.ProRead.My.MyProject.Forms.frmReadingData
        TestDb.Open(r)
        Press(r, Sub(f)
                     f.DTPFurStopDate.Value = d
                     f.DTPFurStopTime.Value = #9:00:00 AM#
                     Type(f.txtFurStopRemarks, "gas#")
                     f.cmdOK.PerformClick()
                     ' The message box closes and the form is active again; the picked date stays.
                     TestDb.Activate(f)
                     f.DTPFurStopTime.Value = #11:00:00 AM#
                     f.cmdOK.PerformClick()
                 End Sub)
        Press(r, Sub(f)
                     f.DTPFurStartDate.Value = d
                     f.DTPFurStartTime.Value = #12:00:00 PM#
                     Type(f.txtFurStartRemarks, "fixed")
                     f.cmdOK.PerformClick()
                 End Sub)
        Assert.Equal(ModCommon.objLanguage.GetResString(4062), r.cmdFurnaceStop.Text)
        r.Dispose()
        Dim rs = TestDb.Rows("Select FurnaceStopDate, FurnaceStartDate, StartRemarks from FurnaceStartStop where StopRemarks = 'gas'")
        Assert.Equal({d.AddHours(11), d.AddHours(12), "fixed"}, {rs(0)(0), rs(0)(1), rs(0)(2)})
        Assert.Equal(1, rs.Count)
        Assert.Equal({ModCommon.objLanguage.GetResString(ModCommon.PROQMSErrorsMultiLang.ErrInvalidCharacter), ModCommon.objLanguage.GetResString(ModCommon.PROQMSErrorsMultiLang.MsgGtThanPrevFurStartDateTime)}, TestDb.Messages)
    End Sub

    <Fact>
    Public Sub StopRefusedWhileAnyJobHasDataToRead()
        TestDb.Fresh("SellanexCommonFile", "HeatTreatment")
        TestDb.SeedJobs(11, 1)
        ' Of jobs 1 to 11 only job 1's parameter still has data to read.
        TestDb.Exec("update JobParameter set LastAccessDate = ? where JobSerialNo = 1", Format(Now.AddMinutes(-10), "dd-MMM-yyyy hh:mm:00 tt"))
        Dim r As frmReadingData = Global.ProRead.My.MyProject.Forms.frmReadingData
        TestDb.Open(r)
        Press(r, Sub(f)
                 End Sub)
        r.Dispose()
        Assert.Equal({ModCommon.objLanguage.GetResString(ModCommon.PROQMSErrorsMultiLang.MsgBefFurStopDumpedForAllPara)}, TestDb.Messages)
    End Sub
End Class
