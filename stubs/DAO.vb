' Stand-in for DAO (Data Access Objects, the Jet database engine's COM library, which Mono lacks):
' DBEngine.OpenDatabase, Database.Execute and Close, done through System.Data.Odbc with the Access driver
' (the only caller, clsCommon.DeleteFromTempTable, is never reached).
Imports System.Data.Odbc

Namespace DAO

    Public Class DBEngine
        ''' <summary>Opens the database file Name (a connection string is taken as it is).</summary>
        Public Function OpenDatabase(ByVal Name As String) As Database
            Dim cs As String = If(Name.Contains("="), Name, "Driver={Microsoft Access Driver (*.mdb)};Dbq=" & Name)
            Return New Database(cs)
        End Function
    End Class

    Public Class Database
        Private ReadOnly m_cn As OdbcConnection

        Friend Sub New(ByVal connectionString As String)
            m_cn = New OdbcConnection(connectionString)
            m_cn.Open()
        End Sub

        ''' <summary>Runs an action query (SQL that returns no rows).</summary>
        Public Sub Execute(ByVal Query As String)
            Using cmd As New OdbcCommand(Query, m_cn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            m_cn.Close()
        End Sub
    End Class

End Namespace
