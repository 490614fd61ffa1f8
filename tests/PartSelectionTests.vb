Option Strict Off
Imports System.Reflection

''' <summary>The start and the part/job selection (frmPartSelection).</summary>
Public Class PartSelectionTests
    ''' <summary>Shows the selection as the start does.</summary>
    Private Function Start() As frmPartSelection
        ' DoEvents lets the queued window messages from Show run before the test reads the grid or
        ' the recorded messages.
        Dim f As New frmPartSelection
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Ticks a row's Select cell as a click on it does.</summary>
    Private Sub Tick(ByVal f As frmPartSelection, ByVal r As Integer, ByVal c As Integer)
        ' Setting the cell in code is followed by a reflective call to the private
        ' grdPart_AfterCommitEdit handler. The call passes an event object carrying only column c,
        ' as a committed user edit would.
        f.grdPart.set_CellValue(r, "Select", True)
        GetType(frmPartSelection).GetMethod("grdPart_AfterCommitEdit", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.grdPart, New AxiGrid210_75B4A91C.__iGrid_AfterCommitEditEvent With {.lCol = c}})
    End Sub

    ''' <summary>
    ''' Ticks the first part and then Select All, and expects every row ticked, OK enabled and
    ''' g_PartCode holding every part as a quoted, comma-separated list.
    ''' </summary>
    <Fact>
    Public Sub SelectAllAfterOnePartTickedTicksEveryPart()
        TestDb.Fresh("SellanexCommonFile", "SellanexEngineCSVFile")
        TestDb.SeedJobs(3, 1)
        ' Jobs 2 and 3 get their own parts P200 and P300, so the three rows hold three different
        ' part numbers.
        For j = 2 To 3
            TestDb.Exec("insert into Part (PartNo, PartName) values (?, ?)", "P" & j & "00", "Part")
            TestDb.Exec("update Job set PartNo = ? where JobSerialNo = ?", "P" & j & "00", j)
        Next
        Using f As frmPartSelection = Start()
            Tick(f, 1, 2)
            f.chkSelectAllPart.CheckState = CheckState.Checked
            ' Grid rows are numbered from 1, so Range(1, 3) covers the three part rows.
            Assert.Equal({True, True, True}, Enumerable.Range(1, 3).Select(Function(r) CBool(f.grdPart.get_CellValue(r, "Select"))))
            Assert.True(f.cmdOk.Enabled)
            Assert.Equal("'P100','P200','P300'", ModCommon.g_PartCode)
        End Using
    End Sub

    ''' <summary>
    ''' No jobs are seeded, so opening the selection must record exactly the no-jobs message through
    ''' the ShowMessage hook set by Fresh, and leave Select All disabled.
    ''' </summary>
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
            ' The tick goes to row 1, column 7, and is followed by Select All, as in the test
            ' above.
            Tick(f, 1, 7)
            f.chkSelectAllPart.CheckState = CheckState.Checked
            f.cmdOk.PerformClick()
            ' Single fails unless OK opened exactly one reading screen.
            Dim d As frmReadingData = Application.OpenForms.OfType(Of frmReadingData)().Single()
            Assert.Equal({"2", "1"}, d.s_lclJobSerialNo)
            ' Two jobs of three parameters each give six grid rows, with job 2 listed before job
            ' 1.
            Assert.Equal(6, d.grdReadings.RowCount)
            Assert.Empty(TestDb.Messages)
            ' The reading screen is outside the Using block, so it is disposed here.
            d.Dispose()
        End Using
    End Sub
End Class
