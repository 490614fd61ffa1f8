' Moves finished data files for one share folder, chosen by index into s_lclShareFolderPath, into
' the application's ProcessFiles folder, oldest first. The CSVFileDate table is emptied, then
' filled with the name and timestamp of each listed file, then read back sorted by date, so that
' files are handled in timestamp order. The flag b_lclCSVFileDumped reports whether the share
' folder was usable. When g_SellanexEngineCSVFile is set, each moved file is also copied to a
' monthly backup folder under the share.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

#Region "   Declaration   "
#End Region
#Region "   Functions & Subs   "
    Private Sub GetSellanexCSVFile(Optional ByRef i_Cnt As Short = 0)
        Dim i_Cnt1 As Short
        Dim i_Cnt2 As Short
        Dim i, j, k, l, srvr, m As String
        Dim fso As New Scripting.FileSystemObject
        Dim afile As Scripting.File
        Dim aDateFile As Date
        Dim i_RecCnt As Integer
        Dim rsTemp1 As DataSet
        Dim FolderPath As Object
        Dim FileInFolder As Object

        Err.Clear()
        On Error GoTo error_Renamed
        i_RecCnt = 0

        i_Cnt1 = 0
        i_Cnt2 = 0
        i = ""
        j = ""
        k = ""
        srvr = ""
        l = ""

        'Check whether the folder containing the data files exists.
        FolderPath = CreateObject("Scripting.FileSystemObject")
        'If the specified folder contained data file doesnot exists stop processing and label the message.

        If FolderPath.FolderExists("" & Trim(s_lclShareFolderPath(i_Cnt)) & "\") = True Then

            FileInFolder = FolderPath.GetFolder("" & Trim(s_lclShareFolderPath(i_Cnt)) & "\")
            ' The flag is set as soon as the folder exists, even if it holds no files.
            b_lclCSVFileDumped = True
        Else

            RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgNotFoundTrimPCS, Trim(s_lclShareFolderPath(i_Cnt)) & " ", "", 0, 0, "", "")
            b_lclCSVFileDumped = False
            Exit Sub
        End If

        FileInFolder = FileInFolder.Files

        ' The ProcessFiles subfolder must exist before the move below, or MoveFile would fail.
        If FolderPath.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName) = False Then
            FolderPath.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName)
            FolderPath.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles")
        Else
            If FolderPath.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles") = False Then
                FolderPath.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles")
            End If
        End If

        FLstCSV.Path = s_lclShareFolderPath(i_Cnt)

        ' g_ExcelSCL selects whether .csv or .xls files are listed.
        If g_ExcelSCL = False Then
            FLstCSV.Pattern = "*.csv"
        Else
            FLstCSV.Pattern = "*.xls"
        End If

        FLstCSV.Refresh()


        ' Rows from an earlier run are removed so that only the files listed now are processed.
        m = "Delete from CSVFileDate"
        ExecuteNonQueryForDML(m)

        For i_Cnt1 = 0 To FLstCSV.Items.Count - 1
            j = FLstCSV.Path & "\" & FLstCSV.Items(i_Cnt1)
            afile = fso.GetFile(j)
            aDateFile = FileDateTime(afile.Path)
            ' Apostrophes in file names are doubled so they stay inside the SQL string literal.
            m = "Insert into CSVFileDate values ('" & Replace(FLstCSV.Items(i_Cnt1), "'", "''") & "','" & CStr(aDateFile) & "')"
            ExecuteNonQueryForDML(m)
        Next

        m = "select * from CSVFileDate order by FileDate"
        rsTemp1 = DataSetReturn(m)

        lblNoCSVFile.Text = objLanguage.GetResString(3944)

        For i_RecCnt = 0 To rsTemp1.Tables(0).Rows.Count - 1

            i = s_lclShareFolderPath(i_Cnt) & "\" & rsTemp1.Tables(0).Rows(i_RecCnt).Item("FName").ToString

            afile = fso.GetFile(i)
            ' Both times are cut to whole minutes, and a file modified in the last five minutes is
            ' skipped until a later call. For example, at 10:06 the cutoff is 10:01, and a file
            ' modified at 10:03 gives -2, so it is skipped.
            If DateDiff(DateInterval.Minute, CDate(VB6.Format(afile.DateLastModified, "dd/mmm/yyyy hh:mm")), CDate(VB6.Format(DateAdd(DateInterval.Minute, -5, Now), "dd/mmm/yyyy hh:mm"))) < 0 Then

            Else
                ' A file whose name is already in ProcessFiles is left in the share folder.
                If FolderPath.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles\" & rsTemp1.Tables(0).Rows(i_RecCnt).Item("FName").ToString) = False Then
                    ' The target ends in a backslash, so the file keeps its name.
                    fso.MoveFile(i, My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles\")

                    If g_SellanexEngineCSVFile Then

                        ' The backup subfolder is named after the current month and year, so each
                        ' month gets its own folder.
                        l = VB6.Format(Now.Date, "MMMYYYY")
                        If Not fso.FolderExists(s_lclShareFolderPath(i_Cnt) & "\ProqmsBackup") Then
                            fso.CreateFolder(s_lclShareFolderPath(i_Cnt) & "\ProqmsBackup")
                        End If

                        If Not fso.FolderExists(s_lclShareFolderPath(i_Cnt) & "\ProqmsBackup\" & l) Then
                            fso.CreateFolder(s_lclShareFolderPath(i_Cnt) & "\ProqmsBackup\" & l)
                        End If
                        ' The copy is taken from the moved file in ProcessFiles and overwrites any
                        ' backup with the same name.
                        fso.CopyFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ProcessFiles\" & rsTemp1.Tables(0).Rows(i_RecCnt).Item("FName").ToString, s_lclShareFolderPath(i_Cnt) & "\ProqmsBackup\" & l & "\", True)

                    End If
                End If
            End If

        Next

        lblNoCSVFile.Text = ""


        rsTemp1.Dispose()
        Exit Sub
error_Renamed:
        ' Error 70 is permission denied, which is reported as missing access rights and clears the
        ' flag.
        If Err.Number = 70 Then
            RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgNoAccessRights, "", "", 0, 0, "", "")
            b_lclCSVFileDumped = False
        Else
            DisplayError(Err.Number, Err.Description, "", "")
        End If

    End Sub

#End Region

End Class
