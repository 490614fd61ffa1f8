' Checks instrument readings against widened spec limits for the job parameters held in j_lclJobs,
' and adds a text log entry for each reading that falls outside them. GetParaIndex finds a
' parameter by its description and returns its parameter and job positions joined by "||".
' CheckReadingInConfigLimit takes such positions and sets the shared flag b_lclDumpReading. When a
' reading fails, it also sets d_lclReading and records the reading through
' InsertIntoOutOfSpecReading and WriteSELLANEXLogFiles. All three routines pass runtime errors to
' DisplayError rather than raising them.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmReadingData
	Inherits System.Windows.Forms.Form
#Region "Decleartion"
#End Region
    ''' <summary>
    ''' Compares the trimmed description with the trimmed description of each searched parameter.
    ''' The loops do not stop at a match, so when a description occurs more than once the last match
    ''' wins.
    ''' </summary>
    Private Function GetParaIndex(ByVal s_ParaDesc As String) As String

        Dim i_JobLoopCounter As Integer = 0
        Dim i_paraloopCounter As Integer = 0
        Dim i_JobIndex As Integer = 0
        Dim i_ParaIndex As Integer = 0
        Dim b_ParameterFound As Boolean

        On Error GoTo GetParaIndex_Err
        b_ParameterFound = False
        ' Both loops stop one short of the array length, so the last job and each job's last
        ' parameter are never searched.
        For i_JobLoopCounter = 0 To j_lclJobs.Length - 2
            For i_paraloopCounter = 0 To j_lclJobs(i_JobLoopCounter).JobPrameters.Length - 2
                If s_ParaDesc.Trim = j_lclJobs(i_JobLoopCounter).JobPrameters(i_paraloopCounter).s_ParameterDesc.Trim Then
                    i_ParaIndex = i_paraloopCounter
                    i_JobIndex = i_JobLoopCounter
                    b_ParameterFound = True
                End If
            Next i_paraloopCounter
        Next i_JobLoopCounter
        ' A match on parameter 3 of job 1 returns "3||1". No match returns an empty string.
        If b_ParameterFound = True Then
            GetParaIndex = CStr(i_ParaIndex) & "||" & CStr(i_JobIndex)
        Else
            GetParaIndex = ""
        End If

        Exit Function

' After the error is shown, the function returns its default value, Nothing, instead of a position
' string.
GetParaIndex_Err:
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function
	''' <summary>
	''' When the job's s_SingleSwitch is "Y", nothing is checked and b_lclDumpReading keeps whatever
	''' value it already had.
	''' </summary>
	Private Sub CheckReadingInConfigLimit(ByRef i_JobIndex As Short, ByRef i_ParaIndex As Short, ByRef s_Reading As String, ByRef s_ReadingDate As String, ByRef s_ReadingTime As String, Optional ByVal s_FileName As String = "")

		Dim d_lclLSLLimit As Double
		Dim d_calUSLPercent As Double
		Dim d_lclSettingValue As Double
        Dim d_calLSLPercent As Double
        Dim d_calOldUSLPercent As Double
        Dim d_calOldLSLPercent As Double
		Dim s_lclAckChannelNo As String

		On Error GoTo CheckReadingInConfigLimit_Err

        d_lclLSLLimit = 0
        d_calLSLPercent = 0
		d_lclSettingValue = 0
		d_calUSLPercent = 0
        d_calOldUSLPercent = 0
        d_calOldLSLPercent = 0

        s_lclAckChannelNo = ""

        s_lclAckChannelNo = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).s_AckChannelNo

        If j_lclJobs(i_JobIndex).s_SingleSwitch <> "Y" Then
            ' A percent of zero or less turns the limit check off, and every reading is accepted.
            If i_lclPercent > 0 Then
                d_calOldUSLPercent = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).d_USLvalue
                d_calOldLSLPercent = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).d_LSLvalue
                d_lclSettingValue = j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).d_Settingvalue

                d_lclLSLLimit = 0
                ' The band is widened on both sides by i_lclPercent percent of its width. For
                ' example, USL 10, LSL 6 and 25 percent give a width of 4 and a margin of 1, so
                ' the band runs from 5 to 11.
                d_lclLSLLimit = d_calOldUSLPercent - d_calOldLSLPercent
                d_calLSLPercent = d_lclLSLLimit * i_lclPercent / 100
                d_calLSLPercent = d_calOldLSLPercent - d_calLSLPercent
                d_calUSLPercent = d_lclLSLLimit * i_lclPercent / 100
                d_calUSLPercent = d_calOldUSLPercent + d_calUSLPercent

                ' The reading plus the setting value is tested, and both bounds count as inside. A
                ' reading of 4.5 with a setting of 0.5 gives 5, which is accepted. A non-numeric
                ' s_Reading makes CDbl raise an error, which goes to the handler.
                If (((CDbl(s_Reading) + d_lclSettingValue) >= d_calLSLPercent) And ((CDbl(s_Reading) + d_lclSettingValue) <= d_calUSLPercent)) Then
                    b_lclDumpReading = True
                Else
                    b_lclDumpReading = False
                    ' The failing value is kept with the setting offset already added.
                    d_lclReading = CDbl(s_Reading) + d_lclSettingValue
                    ' A raw reading of zero is still written to the log file but is not stored as
                    ' an out-of-spec reading.
                    If CDbl(s_Reading) <> 0 Then
                        Call InsertIntoOutOfSpecReading(i_ParaIndex, i_JobIndex, s_ReadingDate, s_ReadingTime)
                    End If
                    ' The log gets the raw reading without the offset, and the setting value is
                    ' passed separately. The Double is turned into text by the String parameter.
                    Call WriteSELLANEXLogFiles(i_JobIndex, i_ParaIndex, s_ReadingDate, s_ReadingTime, CDbl(s_Reading), d_lclSettingValue, "", s_FileName)
                End If
            Else
                b_lclDumpReading = True
            End If
        End If
		Exit Sub

CheckReadingInConfigLimit_Err:
        Call DisplayError(Err.Number, Err.Description, "", "")
		Exit Sub
	End Sub
    ''' <summary>
    ''' Appends one block of lines for a single reading to a per-day text file in the LogFiles
    ''' folder under the application directory. The job and parameter fields come from j_lclJobs at
    ''' the given positions.
    ''' </summary>
    Private Sub WriteSELLANEXLogFiles(ByRef i_JobIndex As Short, ByRef i_ParaIndex As Short, ByRef s_ReadingDate As String, ByRef s_ReadingTime As String, ByRef s_Reading As String, ByRef d_Settingvalue As Double, ByRef s_AppendMsg As String, Optional ByVal s_FileName As String = "")

        Dim oTxtStream As Scripting.TextStream
        Dim oFSO As New Scripting.FileSystemObject
        Dim s_FSO As Object

        Dim s_LogFileName As String
        Dim s_Path As String

        On Error GoTo WriteSELLANEXLogFiles_Err

        s_LogFileName = ""
        s_Path = ""

        s_Path = My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\"

        s_FSO = CreateObject("Scripting.FileSystemObject")

        ' The file name is the day, month and year digits joined with no padding or separators.
        ' Heat-treatment mode names the file after the reading's date, and every other mode uses
        ' today's date.
        If g_HeatTreatment = True Then
            s_LogFileName = CStr(Microsoft.VisualBasic.DateAndTime.Day(s_ReadingDate)) & CStr(Microsoft.VisualBasic.DateAndTime.Month(s_ReadingDate)) & CStr(Microsoft.VisualBasic.DateAndTime.Year(s_ReadingDate)) & ".txt"
        Else
            s_LogFileName = CStr(Microsoft.VisualBasic.DateAndTime.Day(Now.Date)) & CStr(Microsoft.VisualBasic.DateAndTime.Month(Now.Date)) & CStr(Microsoft.VisualBasic.DateAndTime.Year(Now.Date)) & ".txt"
        End If

        ' On first use, the folder is created along with an empty file for this day, so the
        ' existence check below finds the file.
        If s_FSO.FolderExists(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles") = False Then
            s_FSO.CreateFolder(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles")
            s_FSO.CreateTextFile(My.Application.Info.DirectoryPath & s_lclAppFolderName & "\LogFiles\" & s_LogFileName).Close()
        End If

        ' An existing file is opened for appending. Otherwise a new file is created, with
        ' overwrite allowed and non-Unicode text.
        If oFSO.FileExists(s_Path & s_LogFileName) = True Then
            oTxtStream = oFSO.OpenTextFile(s_Path & s_LogFileName, Scripting.IOMode.ForAppending, False, Scripting.Tristate.TristateFalse)
        Else
            'Create new file if the file doesn't exist
            oTxtStream = oFSO.CreateTextFile(s_Path & s_LogFileName, True, False)
        End If


        oTxtStream.WriteLine("Job is " & j_lclJobs(i_JobIndex).s_WorkOrderNumber)
        oTxtStream.WriteLine("Part code is " & j_lclJobs(i_JobIndex).s_PartCode)
        oTxtStream.WriteLine("Process code is " & j_lclJobs(i_JobIndex).s_ProcessCode)
        oTxtStream.WriteLine("Machine is " & j_lclJobs(i_JobIndex).s_MachineNo)
        ' Both branches write the same five parameter fields.
        If j_lclJobs(i_JobIndex).s_SingleInstrument = "Y" Then
            oTxtStream.WriteLine("Parameter Code is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).s_Code)
            oTxtStream.WriteLine("LSL Value  is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).d_LSLvalue)
            oTxtStream.WriteLine("USL Value  is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).d_USLvalue)
            oTxtStream.WriteLine("SampleNo is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).l_SampleNumber)
            oTxtStream.WriteLine("Reading No is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).i_ReadingNumber)
        Else
            oTxtStream.WriteLine("Parameter Code is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).s_Code)
            oTxtStream.WriteLine("LSL Value  is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).d_LSLvalue)
            oTxtStream.WriteLine("USL Value  is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).d_USLvalue)
            oTxtStream.WriteLine("SampleNo is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).l_SampleNumber)
            oTxtStream.WriteLine("Reading No is " & j_lclJobs(i_JobIndex).JobPrameters(i_ParaIndex).i_ReadingNumber)
        End If
        ' An optional caller message goes just before the reading lines.
        If s_AppendMsg <> "" Then
            oTxtStream.WriteLine(s_AppendMsg)
        End If
        oTxtStream.WriteLine("Reading  is " & s_Reading)
        oTxtStream.WriteLine("Reading Date is " & VB6.Format(s_ReadingDate, "dd-mmm-yyyy"))
        oTxtStream.WriteLine("Reading Time is " & VB6.Format(s_ReadingTime, "HH:MM:SS AM/PM"))
        ' Only the default mode, with all three flags off, records the scanned CSV file name. The
        ' other modes add their table name or instrument number.
        If g_HeatTreatment = False And g_SELLANEXLorrevel = False And g_MirabexPFocus = False Then oTxtStream.WriteLine("Scan CSV File " & s_FileName)
        If g_SELLANEXLorrevel = True Then oTxtStream.WriteLine(s_lclTableName)
        If g_MirabexPFocus = True Then oTxtStream.WriteLine(s_lclMirabexInstrumentNo)
        ' The asterisk line ends each entry. The stream is then closed so the file is not held
        ' open between readings.
        oTxtStream.WriteLine("****************************")
        oTxtStream.Close()
        oTxtStream = Nothing
        oFSO = Nothing


        Exit Sub

' The error is shown and not raised again, so the caller goes on as if the entry had been written.
WriteSELLANEXLogFiles_Err:
        Call DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub

    End Sub
	
End Class
