Option Strict Off
Imports System.Data.Odbc
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The database and the program state the tests start from: a new database from the schema
''' (named by PROREAD_TEST_DB, else proread_test) on the stand-in server of stubs/servers.sh,
''' the program's connection opened to it, all modes off, and message boxes recorded and answered
''' with Answer.
''' </summary>
Public Module TestDb
    Public Messages As New List(Of String)
    Public Answer As MsgBoxResult = MsgBoxResult.Yes
    Public ReadOnly Repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    Public ReadOnly Property Name As String
        Get
            Return If(Environment.GetEnvironmentVariable("PROREAD_TEST_DB"), "proread_test")
        End Get
    End Property

    ''' <summary>A new, empty database from the schema, with the program connected to it.</summary>
    Public Sub Fresh(ParamArray s_Modes() As String)
        Dim p As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Repo, "src", "Database", "createdb.sh") & """ " & Name) With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
        If ModCommon.Cnn IsNot Nothing Then ModCommon.Cnn.Close()
        For Each f In GetType(ModCommon).GetFields()
            If f.FieldType Is GetType(Boolean) AndAlso f.Name.StartsWith("g_") Then f.SetValue(Nothing, False)
        Next
        Global.ProRead.My.MySettings.Default("Modes") = String.Join(",", s_Modes)
        Global.ProRead.My.MySettings.Default("ConnectionString") = "Driver={MariaDB Unicode};Server=127.0.0.1;Port=3398;User=root;Database=" & Name & ";InitStmt=SET SESSION sql_mode='STRICT_TRANS_TABLES,NO_BACKSLASH_ESCAPES'"
        ' The program's data file beside the exe the tests run under (the runner's).
        File.Copy(Path.Combine(Repo, "src", "buzzer.wav"), Path.Combine(Application.StartupPath, "buzzer.wav"), True)
        ModCommon.GetMultiSingleMode1()
        ModCommon.CheckConnectionSetting()
        Assert.True(ModCommon.DBADONetConnection())
        ModCommon.LocalHostName(0)
        If ModCommon.objLanguage.GetResString(62) = "" Then ModCommon.Language()
        Messages.Clear()
        Answer = MsgBoxResult.Yes
        ModCommon.ShowMessage = Function(s_Text, l_Style)
                                    Messages.Add(s_Text)
                                    Return Answer
                                End Function
    End Sub

    ''' <summary>
    ''' i_Jobs open jobs of this station (serials 1, 2, ...; work orders WO1, WO2, ...) of part s_Part on
    ''' machine s_Machine, each with i_Params variable parameters PC1, PC2, ... ("Para 1" ...) on
    ''' instrument I1 of type T1 (interface OPC): spec 9 to 11, control limits 9.5 to 10.5, range
    ''' limits 0 to 1, samples of 5, three decimals; the station unmanned, and one Company row.
    ''' </summary>
    Public Function SeedJobs(ByVal i_Jobs As Integer, ByVal i_Params As Integer, Optional ByVal s_Part As String = "P100", Optional ByVal s_Machine As String = "M1") As Integer()
        Dim l_Serials As New List(Of Integer)
        Dim d_Today As Date = Today
        Exec("insert into Part (PartNo, PartName) values (?, ?)", s_Part, "Part " & s_Part)
        Exec("insert into Process (ProcessCode, ProcessDescription) values ('PR1', 'Turning')")
        Exec("insert into UnitOfMeasurement (UomCode, UomDescription) values ('MM', 'Millimetre')")
        Exec("insert into Machine (MachineNo, MachineDesc) values (?, ?)", s_Machine, "Machine " & s_Machine)
        Exec("insert into InstrumentInterface (InterfaceCode) values ('OPC')")
        Exec("insert into InstrumentType (InstrumentType, InterfaceCode) values ('T1', 'OPC')")
        Exec("insert into LocalMachine (StationNo, Manned) values (?, 'N')", ModCommon.gblLocalHostName)
        Exec("insert into Company (CompanyName, RequestTime, GlobalTrendSetting) values ('Test Co', 1, 'N')")
        For p As Integer = 1 To i_Params
            Exec("insert into PartParameter (PartParaCode, PartParaDescription) values (?, ?)", "PC" & p, "Para " & p)
        Next
        For j As Integer = 1 To i_Jobs
            Exec("insert into Job (JobSerialNo, WorkOrderNo, WorkOrderDate, PartNo, ProcessCode, QapProcessSeqNo, MachineNo, BatchNo, JobStartDate, JobStartTime, StationNo, ServerId) values (?, ?, ?, ?, 'PR1', 1, ?, 'B1', ?, '08:00:00 AM', ?, ?)",
                 j, "WO" & j, d_Today, s_Part, s_Machine, d_Today, ModCommon.gblLocalHostName, ModCommon.gblServer)
            For p As Integer = 1 To i_Params
                Exec("insert into JobParameter (JobSerialNo, WorkOrderNo, WorkOrderDate, PartNo, ProcessCode, PartParaCode, PartParaType, MachineNo, BatchNo, StationNo, JobStartDate, JobStartTime, CentPercentInspInd, InstrumentNo, InstrumentType, MappedSequence, UomCode, LSLValue, USLValue, NominalValue, SampleSize, RepetativeReCalc, ReCalcLimitAfterSamples, LCLXBar, UCLXBar, LCLr, UCLr) values (?, ?, ?, ?, 'PR1', ?, 'V', ?, 'B1', ?, ?, '08:00:00 AM', 'N', 'I1', 'T1', ?, 'MM', 9, 11, 10, 5, 'N', 0, 9.5, 10.5, 0, 1)",
                     j, "WO" & j, d_Today, s_Part, "PC" & p, s_Machine, ModCommon.gblLocalHostName, d_Today, p)
                Exec("insert into WoQapParameter (WorkOrderNo, WorkOrderDate, PartNo, ProcessCode, PartParaCode, PartParaSeqNo, SampleFrequency, SettingValue, OneSidedInd, CriticalInd, PrecisionInd, Chart) values (?, ?, ?, 'PR1', ?, ?, 60, 10, 'B', 'N', 3, 'XBAR-R')",
                     "WO" & j, d_Today, s_Part, "PC" & p, p)
            Next
            l_Serials.Add(j)
        Next
        Return l_Serials.ToArray()
    End Function

    ''' <summary>Runs o's event handler s_Handler as its control or timer would.</summary>
    Public Sub Fire(ByVal o As Object, ByVal s_Handler As String)
        o.GetType().GetMethod(s_Handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(o, {o, EventArgs.Empty})
    End Sub

    ''' <summary>Activates f as the window manager does.</summary>
    Public Sub Activate(ByVal f As Form)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    ''' <summary>Shows the reading screen as the program does: activated, then its grid refreshed while that timer runs.</summary>
    Friend Sub Open(ByVal f As frmReadingData)
        f.Show()
        Activate(f)
        If f.tmrToFillGrid.Enabled Then Fire(f, "tmrToFillGrid_Tick")
    End Sub

    ''' <summary>Clicks Scan (only an enabled button answers), then one tick of the scan timer while it runs.</summary>
    Friend Sub Scan(ByVal f As frmReadingData)
        f.cmdScan.PerformClick()
        If f.tmrSFrequency.Enabled Then Fire(f, "tmrSFrequency_Tick")
    End Sub

    ''' <summary>Starts the OPC stand-in on i_Port, serving the values of the JSON file s_Values, and waits until it listens.</summary>
    Friend Function StartOpc(ByVal s_Values As String, ByVal i_Port As Integer) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" --values ""{1}"" --port {2}", Path.Combine(Repo, "stubs", "opcserver.py"), s_Values, i_Port)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        p.StandardOutput.ReadLine()
        Return p
    End Function

    Public Sub Exec(ByVal s_Sql As String, ParamArray o_Values() As Object)
        Using c As New OdbcCommand(s_Sql, ModCommon.Cnn)
            For Each o In o_Values
                c.Parameters.AddWithValue("", o)
            Next
            c.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Rows(ByVal s_Sql As String, ParamArray o_Values() As Object) As DataRowCollection
        Return ModCommon.DataSetReturn(s_Sql, o_Values).Tables(0).Rows
    End Function
End Module
