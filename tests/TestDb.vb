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
        ModCommon.db = New ADODB.Connection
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
