' Appends timestamped text lines to per-day files and builds the folder trees they and other
' history data live in, all beneath the application directory joined with s_lclAppFolderName. Each
' writer opens today's file for appending, or creates it if absent, writes, then closes it, so no
' stream stays open between calls. The folder builders check each level from the root down and
' create only the missing ones, so repeated calls are harmless. Any runtime error jumps to the
' routine's ErrHndl label, is reported through DisplayError, and ends that call without
' rethrowing.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes s_message to today's file under HistoryFiles\Unscanned\s_MappedFolder\ plus a month
    ''' folder. The flags choose the lines: b_PartNo adds one line with the part number, b_MachineNo
    ''' adds one with the machine number, both give two lines, and neither still opens or creates
    ''' the file but writes nothing.
    ''' </summary>
    Private Sub WriteLogFile(ByVal s_message As String, ByVal s_MappedFolder As String, Optional ByVal s_PartNo As String = "", Optional ByVal s_FileName As String = "", Optional ByVal s_MachineNo As String = "", Optional ByVal b_PartNo As Boolean = False, Optional ByVal b_MachineNo As Boolean = False)
        Dim fs As Scripting.FileSystemObject
        fs = New Scripting.FileSystemObject
        Err.Clear()
        On Error GoTo ErrHndl
        Dim Path, sFile As String
        Dim s_FldrName As String
        Dim MyFile As Scripting.TextStream
        Dim fso As Object
        sFile = ""
        Path = ""
        Path = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\"
        fso = CreateObject("Scripting.FileSystemObject")
        ' Day and month are not zero-padded, so day 5 of month 3 gives a name starting "53", then
        ' the four-digit year and ".txt".
        sFile = DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt"
        ' Each level is created only if missing. A freshly created parent cannot already hold the
        ' child, so every branch ends with Unscanned and the mapped folder both present.
        If fso.FolderExists(Path) = False Then
            fso.CreateFolder(Path)
            Path = Path & "Unscanned\"
            If fso.FolderExists(Path) = False Then
                fso.CreateFolder(Path)
                Path = Path & s_MappedFolder & "\"
                If fso.FolderExists(Path) = False Then
                    fso.CreateFolder(Path)
                End If
            End If

        Else
            Path = Path & "Unscanned\"
            If fso.FolderExists(Path) = False Then
                fso.CreateFolder(Path)
                Path = Path & s_MappedFolder & "\"
                If fso.FolderExists(Path) = False Then
                    fso.CreateFolder(Path)
                End If
            Else
                Path = Path & s_MappedFolder & "\"
                If fso.FolderExists(Path) = False Then
                    fso.CreateFolder(Path)
                End If
            End If
        End If

        ' Month abbreviation plus year, such as "Mar" followed by the year. The abbreviation
        ' follows the current culture.
        s_FldrName = VB6.Format(Now.Date, "MMM") + VB6.Format(Now.Date, "yyyy")
        Path = Path & s_FldrName & "\"
        'To Supress dialog box
        If fso.FolderExists(Path) = False Then
            fso.CreateFolder(Path)
        End If
        ' Appending keeps earlier entries from the same day. CreateTextFile with overwrite True
        ' runs only when no file exists yet.
        If fs.FileExists(Path & "\" & sFile) Then
            MyFile = fs.OpenTextFile(Path & "\" & sFile, Scripting.IOMode.ForAppending, False)
        Else
            MyFile = fs.CreateTextFile(Path & "\" & sFile, True)
        End If
        ' An empty part or machine number writes the bare message. Otherwise the number follows
        ' the message, with s_FileName in parentheses, for example "msg" & "P1" & "(a.txt)" giving
        ' "msgP1(a.txt)".
        If b_PartNo = True Then
            If s_PartNo = "" Then
                MyFile.WriteLine(s_message)
            Else
                MyFile.WriteLine(s_message & s_PartNo & "(" & s_FileName & ")")
            End If
        End If
        If b_MachineNo = True Then
            If s_MachineNo = "" Then
                MyFile.WriteLine(s_message)
            Else
                MyFile.WriteLine(s_message & s_MachineNo & "(" & s_FileName & ")")
            End If
        End If
        MyFile.Close()
        MyFile = Nothing
        fs = Nothing
Exit Sub
ErrHndl:
        Call DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Ensures that HistoryFiles\UCase(s_lclFolderName)\s_PartCode\s_MonYrFolder exists, and moves
    ''' no file itself. The upper-casing makes differently cased folder names map to one directory.
    ''' </summary>
    Private Sub CreateFolderNMoveFile(ByVal s_PartCode As String, ByVal s_MonYrFolder As String)
        Dim fs As Scripting.FileSystemObject
        fs = New Scripting.FileSystemObject
        Err.Clear()
        On Error GoTo ErrHndl
        ' The tree is walked from the top down. When a level has to be created, its children
        ' cannot exist yet, so they are created without checking. When a level already exists, the
        ' next level is tested before it is created.
        If Not fs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles") Then
            fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles")
            fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName))
            fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode)
            If Not fs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder) Then
                fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder)
            End If
        Else
            If Not fs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName)) Then
                fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName))
                fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode)
                If Not fs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder) Then
                    fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder)
                End If
            Else
                If Not fs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode) Then
                    fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode)
                    If Not fs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder) Then
                        fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder)
                    End If
                Else
                    If Not fs.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder) Then
                        fs.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\HistoryFiles\" & UCase(s_lclFolderName) & "\" & s_PartCode & "\" & s_MonYrFolder)
                    End If
                End If
            End If
        End If
Exit Sub
ErrHndl:
        Call DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Adds one entry to today's file in LogFiles: s_AppendMsg joined directly to s_FileName, then
    ''' a line of asterisks that separates entries. The ByRef arguments are read and never changed.
    ''' </summary>
    Private Sub WriteLogFilesInLogFolder(ByRef s_AppendMsg As String, ByRef s_FileName As String)
        Dim fs As Scripting.FileSystemObject
        fs = New Scripting.FileSystemObject
        Err.Clear()
        On Error GoTo ErrHndl
        Dim Path, sFile As String
        Dim MyFile As Scripting.TextStream
        Dim fso As Object
        Path = ""
        sFile = ""
        Path = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\"
        fso = CreateObject("Scripting.FileSystemObject")
        sFile = DateAndTime.Day(Now.Date) & Month(Now.Date) & Year(Now.Date) & ".txt"
        'To Supress dialog box
        If fso.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles") = False Then
            fso.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles")
            fso.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles" & "\" & sFile).Close()
        End If
        If fs.FileExists(Path & sFile) Then
            MyFile = fs.OpenTextFile(Path & sFile, Scripting.IOMode.ForAppending, False)
        Else
            MyFile = fs.CreateTextFile(Path & sFile, True)
        End If
        ' No separator is inserted between the message and the file name, so the caller's message
        ' must include any spacing or punctuation it needs.
        MyFile.WriteLine(s_AppendMsg & s_FileName)
        MyFile.WriteLine("****************************")
        MyFile.Close()
        MyFile = Nothing
        fs = Nothing
Exit Sub
ErrHndl:
        Call DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub
    End Sub
End Class
