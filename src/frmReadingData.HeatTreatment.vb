' The code gathers helper routines for a readings form. It reads settings from the Company table
' and maps average-period labels to minutes. It reads, checks and clears the LastAccessDate of job
' parameters listed in the readings grid, shifts reading times back by a number of minutes, and
' filters keys typed into two text boxes. It creates log folders and files under the application
' directory and appends lines to them through a Scripting.FileSystemObject. Grid rows carry
' JobIndex and ParaIndex values that index the shared j_lclJobs array, and each routine reports
' errors through DisplayError, so a failed function returns its type's default value.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the shared s_lclServerDetails array from the Company row, slots 0 to 4 in the order of
    ''' the query's columns, and returns a copy made by VB6.CopyArray, so a caller changing the
    ''' result does not touch the shared array. If the table has no rows, the slots keep whatever
    ''' they held before. On an error the function returns Nothing, and the DataSet is not disposed.
    ''' </summary>
    Private Function ServerDetails() As String()
        Err.Clear()
        On Error GoTo FormName_Error
        '**********************************************************************************
        'Function name      : ServerDetails
        'Purpose            : To Extract Details of the Server from Company Table
        'Returns            : Server Details Through an array
        '*********************************************************************************
        Dim rsServerDetails As DataSet
        Dim s_SqlStr As String
        s_SqlStr = ""
        s_SqlStr = "Select ServerName,ArchivePath,AverageType,RequestTime,LastAccessDate from Company"
        rsServerDetails = DataSetReturn(s_SqlStr)
        ' Only row 0 is read; any further Company rows are ignored.
        If rsServerDetails.Tables(0).Rows.Count > 0 Then
            ' IIf evaluates both branches, which is harmless here because ToString on a DBNull
            ' value gives an empty string rather than failing.
            s_lclServerDetails(0) = IIf(IsDBNull(rsServerDetails.Tables(0).Rows(0).Item("ServerName")), "", rsServerDetails.Tables(0).Rows(0).Item("ServerName").ToString)
            s_lclServerDetails(1) = IIf(IsDBNull(rsServerDetails.Tables(0).Rows(0).Item("ArchivePath")), "", rsServerDetails.Tables(0).Rows(0).Item("ArchivePath").ToString)
            s_lclServerDetails(2) = IIf(IsDBNull(rsServerDetails.Tables(0).Rows(0).Item("AverageType")), "", rsServerDetails.Tables(0).Rows(0).Item("AverageType").ToString)
            s_lclServerDetails(3) = IIf(IsDBNull(rsServerDetails.Tables(0).Rows(0).Item("RequestTime")), "", rsServerDetails.Tables(0).Rows(0).Item("RequestTime").ToString)
            ' LastAccessDate reaches the array as text through ToString, so its layout follows the
            ' current culture's date format, not a fixed pattern.
            If Not IsDBNull(rsServerDetails.Tables(0).Rows(0).Item("LastAccessDate")) Then
                s_lclServerDetails(4) = rsServerDetails.Tables(0).Rows(0).Item("LastAccessDate").ToString
            Else
                s_lclServerDetails(4) = ""
            End If
        End If
        rsServerDetails.Dispose()
        ServerDetails = VB6.CopyArray(s_lclServerDetails)
        Exit Function
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Matching is exact against five labels, and the result is minutes. For example "8 Hr" gives
    ''' 480 (8 × 60) and "1 Day" gives 1440 (24 × 60). Any other label, including differently spaced
    ''' or cased text, leaves 0, which callers need to treat as an unknown period.
    ''' </summary>
    Private Function AverageType(ByVal s_AverageType As String) As Short
        Err.Clear()
        On Error GoTo FormName_Error
        '**********************************************************************************
        'Function name      : AverageType
        'Purpose            : To Assign Period to Averagetype which is asked from user
        'Inputs             : s_AverageType ======= > Type of Average
        'Returns            : Period of the Average in Minutes
        '*********************************************************************************
        Dim s_AvgType As Short
        s_AvgType = 0
        Select Case s_AverageType
            Case "1 Min"
                s_AvgType = 1
            Case "6 Min"
                s_AvgType = 6
            Case "1 Hr"
                s_AvgType = 60
            Case "8 Hr"
                s_AvgType = 480
            Case "1 Day"
                s_AvgType = 1440
        End Select
        AverageType = s_AvgType
        Exit Function
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Returns True only when a matching JobParameter row exists and its LastAccessDate is DBNull.
    ''' A missing row gives False, the same result as a row with a date. With duplicate matches only
    ''' the first row decides.
    ''' </summary>
    Private Function CheckLastAccessDate(ByVal l_JobSrNo As Integer, ByVal s_PartParaCode As String) As Boolean
        Err.Clear()
        On Error GoTo FormName_Error
        '**********************************************************************************
        'Function name      : CheckLastAccessDate
        'Purpose            : To Extract Details of JobParameter,to check the LastAccessDate is Null or Not for Jobserial Number
        'Inputs             : l_JobSrNo ======= > Job Serial Number
        '                     s_PartParaCode == > Part Parameter Code
        'Returns            : True when the LastAccessDate is Null
        '*********************************************************************************
        Dim rsChkLastAccessDate As DataSet
        Dim s_SqlStr As String
        Dim b_lclLastDate As Boolean
        s_SqlStr = ""
        b_lclLastDate = False
        ' Single quotes in the parameter code are doubled to keep the SQL literal intact. The
        ' serial number is an Integer, so it is appended without quotes.
        s_SqlStr = "Select LastAccessDate from JobParameter where JobSerialNo=" & l_JobSrNo & " and  PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "'"
        rsChkLastAccessDate = DataSetReturn(s_SqlStr)
        If rsChkLastAccessDate.Tables(0).Rows.Count > 0 Then
            If IsDBNull(rsChkLastAccessDate.Tables(0).Rows(0).Item("LastAccessDate")) Then
                b_lclLastDate = True
            End If
        End If
        rsChkLastAccessDate.Dispose()
        CheckLastAccessDate = b_lclLastDate
        Exit Function
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Issues one UPDATE per grid row, clearing LastAccessDate for that row's job serial number and
    ''' parameter code. Rows naming the same pair repeat an update with the same effect. An error in
    ''' any row ends the loop, and updates already sent stay applied.
    ''' </summary>
    Private Sub UpdateLastAccessDateToNull()
        Err.Clear()
        On Error GoTo FormName_Error
        '**********************************************************************************
        'Function name      : UpdateLastAccessDateToNull()
        'Purpose            : To set Lastaccess date parameter wise to Null
        '*********************************************************************************
        Dim i_lclJobIndex, i_lclParaIndex As Short
        Dim i_lclCount As Short
        Dim l_lclJobSerialNo As Integer
        Dim s_lclJobParaCode As String
        Dim s_lclSqlStr As String
        i_lclJobIndex = 0
        i_lclParaIndex = 0
        i_lclCount = 0
        l_lclJobSerialNo = 0
        s_lclJobParaCode = ""
        s_lclSqlStr = ""
        ' Grid rows are read from 1 to RowCount. An empty grid sends no statements.
        For i_lclCount = 1 To grdReadings.RowCount
            ' JobIndex and ParaIndex are held in the grid as values that convert to Short. They
            ' must be valid positions in j_lclJobs and in that job's JobPrameters array, or the
            ' lookup raises an error.
            i_lclJobIndex = CShort(grdReadings.CellValue(i_lclCount, "JobIndex"))
            i_lclParaIndex = CShort(grdReadings.CellValue(i_lclCount, "ParaIndex"))
            l_lclJobSerialNo = j_lclJobs(i_lclJobIndex).l_JobSerialNumber
            s_lclJobParaCode = j_lclJobs(i_lclJobIndex).JobPrameters(i_lclParaIndex).s_Code
            s_lclSqlStr = "Update JobParameter set LastAccessDate=Null where JobSerialNo=" & l_lclJobSerialNo & " and  PartParaCode='" & Replace(s_lclJobParaCode, "'", "''") & "'"
            ExecuteNonQueryForDML(s_lclSqlStr)
        Next i_lclCount
        Exit Sub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' The RequestTime text is converted to Short implicitly under Option Strict Off. A DBNull
    ''' value gives an empty string, which fails that conversion and lands in the handler, so the
    ''' function returns 0. It also returns 0 when Company has no rows.
    ''' </summary>
    Private Function RequestTime() As Short
        Err.Clear()
        On Error GoTo FormName_Error
        '**********************************************************************************
        'Function name      : RequestTime
        'Purpose            : Function to fetch extract Request Interval from Company Table
        '*********************************************************************************
        Dim rsCompany As DataSet
        Dim s_lclSqlStr As String
        Dim i_lclRequestTime As Short
        s_lclSqlStr = ""
        s_lclSqlStr = "Select RequestTime from Company"
        rsCompany = DataSetReturn(s_lclSqlStr)
        If rsCompany.Tables(0).Rows.Count > 0 Then
            RequestTime = rsCompany.Tables(0).Rows(0).Item("RequestTime").ToString
        End If
        rsCompany.Dispose()
        Exit Function
FormName_Error: DisplayError(Err.Number, Err.Description, "", "")
    End Function

    ''' <summary>
    ''' Backspace and Enter pass straight through, because Keys.Back and Keys.Enter equal their
    ''' ASCII codes 8 and 13. Every other key must pass NumericCheckValidation and MaxLengthCheck
    ''' with limit 3, both given the trimmed text as it stands before this key is inserted. A
    ''' rejected key sets KeyAscii to 0 and keeps focus in the box.
    ''' </summary>
    Private Sub txtArchPath_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtArchPath.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Err.Clear()
        On Error GoTo FormName_Error
        '********************************************************************************
        'Function name  : txtArchPath_KeyPress
        'Purpose        : 1. This function checks For the corrrect data type And Length
        '*********************************************************************************

        If KeyAscii <> System.Windows.Forms.Keys.Back And KeyAscii <> System.Windows.Forms.Keys.Enter Then
            If cPQMS.NumericCheckValidation(KeyAscii, Trim(Me.txtArchPath.Text), " Display Minutes ", False, False) = False Then
                KeyAscii = 0
                Me.txtArchPath.Focus()
                GoTo EventExitSub
            End If
            If cPQMS.MaxLengthCheck(Trim(Me.txtArchPath.Text), 3) = False Then
                KeyAscii = 0
                Me.txtArchPath.Focus()
                GoTo EventExitSub
            End If
        End If
        '*****************************Trap the Error********************************
        GoTo EventExitSub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
        '******************************End of the Trap******************************
EventExitSub:
        ' Every path, including the error handler, ends here. Writing Chr(0) and setting Handled
        ' suppresses a rejected key, while after an error KeyAscii is unchanged and the key goes
        ' through.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the same key rules as txtArchPath_KeyPress, including the limit of 3, to the
    ''' txtDisplayHr box.
    ''' </summary>
    Private Sub txtDisplayHr_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtDisplayHr.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Err.Clear()
        On Error GoTo FormName_Error
        '********************************************************************************
        'Function name  : txtDisplayHr_KeyPress
        'Purpose        : 1. This function checks For the corrrect data type And Length
        '*********************************************************************************

        If KeyAscii <> System.Windows.Forms.Keys.Back And KeyAscii <> System.Windows.Forms.Keys.Enter Then
            If cPQMS.NumericCheckValidation(KeyAscii, Trim(Me.txtDisplayHr.Text), " Display Minutes ", False, False) = False Then
                KeyAscii = 0
                Me.txtDisplayHr.Focus()
                GoTo EventExitSub
            End If
            If cPQMS.MaxLengthCheck(Trim(Me.txtDisplayHr.Text), 3) = False Then
                KeyAscii = 0
                Me.txtDisplayHr.Focus()
                GoTo EventExitSub
            End If
        End If
        '*****************************Trap the Error********************************
        GoTo EventExitSub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
        '******************************End of the Trap******************************
EventExitSub:
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Joins the date and time, subtracts d_DiffHrs as minutes (despite the name), and writes both
    ''' parts back through the ByRef parameters. For example, 12:30 AM with d_DiffHrs = 45 becomes
    ''' 11:45 PM on the previous day, with the date moved back accordingly. The returned time drops
    ''' seconds.
    ''' </summary>
    Private Sub HTReadingDateTime(ByRef d_ReadingDate As Date, ByRef s_ReadingTime As String, ByVal d_DiffHrs As Double)
        Err.Clear()
        On Error GoTo FormName_Error
        '********************************************************************************
        'Function name      : HTReadingDateTime
        'Purpose            : 1. To manipulate the DataTime Field For Calculating DifferenceTime
        '                     2. Returns The Date And Time to be processed in GetReadings
        'Parameters         : 1. d_ReadingDate is accessed by reference for returning purposes
        '                     2. s_ReadingTime is accessed by reference for returning purposes
        '                        In End Of the Function The Value Of d_ReadingDate And s_ReadingTime
        '                        Is returned to the Calling Function
        '                     3. d_DiffHrs is passed by Value to this function
        '********************************************************************************
        Dim s_TempFullDate As String

        s_TempFullDate = ""
        ' The round trip through MM/dd/yyyy text relies on CDate parsing that layout under the
        ' current culture. A culture that reads day first would swap day and month for days up to
        ' 12.
        s_TempFullDate = VB6.Format(d_ReadingDate, "MM/dd/yyyy") & " " & VB6.Format(s_ReadingTime, "hh:mm:ss AM/PM")
        s_TempFullDate = CStr(DateAdd(DateInterval.Minute, -d_DiffHrs, CDate(s_TempFullDate)))
        d_ReadingDate = CDate(VB6.Format(s_TempFullDate, "MM/dd/yyyy"))
        s_ReadingTime = VB6.Format(s_TempFullDate, "hh:mm AM/PM")
        Exit Sub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Takes the parameter code from the first grid row only, then reads LastAccessDate for that
    ''' code at this station. The station is g_StationplusUser for Windows users and
    ''' gblLocalHostName otherwise. When no row matches or the value is empty, both ByRef outputs
    ''' keep the values the caller passed in.
    ''' </summary>
    Private Sub LastReadingDateTime(ByRef d_CurrentDt As Date, ByRef d_CurrentTm As Date)
        Err.Clear()
        On Error GoTo FormName_Error
        '********************************************************************************
        'Function name  : LastReadingDateTime
        'Purpose        : To Extract LastAccess Date From JobParameter Table
        'Parameters     : d_CurrentDt is accessed by reference for returning purposes
        '                 d_CurrentTm is accessed by reference for returning purposes
        '                 The Value Of d_CurrentDt And d_CurrentTm Is returned to the Calling Function
        '********************************************************************************

        Dim rsLastAccessDate As DataSet
        Dim s_SqlStr As String
        Dim l_lclJobSr As Integer
        Dim i_lclJobIndex As Short
        Dim i_lclParaIndex As Short
        Dim s_lclPartparaCode As String
        Dim i_lclRowCount As Short

        s_SqlStr = ""
        i_lclJobIndex = 0
        i_lclParaIndex = 0
        i_lclRowCount = 0
        l_lclJobSr = 0
        s_lclPartparaCode = ""
        ' The Exit For makes this loop run at most once. With an empty grid the code stays empty
        ' and the query searches for an empty PartParaCode.
        For i_lclRowCount = 1 To grdReadings.RowCount
            i_lclJobIndex = CShort(grdReadings.CellValue(i_lclRowCount, "JobIndex"))
            i_lclParaIndex = CShort(grdReadings.CellValue(i_lclRowCount, "ParaIndex"))
            l_lclJobSr = j_lclJobs(i_lclJobIndex).l_JobSerialNumber
            s_lclPartparaCode = j_lclJobs(i_lclJobIndex).JobPrameters(i_lclParaIndex).s_Code
            Exit For
        Next i_lclRowCount
        s_SqlStr = "Select LastAccessDate from JobParameter where PartParaCode ='" & Replace(s_lclPartparaCode, "'", "''") & "' and " & " Stationno =  '" & Replace(CStr(IIf(g_WindowsUser = True, g_StationplusUser, gblLocalHostName)), "'", "''") & "'"
        rsLastAccessDate = DataSetReturn(s_SqlStr)
        If rsLastAccessDate.Tables(0).Rows.Count > 0 Then
            If rsLastAccessDate.Tables(0).Rows(0).Item("LastAccessDate").ToString <> "" Then
                ' The date output keeps only the day. The time output keeps hours and minutes with
                ' seconds forced to 00, so 10:15:42 AM becomes 10:15:00 AM, and CDate of that
                ' time-only text carries the default date part.
                d_CurrentDt = CDate(VB6.Format(rsLastAccessDate.Tables(0).Rows(0).Item(0).ToString, "dd-MMM-yyyy"))
                d_CurrentTm = CDate(VB6.Format(rsLastAccessDate.Tables(0).Rows(0).Item(0).ToString, "hh:mm:00 AM/PM"))
            End If
        End If
        rsLastAccessDate.Dispose()
        Exit Sub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Makes sure the folder under the application directory, its LogFiles subfolder and the text
    ''' file named by s_TextFile all exist, creating only what is missing. Existing files are left
    ''' untouched, so earlier log lines are not lost.
    ''' </summary>
    Private Sub CreateLogFileFolderFile(Optional ByVal s_TextFile As String = "", Optional ByRef v_FileSystemObjects As Object = Nothing)
        Err.Clear()
        On Error GoTo FormName_Error
        Dim v_lclFileSystemObject As Object
        v_lclFileSystemObject = CreateObject("Scripting.FileSystemObject")
        If v_lclFileSystemObject.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName) = False Then
            v_lclFileSystemObject.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName)
            v_lclFileSystemObject.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles")
        Else
            If v_lclFileSystemObject.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles") = False Then
                v_lclFileSystemObject.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles")
                ' A file created in this branch is then found by the FileExists check below. That
                ' check covers the cases where both folders already existed or were just created
                ' in the first branch.
                v_lclFileSystemObject.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & s_TextFile).Close()
            End If
        End If

        If v_lclFileSystemObject.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & s_TextFile) = False Then
            v_lclFileSystemObject.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & s_TextFile).Close()
        End If
        Exit Sub

FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Shows or hides the archive-path and display-hour labels and text boxes together with the
    ''' furnace stop button, so the five controls always share one visibility state.
    ''' </summary>
    Private Sub VisibleLabelTextBox(ByVal b_Visible As Boolean)
        Err.Clear()
        On Error GoTo FormName_Error
        '********************************************************************************
        'Sub name  : VisibleLabelTextBox
        'Purpose   : 1.Hide/shows the component
        'Inputs    : 1. b_Visible
        'Outputs   : None
        'Returns   : Nothing
        '********************************************************************************
        lblArchivePathHrs.Visible = b_Visible
        txtArchPath.Visible = b_Visible
        lblDisplayHr.Visible = b_Visible
        txtDisplayHr.Visible = b_Visible
        cmdFurnaceStop.Visible = b_Visible

        Exit Sub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Opens the LogFiles text file for appending, writes one line and closes it on every call, so
    ''' each message is flushed at once. OpenTextFile is not asked to create the file, so it must
    ''' already exist, as CreateLogFileFolderFile ensures, or the call fails into DisplayError.
    ''' </summary>
    Private Sub WriteLogFileForPHT(ByVal v_FileSystemObject As Object, ByVal s_TextFile As String, ByVal s_LogMsg As String)

        Err.Clear()
        On Error GoTo FormName_Error

        Dim t As Scripting.TextStream
        t = v_FileSystemObject.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & s_TextFile, Scripting.IOMode.ForAppending)
        t.WriteLine((s_LogMsg))
        t.Close()
        t = Nothing

        Exit Sub

FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Records the period in the TrapPlantScape table, then ensures the ServerLog folder and file
    ''' exist, then appends a message to the file. The dates are put into the SQL through implicit
    ''' string conversion, so their text follows the current culture. If the insert fails, the
    ''' handler runs before b_lclFetchTime is set and before anything is written to the file.
    ''' </summary>
    Private Sub ServerNotResponding(ByVal d_StartDateTime As Date, ByVal d_EndDateTime As Date, ByVal s_ServerName As String, ByVal v_FileSystemObject As Object, ByVal s_TextFile As String)
        Err.Clear()
        On Error GoTo FormName_Error
        '**********************************************************************************
        'Sub name           : ServerNotResponding
        'Purpose            : write data into database and Text file which belongs to server not reponding perios
        'Returns            : Nothing
        '*********************************************************************************
        Dim s_lclSqlStr As String
        Dim s_lclLogMsg As String
        s_lclSqlStr = ""
        s_lclLogMsg = ""
        s_lclSqlStr = "Insert into TrapPlantScape(StartDateTime,EndDateTime,ServerName) "
        s_lclSqlStr = s_lclSqlStr & " values('" & d_StartDateTime & "','" & d_EndDateTime & "','" & Replace(s_ServerName, "'", "''") & "')"
        ExecuteNonQueryForDML(s_lclSqlStr)
        ' The flag is raised only after the insert has been sent without error.
        b_lclFetchTime = True
        ' The message names the server and both ends of the period in dd-MMM-yyyy hh:mm AM/PM
        ' form, joined by " To ".
        s_lclLogMsg = s_ServerName & " server is not responding for selected period " & VB6.Format(d_StartDateTime, "dd-MMM-yyyy hh:mm AM/PM") & " To " & VB6.Format(d_EndDateTime, "dd-MMM-yyyy hh:mm AM/PM")
        If v_FileSystemObject.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ServerLog") = False Then
            v_FileSystemObject.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ServerLog")
            v_FileSystemObject.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ServerLog\" & s_TextFile).Close()
        End If
        If v_FileSystemObject.FileExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ServerLog\" & s_TextFile) = False Then
            v_FileSystemObject.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ServerLog\" & s_TextFile).Close()
        End If
        WriteLogFileForServerFurnace(v_FileSystemObject, s_TextFile, s_lclLogMsg)
        Exit Sub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Works like WriteLogFileForPHT but appends to the ServerLog folder. The file must exist
    ''' beforehand, as ServerNotResponding ensures just before calling it.
    ''' </summary>
    Private Sub WriteLogFileForServerFurnace(ByVal v_FileSystemObject As Object, ByVal s_TextFile As String, ByVal s_LogMsg As String)
        Err.Clear()
        On Error GoTo FormName_Error
        '**********************************************************************************
        'Sub name           : WriteLogFileForServerFurnace
        'Purpose            : write data into Text file for server not responding
        'Inputs             : v_FileSystemObject, s_TextFile, s_LogMsg
        'Returns            : Nothing
        '*********************************************************************************
        Dim t As Scripting.TextStream
        t = v_FileSystemObject.OpenTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\ServerLog\" & s_TextFile, Scripting.IOMode.ForAppending)
        t.WriteLine((s_LogMsg))
        t.Close()
        t = Nothing
        Exit Sub
FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    ''' <summary>
    ''' Fills two colour states held as OLE colour values, then starts tmrBlink. State 0 is red text
    ''' on the form's background, and state 1 uses the form's back colour for both text and
    ''' background, which makes the text invisible against the form.
    ''' </summary>
    Private Sub BlinkLabel()
        Err.Clear()
        On Error GoTo FormName_Error
        '***************************************************************************************
        'Sub name       : BlinkLabel
        'Purpose        : To make the label Blink
        'Returns        : Nothing
        '*****************************************************************************************

        ForeColors(0, 0) = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
        BackColors(0, 0) = System.Drawing.ColorTranslator.ToOle(Me.BackColor)
        ForeColors(1, 0) = System.Drawing.ColorTranslator.ToOle(Me.BackColor)
        BackColors(1, 0) = System.Drawing.ColorTranslator.ToOle(Me.BackColor)
        tmrBlink.Enabled = True

        Exit Sub

FormName_Error:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
End Class
