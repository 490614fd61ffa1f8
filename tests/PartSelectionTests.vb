Option Strict Off

''' <summary>J1: the start and the part/job selection (frmPartSelection).</summary>
Public Class PartSelectionTests
    <Fact>
    Public Sub EmptyJobListGivesItsMessage()
        TestDb.Fresh("OPCServer")
        Using f As New frmPartSelection
            f.Show()
            Application.DoEvents()
        End Using
        Assert.Equal({ModCommon.objLanguage.GetResString(ModCommon.PROQMSErrorsMultiLang.MsgNoJobsForMonitoring)}, TestDb.Messages)
    End Sub
End Class
