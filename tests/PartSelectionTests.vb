Option Strict Off
Imports System.Reflection

''' <summary>J1: the start and the part/job selection (frmPartSelection).</summary>
Public Class PartSelectionTests
    ''' <summary>Shows the selection as the start does.</summary>
    Private Function Start() As frmPartSelection
        Dim f As New frmPartSelection
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    <Fact>
    Public Sub EmptyJobListGivesItsMessage()
        TestDb.Fresh("OPCServer")
        Using f As frmPartSelection = Start()
            Assert.Equal({ModCommon.objLanguage.GetResString(ModCommon.PROQMSErrorsMultiLang.MsgNoJobsForMonitoring)}, TestDb.Messages)
            Assert.False(f.chkSelectAllPart.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TicksAndOkOpenTheReadingScreenWithTheTickedJobs()
        TestDb.Fresh("OPCServer")
        TestDb.SeedJobs(2, 3)
        Using f As frmPartSelection = Start()
            For r = 1 To f.grdPart.RowCount
                f.grdPart.set_CellValue(r, "Select", True)
                GetType(frmPartSelection).GetMethod("grdPart_AfterCommitEdit", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.grdPart, New AxiGrid210_75B4A91C.__iGrid_AfterCommitEditEvent With {.lCol = 7}})
            Next
            Assert.Equal(CheckState.Checked, f.chkSelectAllPart.CheckState)
            f.cmdOk.PerformClick()
            Dim d As frmReadingData = Application.OpenForms.OfType(Of frmReadingData)().Single()
            Assert.Equal({"2", "1"}, d.s_lclJobSerialNo)
            Assert.Equal(6, d.grdReadings.RowCount)
            Assert.Empty(TestDb.Messages)
            d.Dispose()
        End Using
    End Sub
End Class
