' Stand-in for ADODB (Microsoft ActiveX Data Objects): Connection, Recordset, Fields, Field and
' Error as the program uses them. SQL is handed as it is to an ODBC data source through
' System.Data.Odbc (Connection.Open takes an ODBC connection string). The rows of a query are read
' at once and kept on the client, as with a client-side static cursor, so RecordCount is known
' right after Execute or Open; NULL reads as DBNull. Update writes the changed fields of the
' current row back with a parameterized UPDATE of the table the query read.

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Odbc
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenKeyset = 1
        adOpenDynamic = 2
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockOptimistic = 3
    End Enum

    Public Enum ObjectStateEnum
        adStateOpen = 1
    End Enum

    Public Class Connection

        Private ReadOnly m_Errors As New Errors
        Private m_Odbc As OdbcConnection

        Public ReadOnly Property Errors() As Errors
            Get
                Return m_Errors
            End Get
        End Property

        Public Sub Open(ByVal ConnectionString As String)
            If m_Odbc IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            Dim cn As New OdbcConnection(ConnectionString)
            Try
                cn.Open()
            Catch ex As OdbcException
                cn.Dispose()
                m_Errors.Fill(ex)
                Throw
            End Try
            m_Odbc = cn
        End Sub

        ''' <summary>Runs CommandText: a query gives an open Recordset on its rows, any other statement a closed one.</summary>
        Public Function Execute(ByVal CommandText As String) As Recordset
            ' Unlike ADO's Execute, which also takes an optional RecordsAffected argument and an
            ' Options argument, this one takes only the command text, so the count of rows a
            ' statement changed is dropped.
            Dim rs As New Recordset
            rs.Load(Me, CommandText, Run(CommandText, Nothing, 0))
            Return rs
        End Function

        ''' <summary>Runs sql with its ? parameters; returns the rows, or Nothing for a statement.</summary>
        Friend Function Run(ByVal Sql As String, ByVal Parameters As List(Of Object), ByRef RecordsAffected As Integer) As DataTable
            If m_Odbc Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Try
                Using cmd As New OdbcCommand(Sql, m_Odbc)
                    If Parameters IsNot Nothing Then
                        For Each v As Object In Parameters
                            cmd.Parameters.Add(New OdbcParameter With {.Value = v})
                        Next
                    End If
                    Using rd As OdbcDataReader = cmd.ExecuteReader()
                        If rd.FieldCount = 0 Then
                            RecordsAffected = rd.RecordsAffected
                            Return Nothing
                        End If
                        Dim t As New DataTable
                        For i As Integer = 0 To rd.FieldCount - 1
                            Dim name As String = rd.GetName(i)
                            If name = "" OrElse t.Columns.Contains(name) Then name = name & "#" & i
                            ' ADO gives a TIME column as a Date on 30-Dec-1899.
                            Dim ty As Type = rd.GetFieldType(i)
                            t.Columns.Add(name, If(ty Is GetType(TimeSpan), GetType(Date), ty)).ExtendedProperties("Time") = (ty Is GetType(TimeSpan))
                        Next
                        Dim values(rd.FieldCount - 1) As Object
                        While rd.Read()
                            rd.GetValues(values)
                            For i As Integer = 0 To values.Length - 1
                                If TypeOf values(i) Is TimeSpan Then values(i) = Date.FromOADate(0).Add(CType(values(i), TimeSpan))
                            Next
                            t.Rows.Add(values)
                        End While
                        t.AcceptChanges()
                        RecordsAffected = -1
                        Return t
                    End Using
                End Using
            Catch ex As OdbcException
                m_Errors.Fill(ex)
                Throw
            End Try
        End Function

    End Class

    Public Class Recordset

        Private m_Connection As Connection
        Private m_Source As String
        Private m_Table As DataTable
        Private m_Position As Integer
        Private ReadOnly m_Fields As Fields

        Public Sub New()
            m_Fields = New Fields(Me)
        End Sub

        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified)
            If m_Table IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            ' CursorType and LockType are ignored. Rows are always read at once, and Update is
            ' allowed whatever lock is asked for. In ADO the default forward-only, read-only
            ' cursor gives RecordCount -1 and refuses Update.
            Load(ActiveConnection, Source, ActiveConnection.Run(Source, Nothing, 0))
        End Sub

        Friend Sub Load(ByVal Connection As Connection, ByVal Source As String, ByVal Table As DataTable)
            m_Connection = Connection
            m_Source = Source
            m_Table = Table
            m_Position = 0
        End Sub

        Friend ReadOnly Property Table() As DataTable
            Get
                If m_Table Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                Return m_Table
            End Get
        End Property

        ''' <summary>The current row; an error at BOF or EOF, as in ADO.</summary>
        Friend ReadOnly Property CurrentRow() As DataRow
            Get
                If BOF OrElse EOF Then NoCurrentRecord()
                Return m_Table.Rows(m_Position)
            End Get
        End Property

        Private Shared Sub NoCurrentRecord()
            Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
        End Sub

        ''' <summary>0 closed, 1 open.</summary>
        Public ReadOnly Property State() As Integer
            Get
                Return If(m_Table Is Nothing, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Fields() As Fields
            Get
                Return m_Fields
            End Get
        End Property

        Public ReadOnly Property RecordCount() As Integer
            Get
                Return Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF() As Boolean
            Get
                Return m_Position < 0 OrElse Table.Rows.Count = 0
            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean
            Get
                Return m_Position >= Table.Rows.Count
            End Get
        End Property

        ''' <summary>1-based number of the current row; -2 at BOF, -3 at EOF (adPosBOF, adPosEOF).</summary>
        Public ReadOnly Property AbsolutePosition() As Integer
            Get
                If BOF Then Return -2
                If EOF Then Return -3
                Return m_Position + 1
            End Get
        End Property

        Public Sub MoveFirst()
            If Table.Rows.Count = 0 Then NoCurrentRecord()
            m_Position = 0
        End Sub

        Public Sub MoveLast()
            If Table.Rows.Count = 0 Then NoCurrentRecord()
            m_Position = m_Table.Rows.Count - 1
        End Sub

        Public Sub MoveNext()
            If EOF Then NoCurrentRecord()
            ' Unlike ADO, which writes a row's pending field changes when the cursor moves off
            ' that row, a move here leaves them unsent in the table. Only Update called while that
            ' row is current writes them.
            m_Position += 1
        End Sub

        ''' <summary>
        ''' Writes the fields changed on the current row to the table named after FROM in the query.
        ''' The row is found by the values it had when read, as ADO does without a key.
        ''' </summary>
        Private Shared Function DbValue(ByVal Column As DataColumn, ByVal v As Object) As Object
            If CBool(Column.ExtendedProperties("Time")) AndAlso TypeOf v Is Date Then Return CDate(v).TimeOfDay
            Return v
        End Function

        Public Sub Update()
            Dim row As DataRow = CurrentRow
            If row.RowState <> DataRowState.Modified Then Exit Sub
            Dim m As Match = Regex.Match(m_Source, "\bfrom\s+([\w\.\[\]`]+)", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New InvalidOperationException("Insufficient base table information for updating or refreshing.")
            Dim sets As New List(Of String), keys As New List(Of String), values As New List(Of Object)
            For Each c As DataColumn In m_Table.Columns
                If Not Equals(row(c, DataRowVersion.Original), row(c)) Then
                    sets.Add(c.ColumnName & " = ?")
                    values.Add(DbValue(c, row(c)))
                End If
            Next
            If sets.Count = 0 Then
                row.AcceptChanges()
                Exit Sub
            End If
            For Each c As DataColumn In m_Table.Columns
                If IsDBNull(row(c, DataRowVersion.Original)) Then
                    keys.Add(c.ColumnName & " IS NULL")
                Else
                    keys.Add(c.ColumnName & " = ?")
                    values.Add(DbValue(c, row(c, DataRowVersion.Original)))
                End If
            Next
            Dim n As Integer
            m_Connection.Run("UPDATE " & m.Groups(1).Value & " SET " & String.Join(", ", sets) & " WHERE " & String.Join(" AND ", keys), values, n)
            If n < 1 Then Throw New InvalidOperationException("Row cannot be located for updating. Some values may have been changed since it was last read.")
            row.AcceptChanges()
        End Sub

        Public Sub Close()
            If m_Table Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            m_Table = Nothing
        End Sub

    End Class

    Public Class Fields

        Private ReadOnly m_Recordset As Recordset

        Friend Sub New(ByVal Recordset As Recordset)
            m_Recordset = Recordset
        End Sub

        ''' <summary>A field by its 0-based number or its name (any case).</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Dim cols As DataColumnCollection = m_Recordset.Table.Columns
                Dim c As DataColumn = Nothing
                If TypeOf Index Is String Then
                    c = cols(CStr(Index))
                ElseIf CInt(Index) >= 0 AndAlso CInt(Index) < cols.Count Then
                    c = cols(CInt(Index))
                End If
                If c Is Nothing Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
                Return New Field(m_Recordset, c.Ordinal)
            End Get
        End Property

    End Class

    ''' <summary>A column of the recordset; Value is that of the current row.</summary>
    Public Class Field

        Private ReadOnly m_Recordset As Recordset
        Private ReadOnly m_Ordinal As Integer

        Friend Sub New(ByVal Recordset As Recordset, ByVal Ordinal As Integer)
            m_Recordset = Recordset
            m_Ordinal = Ordinal
        End Sub

        Public Property Value() As Object
            Get
                Return m_Recordset.CurrentRow(m_Ordinal)
            End Get
            Set(ByVal v As Object)
                m_Recordset.CurrentRow(m_Ordinal) = If(v, DBNull.Value)
            End Set
        End Property

    End Class

    Public Class [Error]

        Private ReadOnly m_Number As Integer
        Private ReadOnly m_Description As String

        Friend Sub New(ByVal Number As Integer, ByVal Description As String)
            m_Number = Number
            m_Description = Description
        End Sub

        ''' <summary>The data source's own error number.</summary>
        Public ReadOnly Property Number() As Integer
            Get
                Return m_Number
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property

    End Class

    ''' <summary>The errors of the connection's last failed operation.</summary>
    Public Class Errors
        Implements System.Collections.IEnumerable

        Private ReadOnly m_Items As New List(Of [Error])

        Friend Sub Fill(ByVal ex As OdbcException)
            m_Items.Clear()
            For Each e As OdbcError In ex.Errors
                ' Number takes the ODBC native error here. In ADO that value is NativeError, and
                ' Error.Number holds ADO's own error code instead.
                m_Items.Add(New [Error](e.NativeError, e.Message))
            Next
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function

    End Class

End Namespace
