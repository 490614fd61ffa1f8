Option Strict Off
Imports System.IO

''' <summary>
''' SELLANEX Sanand and Mirabex MySQL / Telrevex: Scan on the reading screen turns the new
''' rows of the plant table (the stand-ins of stubs/plantdb.sql, made as NAME_sanand etc.) into
''' readings of the open job and records the scan time.
''' </summary>
Public Class PlantTableTests
    ''' <summary>Makes this test's copy of the plant database and points the program at it.</summary>
    Private Shared Function Plant(ByVal s_Db As String, ByVal s_Provider As String, ByVal s_Connection As String) As String
        ' With the default name and "sanand", this gives proread_test_sanand.
        Dim s_Name As String = TestDb.Name & "_" & s_Db
        Dim s_Sql As String = File.ReadAllText(Path.Combine(TestDb.Repo, "stubs", "plantdb.sql"))
        ' Only whole words are prefixed, and $1 keeps the matched word. This gives each test
        ' database its own plant databases, and the script runs with no default database.
        Mariadb(Text.RegularExpressions.Regex.Replace(s_Sql, "\b(sanand|mirabex|telrevex)\b", TestDb.Name & "_$1"), "")
        Global.ProRead.My.MySettings.Default("PlantProvider") = s_Provider
        ' {0} takes the database name. The doubled braces in the ODBC strings survive
        ' String.Format as single braces.
        Global.ProRead.My.MySettings.Default("PlantConnectionString") = String.Format(s_Connection, s_Name)
        ' The settings are reread after they change and before the plant connection is opened, and
        ' opening it must succeed.
        ModCommon.CheckConnectionSetting()
        Assert.True(ModCommon.DBADONetSELLANEXSanandConnection())
        Return s_Name
    End Function

    Private Shared Sub Mariadb(ByVal s_Sql As String, ByVal s_Db As String)
        ' The client reads the SQL from standard input and ignores option files. s_Db, when not
        ' empty, is its default database.
        Dim p As Process = Process.Start(New ProcessStartInfo("mariadb", "--no-defaults --protocol=TCP -h127.0.0.1 -P3399 -uroot " & s_Db) With {.UseShellExecute = False, .RedirectStandardInput = True})
        p.StandardInput.Write(s_Sql)
        ' Closing standard input ends the script. Without this, the client would keep waiting and
        ' WaitForExit would not return.
        p.StandardInput.Close()
        p.WaitForExit()
        ' A failed statement gives a nonzero exit code and fails the test.
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>The Mirabex/Telrevex column settings (part 1, process 2, component 3, date 4), i_Jobs jobs of part P100 and the table's last scan.</summary>
    Private Shared Sub Columns(ByVal s_Table As String, ByVal i_TimeCol As Integer, Optional ByVal i_Jobs As Integer = 1)
        ModCommon.gblMirabexMySQLTablName = s_Table
        ModCommon.gblMirabexMySQLPartSeq = 1 : ModCommon.gblMirabexMySQLProcessSeq = 2 : ModCommon.gblMirabexMySQLComponentSeq = 3
        ' Mirabex passes 5, a separate time column. Telrevex passes 4, the same column as the
        ' date, since its rows hold date and time together.
        ModCommon.gblMirabexMySQLDateSeq = 4 : ModCommon.gblMirabexMySQLTimeSeq = i_TimeCol
        TestDb.SeedJobs(i_Jobs, 2, "P100")
        ' With the last scan at 10:00 AM, the plant rows at 09:00 or 09:30 are older and the tests
        ' expect them skipped.
        TestDb.Exec("Insert into ScanTableData (TableNames, LastScantime) values (?, '2024-05-01 10:00 AM')", s_Table)
    End Sub

    ''' <summary>The reading screen, shown, with the buzzer unticked (there is no sound here).</summary>
    Private Shared Function Screen() As frmReadingData
        Dim f As New frmReadingData
        f.Show()
        ' The buzzer is unticked before the form is activated.
        f.ChkBuzzer.Checked = False
        TestDb.Activate(f)
        If f.tmrToFillGrid.Enabled Then TestDb.Fire(f, "tmrToFillGrid_Tick")
        Return f
    End Function

    ''' <summary>Clicks Scan and lets the scan timer tick once.</summary>
    Private Shared Sub Scan(ByVal f As frmReadingData, Optional ByVal b_Click As Boolean = True)
        ' Scan(f, False) runs only a timer tick, so a second pass over the same table can be
        ' checked without clicking Scan again.
        If b_Click Then f.cmdScan.PerformClick()
        If f.tmrSFrequency.Enabled Then TestDb.Fire(f, "tmrSFrequency_Tick")
    End Sub

    ''' <summary>
    ''' Of the three rows, the 09:00 one is before the last scan. The 11:00 and 12:30 rows are saved
    ''' once each, and a second pass adds nothing.
    ''' </summary>
    <Fact>
    Public Sub SanandScanSavesNewRowsOnce()
        TestDb.Fresh("SellanexCommonFile", "SELLANEXSanand", "SELLANEXLorrevel")
        Dim s_Plant As String = Plant("sanand", "MySqlConnector", "Server=127.0.0.1;Port=3398;User ID=root;Database={0};SslMode=None")
        TestDb.SeedJobs(1, 2, "ENG123456789")
        TestDb.Exec("Update Job set TableNames = 'SanandReadings'")
        ' PC2 reads the table's last column.
        TestDb.Exec("Update JobParameter set MappedSequence = case PartParaCode when 'PC1' then 4 else 13 end")
        TestDb.Exec("Insert into ScanTableData values ('SanandReadings', '2024-05-01 10:00:00', 3, 2)")
        Mariadb("Insert into SanandReadings (SrNo, TestDateTime, EngineNo, Reading1, Reading10) values (1, '2024-05-01 09:00:00', 'ENG123456789A01', 0.5, 0.6), (2, '2024-05-01 11:00:00', 'ENG123456789A02', 0.1, 0.2), (3, '2024-05-01 12:30:00', 'ENG123456789A03', 0.3, 0.4)", s_Plant)
        Using f As frmReadingData = Screen()
            Scan(f)
            ' Each reading is raw plus the setting value 10. PC1 reads Reading1 (0.1, 0.3 become
            ' 10.1, 10.3), and PC2 reads Reading10 (10.2, 10.4).
            Assert.Equal({10.1, 10.3, 10.2, 10.4}, TestDb.Rows("Select Reading from JobReading order by PartParaCode, Reading").Cast(Of DataRow).Select(Function(r) CDbl(r(0))))
            ' The last scan time moves to the newest saved row, 12:30.
            Assert.Equal(#5/1/2024 12:30:00 PM#, CDate(TestDb.Rows("Select LastScantime from ScanTableData")(0)(0)))
            Scan(f, False)
            ' Still four rows, because rows up to the new last scan time are not read again.
            Assert.Equal(4, TestDb.Rows("Select * from JobReading").Count)
        End Using
        Assert.Empty(TestDb.Messages)
    End Sub

    <Fact>
    Public Sub MirabexScanSavesRowsAfterLastScan()
        TestDb.Fresh("SellanexCommonFile", "MirabexMySQL")
        Dim s_Plant As String = Plant("mirabex", "System.Data.Odbc", "Driver={{MariaDB Unicode}};Server=127.0.0.1;Port=3399;User=root;Database={0}")
        Columns("MirabexReadings", 5)
        ' The sequences move from 1 and 2 to 6 and 7, the Reading1 and Reading2 columns after the
        ' five key columns.
        TestDb.Exec("Update JobParameter set MappedSequence = MappedSequence + 5")
        ' The time column holds a decimal, so 9.30 falls before the 10:00 last scan and is
        ' skipped.
        Mariadb("Insert into MirabexReadings (PartNo, ProcessCode, ComponentNo, ReadingDate, ReadingTime, Reading1, Reading2) values ('P100', 'PR1', 'C1', '2024-05-01', 9.30, 0.5, 0.6), ('P100', 'PR1', 'C2', '2024-05-01', 11.00, 0.1, 0.2), ('P100', 'PR1', 'C3', '2024-05-01', 12.30, 0.3, 0.4)", s_Plant)
        Using f As frmReadingData = Screen()
            Scan(f)
            Assert.Equal({10.1, 10.3, 10.2, 10.4}, TestDb.Rows("Select Reading from JobReading order by PartParaCode, Reading").Cast(Of DataRow).Select(Function(r) CDbl(r(0))))
            Assert.Equal(#5/1/2024 12:30:00 PM#, CDate(TestDb.Rows("Select LastScantime from ScanTableData")(0)(0)))
        End Using
        Assert.Empty(TestDb.Messages)
    End Sub

    <Fact>
    Public Sub TelrevexScanSavesEachRowToItsParameter()
        TestDb.Fresh("SellanexCommonFile", "Telrevex")
        Dim s_Plant As String = Plant("telrevex", "System.Data.Odbc", "Driver={{MariaDB Unicode}};Server=127.0.0.1;Port=3399;User=root;Database={0};InitStmt=SET SESSION sql_mode='ORACLE'")
        ' Open jobs of the part in two processes: each row is saved once, to the job that has its parameter.
        Columns("TelrevexReadings", 4, 2)
        ' Job 1 is moved to process PR2 along with its parameters and plan, so only job 2 is in
        ' PR1, the process of every plant row.
        TestDb.Exec("Update Job j join JobParameter p on p.JobSerialNo = j.JobSerialNo join WoQapParameter w on w.WorkOrderNo = j.WorkOrderNo set j.ProcessCode = 'PR2', p.ProcessCode = 'PR2', w.ProcessCode = 'PR2' where j.JobSerialNo = 1")
        ' Column 5 names the parameter and column 6 holds its reading.
        ModCommon.gblVeldalixMappedParameterCol = 5 : ModCommon.gblVeldalixMappedReadingCol = 6
        Mariadb("Insert into TelrevexReadings values ('P100', 'PR1', 'C1', '2024-05-01 09:30', 'Para 1', 0.5), ('P100', 'PR1', 'C2', '2024-05-01 11:00', 'Para 2', 0.2), ('P100', 'PR1', 'C3', '2024-05-01 12:30', 'Para 1', 0.3)", s_Plant)
        Using f As frmReadingData = Screen()
            Scan(f)
            ' The Para 1 row at 12:30 gives PC1 10.3, and the Para 2 row gives PC2 10.2. Only two
            ' rows exist, so neither reading was saved to job 1 as well.
            Assert.Equal({"PC1 10.3", "PC2 10.2"}, TestDb.Rows("Select PartParaCode, Reading from JobReading order by PartParaCode").Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)))
            Assert.Equal(#5/1/2024 12:30:00 PM#, CDate(TestDb.Rows("Select LastScantime from ScanTableData")(0)(0)))
        End Using
        Assert.Empty(TestDb.Messages)
    End Sub
End Class
