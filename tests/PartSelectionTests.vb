Option Strict Off

''' <summary>J1: the start and the part/job selection (frmPartSelection).</summary>
Public Class PartSelectionTests
    <Fact>
    Public Sub EmptyListGivesItsMessage()
        TestDb.Fresh("SellanexCommonFile", "SellanexEngineCSVFile")
        Using f As New frmPartSelection
            f.Show()
            Application.DoEvents()
        End Using
        Assert.Equal(1, TestDb.Messages.Count)
    End Sub
End Class
