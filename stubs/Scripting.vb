' Stand-in for the Scripting Runtime (scrrun.dll): FileSystemObject with its TextStream, File,
' Folder and Files objects, as the program uses them, created by CreateObject or New. It works on
' the real file system through System.IO. Paths come with backslashes, which are turned into '/'
' here (this Mono no longer maps them). Failures raise System.IO exceptions: file not found, path
' not found, file already exists, input past end of file, bad file mode.

Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Scripting

    ''' <summary>
    ''' Carries out FileSystemObject calls through System.IO. Every path passes through LocalPath,
    ''' and existence checks come first so that the FSO error messages can be raised. A TextStream
    ''' takes its encoding from the Unicode flag or from a Tristate of TristateTrue, and any other
    ''' Tristate is read as the system code page.
    ''' </summary>
    Public Enum IOMode
        ForReading = 1
        ForWriting = 2
        ForAppending = 8
    End Enum

    Public Enum Tristate
        TristateUseDefault = -2
        TristateTrue = -1
        TristateFalse = 0
    End Enum

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        Friend Shared Function LocalPath(ByVal Path As String) As String
            Return Path.Replace("\"c, "/"c)
        End Function

        ' A destination ending in a separator names the folder the file goes into.
        Private Shared Function Target(ByVal Source As String, ByVal Destination As String) As String
            Dim d As String = LocalPath(Destination)
            If d.EndsWith("/") Then d = System.IO.Path.Combine(d, System.IO.Path.GetFileName(LocalPath(Source)))
            Return d
        End Function

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            Return Directory.Exists(LocalPath(FolderSpec))
        End Function

        Public Function FileExists(ByVal FileSpec As String) As Boolean
            Return System.IO.File.Exists(LocalPath(FileSpec))
        End Function

        Public Function CreateFolder(ByVal Path As String) As Folder
            Dim p As String = LocalPath(Path).TrimEnd("/"c)
            If Directory.Exists(p) OrElse System.IO.File.Exists(p) Then Throw New IOException("File already exists: " & Path)
            Dim parent As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(p))
            If Not Directory.Exists(parent) Then Throw New DirectoryNotFoundException("Path not found: " & Path)
            Directory.CreateDirectory(p)
            Return New Folder(p)
        End Function

        Public Function GetFolder(ByVal FolderPath As String) As Folder
            If Not FolderExists(FolderPath) Then Throw New DirectoryNotFoundException("Path not found: " & FolderPath)
            Return New Folder(LocalPath(FolderPath))
        End Function

        Public Function GetFile(ByVal FilePath As String) As File
            If Not FileExists(FilePath) Then Throw New FileNotFoundException("File not found: " & FilePath)
            Return New File(LocalPath(FilePath))
        End Function

        Public Sub MoveFile(ByVal Source As String, ByVal Destination As String)
            Dim d As String = Target(Source, Destination)
            ' Source must name one existing file. FileSystemObject also takes wildcards in the
            ' last part of the source path, here and in CopyFile, but this stub does not expand
            ' them, so such a source raises file not found.
            If Not FileExists(Source) Then Throw New FileNotFoundException("File not found: " & Source)
            If System.IO.File.Exists(d) Then Throw New IOException("File already exists: " & d)
            System.IO.File.Move(LocalPath(Source), d)
        End Sub

        Public Sub CopyFile(ByVal Source As String, ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
            Dim d As String = Target(Source, Destination)
            If Not FileExists(Source) Then Throw New FileNotFoundException("File not found: " & Source)
            If System.IO.File.Exists(d) AndAlso Not OverWriteFiles Then Throw New IOException("File already exists: " & d)
            System.IO.File.Copy(LocalPath(Source), d, True)
        End Sub

        ''' <summary>
        ''' This stub takes no Force argument. FileSystemObject's DeleteFile has one for read-only
        ''' files and also accepts wildcards.
        ''' </summary>
        Public Sub DeleteFile(ByVal FileSpec As String)
            If Not FileExists(FileSpec) Then Throw New FileNotFoundException("File not found: " & FileSpec)
            System.IO.File.Delete(LocalPath(FileSpec))
        End Sub

        Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal Unicode As Boolean = False) As TextStream
            If FileExists(FileName) AndAlso Not Overwrite Then Throw New IOException("File already exists: " & FileName)
            Return New TextStream(LocalPath(FileName), IOMode.ForWriting, Unicode)
        End Function

        Public Function OpenTextFile(ByVal FileName As String, Optional ByVal Mode As IOMode = IOMode.ForReading, Optional ByVal Create As Boolean = False, Optional ByVal Format As Tristate = Tristate.TristateFalse) As TextStream
            If Not FileExists(FileName) AndAlso (Mode = IOMode.ForReading OrElse Not Create) Then Throw New FileNotFoundException("File not found: " & FileName)
            Return New TextStream(LocalPath(FileName), Mode, Format = Tristate.TristateTrue)
        End Function

    End Class

    ''' <summary>
    ''' A text file opened for reading, writing or appending. Writing starts an empty file at once
    ''' (as FSO does); the file itself is held open only from the first read or write until Close,
    ''' so a stream that is never used or closed does not lock the file.
    ''' </summary>
    Public Class TextStream

        Private ReadOnly m_Path As String
        Private ReadOnly m_Mode As IOMode
        Private ReadOnly m_Encoding As Encoding
        Private m_Reader As StreamReader
        Private m_Writer As StreamWriter

        Friend Sub New(ByVal Path As String, ByVal Mode As IOMode, ByVal Unicode As Boolean)
            m_Path = Path
            m_Mode = Mode
            ' ASCII files use the system's code page, written without a byte order mark.
            m_Encoding = If(Unicode, Encoding.Unicode, If(Encoding.Default.CodePage = 65001, New UTF8Encoding(False), Encoding.Default))
            If Mode = IOMode.ForWriting Then
                System.IO.File.WriteAllBytes(Path, m_Encoding.GetPreamble())
            ElseIf Mode = IOMode.ForAppending AndAlso Not System.IO.File.Exists(Path) Then
                System.IO.File.WriteAllBytes(Path, New Byte() {})
            End If
        End Sub

        Private Function Reader() As StreamReader
            If m_Mode <> IOMode.ForReading Then Throw New IOException("Bad file mode")
            If m_Reader Is Nothing Then m_Reader = New StreamReader(New FileStream(m_Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete), m_Encoding, True)
            Return m_Reader
        End Function

        Private Function Writer() As StreamWriter
            If m_Mode = IOMode.ForReading Then Throw New IOException("Bad file mode")
            If m_Writer Is Nothing Then
                m_Writer = New StreamWriter(New FileStream(m_Path, FileMode.Append, FileAccess.Write, FileShare.ReadWrite Or FileShare.Delete), m_Encoding)
                m_Writer.AutoFlush = True
                m_Writer.NewLine = vbCrLf
            End If
            Return m_Writer
        End Function

        ''' <summary>
        ''' Only AtEndOfStream, ReadLine, WriteLine and Close are here. The FileSystemObject
        ''' TextStream also has Read, ReadAll, Write, Skip, SkipLine, WriteBlankLines, Line and
        ''' Column.
        ''' </summary>
        Public ReadOnly Property AtEndOfStream() As Boolean
            Get
                Return Reader().Peek() < 0
            End Get
        End Property

        Public Function ReadLine() As String
            Dim s As String = Reader().ReadLine()
            If s Is Nothing Then Throw New EndOfStreamException("Input past end of file")
            Return s
        End Function

        Public Sub WriteLine(Optional ByVal Text As String = "")
            Writer().WriteLine(Text)
        End Sub

        Public Sub Close()
            If m_Reader IsNot Nothing Then m_Reader.Dispose()
            If m_Writer IsNot Nothing Then m_Writer.Dispose()
            m_Reader = Nothing
            m_Writer = Nothing
        End Sub

    End Class

    Public Class File

        Private ReadOnly m_Info As FileInfo

        Friend Sub New(ByVal Path As String)
            m_Info = New FileInfo(Path)
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return m_Info.FullName
            End Get
        End Property

        Public ReadOnly Property Size() As Long
            Get
                m_Info.Refresh()
                Return m_Info.Length
            End Get
        End Property

        Public ReadOnly Property DateLastModified() As Date
            Get
                m_Info.Refresh()
                Return m_Info.LastWriteTime
            End Get
        End Property

    End Class

    Public Class Folder

        Private ReadOnly m_Path As String

        Friend Sub New(ByVal Path As String)
            m_Path = Path
        End Sub

        Public ReadOnly Property Files() As Files
            Get
                Return New Files(m_Path)
            End Get
        End Property

    End Class

    ''' <summary>The files of a folder when it was asked for.</summary>
    Public Class Files
        Implements System.Collections.IEnumerable

        Private ReadOnly m_Items As New List(Of File)

        Friend Sub New(ByVal FolderPath As String)
            For Each s As String In Directory.GetFiles(FolderPath)
                m_Items.Add(New File(s))
            Next
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function

    End Class

End Namespace
