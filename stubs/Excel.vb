' Stand-in for Excel.Application (Microsoft Excel automation) as the program drives it, late
' bound: open a workbook, read cells of a range of the sheet shown on opening (or of its first
' sheet and the sheet's used range), close it, quit.
' Workbooks are read with ExcelDataReader: .xls and .xlsx as stored (numbers as Double, dates as
' Date, text as String), .csv as Excel opens one (comma separated; numbers become Double, TRUE and
' FALSE Boolean, the rest stays text). An empty cell is Nothing, as Excel's Empty.

Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports ExcelDataReader

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application

        Private ReadOnly m_Workbooks As Workbooks

        Public Sub New()
            m_Workbooks = New Workbooks
        End Sub

        Public Property DisplayAlerts() As Boolean = True
        Public Property ScreenUpdating() As Boolean = True
        Public Property EnableEvents() As Boolean = True
        Public Property Visible() As Boolean

        Public ReadOnly Property Workbooks() As Workbooks
            Get
                Return m_Workbooks
            End Get
        End Property

        ''' <summary>The workbook opened last and not yet closed.</summary>
        Public ReadOnly Property ActiveWorkbook() As Workbook
            Get
                Return m_Workbooks.Active
            End Get
        End Property

        ''' <summary>A range of the active workbook's sheet, such as "A1:H500" or "B2".</summary>
        Public ReadOnly Property Range(ByVal Cell1 As String) As Range
            Get
                If ActiveWorkbook Is Nothing Then Throw New InvalidOperationException("Method 'Range' of object '_Global' failed")
                Return Excel.Range.FromAddress(ActiveWorkbook.Cells, Cell1)
            End Get
        End Property

        Public Sub Quit()
            While m_Workbooks.Active IsNot Nothing
                m_Workbooks.Active.Close()
            End While
        End Sub

    End Class

    Public Class Workbooks

        Private ReadOnly m_Open As New List(Of Workbook)

        Friend ReadOnly Property Active() As Workbook
            Get
                Return If(m_Open.Count = 0, Nothing, m_Open(m_Open.Count - 1))
            End Get
        End Property

        Public Function Open(ByVal Filename As String) As Workbook
            Dim wb As New Workbook(Me, Filename.Replace("\"c, "/"c))
            m_Open.Add(wb)
            Return wb
        End Function

        Friend Sub Remove(ByVal Book As Workbook)
            m_Open.Remove(Book)
        End Sub

    End Class

    Public Class Workbook

        Private ReadOnly m_Books As Workbooks
        ''' <summary>Rows of the first sheet, 0-based, each an array of its cells.</summary>
        Friend ReadOnly Cells As New List(Of Object())

        Friend Sub New(ByVal Books As Workbooks, ByVal Path As String)
            m_Books = Books
            Dim csv As Boolean = System.IO.Path.GetExtension(Path).Equals(".csv", StringComparison.OrdinalIgnoreCase)
            Using stream As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As IExcelDataReader = If(csv, ExcelReaderFactory.CreateCsvReader(stream, New ExcelReaderConfiguration With {.AutodetectSeparators = New Char() {","c}}), ExcelReaderFactory.CreateReader(stream))
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        For i As Integer = 0 To row.Length - 1
                            row(i) = If(csv, CsvValue(reader.GetValue(i)), CellValue(reader.GetValue(i)))
                        Next
                        Cells.Add(row)
                    End While
                End Using
            End Using
        End Sub

        Private Shared Function CellValue(ByVal v As Object) As Object
            If TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return Convert.ToDouble(v)
            Return v
        End Function

        Private Shared Function CsvValue(ByVal v As Object) As Object
            Dim s As String = TryCast(v, String)
            If String.IsNullOrEmpty(s) Then Return Nothing
            Dim d As Double
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            If s.Trim().Equals("TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
            If s.Trim().Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
            Return s
        End Function

        ''' <summary>A sheet; every index gives the first sheet, the one read.</summary>
        Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
            Get
                Return New Worksheet(Cells)
            End Get
        End Property

        ''' <summary>Closes the workbook; nothing is ever saved.</summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            m_Books.Remove(Me)
        End Sub

    End Class

    Public Class Worksheet

        Private ReadOnly m_Cells As List(Of Object())

        Friend Sub New(ByVal Cells As List(Of Object()))
            m_Cells = Cells
        End Sub

        ''' <summary>From A1 to the last row and the last column that has cells.</summary>
        Public ReadOnly Property UsedRange() As Range
            Get
                Dim cols As Integer = 0
                For Each r As Object() In m_Cells
                    cols = Math.Max(cols, r.Length)
                Next
                Return New Range(m_Cells, 1, 1, m_Cells.Count, cols)
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(m_Cells, RowIndex, ColumnIndex, 1, 1)
            End Get
        End Property

    End Class

    ''' <summary>A block of cells of a sheet, from its top-left cell (1-based row and column).</summary>
    Public Class Range

        Private ReadOnly m_Cells As List(Of Object())
        Private ReadOnly m_Row As Integer
        Private ReadOnly m_Column As Integer
        Private ReadOnly m_RowCount As Integer
        Private ReadOnly m_ColumnCount As Integer
        Private ReadOnly m_RowsOnly As Boolean

        Friend Sub New(ByVal Cells As List(Of Object()), ByVal Row As Integer, ByVal Column As Integer, ByVal RowCount As Integer, ByVal ColumnCount As Integer, Optional ByVal RowsOnly As Boolean = False)
            m_Cells = Cells
            m_Row = Row
            m_Column = Column
            m_RowCount = RowCount
            m_ColumnCount = ColumnCount
            m_RowsOnly = RowsOnly
        End Sub

        ''' <summary>"A1:H500", "$B$2" and the like.</summary>
        Friend Shared Function FromAddress(ByVal Cells As List(Of Object()), ByVal Address As String) As Range
            Dim parts() As String = Address.Replace("$", "").ToUpperInvariant().Split(":"c)
            Dim r1, c1, r2, c2 As Integer
            ParseCell(parts(0), r1, c1)
            If parts.Length > 1 Then
                ParseCell(parts(1), r2, c2)
            Else
                r2 = r1
                c2 = c1
            End If
            Return New Range(Cells, Math.Min(r1, r2), Math.Min(c1, c2), Math.Abs(r2 - r1) + 1, Math.Abs(c2 - c1) + 1)
        End Function

        Private Shared Sub ParseCell(ByVal Cell As String, ByRef Row As Integer, ByRef Column As Integer)
            Dim i As Integer = 0
            Column = 0
            While i < Cell.Length AndAlso Char.IsLetter(Cell(i))
                Column = Column * 26 + AscW(Cell(i)) - AscW("A"c) + 1
                i += 1
            End While
            If Column = 0 OrElse Not Integer.TryParse(Cell.Substring(i), Row) OrElse Row < 1 Then
                Throw New ArgumentException("Method 'Range' of object '_Global' failed")
            End If
        End Sub

        ''' <summary>The cell at row and column counted from this range's top-left cell.</summary>
        Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(m_Cells, m_Row + RowIndex - 1, m_Column + ColumnIndex - 1, 1, 1)
            End Get
        End Property

        Public ReadOnly Property Rows() As Range
            Get
                Return New Range(m_Cells, m_Row, m_Column, m_RowCount, m_ColumnCount, True)
            End Get
        End Property

        ''' <summary>The columns of this range: Count is their number.</summary>
        Public ReadOnly Property Columns() As Range
            Get
                Return New Range(m_Cells, m_Row, m_Column, 1, m_ColumnCount)
            End Get
        End Property

        ''' <summary>Number of cells, or of rows for Rows.</summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return If(m_RowsOnly, m_RowCount, m_RowCount * m_ColumnCount)
            End Get
        End Property

        ''' <summary>The value of a single cell (the program reads no blocks at once).</summary>
        Public ReadOnly Property Value() As Object
            Get
                If m_RowCount <> 1 OrElse m_ColumnCount <> 1 Then Throw New NotSupportedException("Value of a block of cells")
                If m_Row > m_Cells.Count Then Return Nothing
                Dim cols() As Object = m_Cells(m_Row - 1)
                If m_Column > cols.Length Then Return Nothing
                Return cols(m_Column - 1)
            End Get
        End Property

    End Class

End Namespace
