Option Strict Off

''' <summary>J6: a furnace stop and its start recorded through FrmFurnace.</summary>
Public Class FurnaceTests
    Private Shared Sub Activate(ByVal f As Form)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub StopBeforeLastStartRefusedThenStopAndStartRecorded()
        TestDb.Fresh("SellanexCommonFile", "HeatTreatment")
        Dim d As Date = Today.AddDays(-1)
        TestDb.Exec("Insert Into FurnaceStartStop values (?,'a',?,'b')", d.AddHours(8), d.AddHours(10))
        Using f As New FrmFurnace
            f.FurnaceStatus = True
            f.Show()
            Activate(f)
            f.DTPFurStopDate.Value = d
            f.DTPFurStopTime.Value = #9:00:00 AM#
            f.txtFurStopRemarks.Text = "gas"
            f.cmdOK.PerformClick()
            Assert.Equal({ModCommon.objLanguage.GetResString(ModCommon.PROQMSErrorsMultiLang.MsgGtThanPrevFurStartDateTime)}, TestDb.Messages)
            f.DTPFurStopTime.Value = #11:00:00 AM#
            f.cmdOK.PerformClick()
        End Using
        Using f As New FrmFurnace
            f.FurnaceStatus = False
            f.Show()
            Activate(f)
            f.DTPFurStartDate.Value = d
            f.DTPFurStartTime.Value = #12:00:00 PM#
            f.txtFurStartRemarks.Text = "fixed"
            f.cmdOK.PerformClick()
        End Using
        Dim r = TestDb.Rows("Select FurnaceStopDate, FurnaceStartDate, StartRemarks from FurnaceStartStop where StopRemarks = 'gas'")
        Assert.Equal({d.AddHours(11), d.AddHours(12), "fixed"}, {r(0)(0), r(0)(1), r(0)(2)})
        Assert.Equal(1, r.Count)
        Assert.Single(TestDb.Messages)
    End Sub
End Class
