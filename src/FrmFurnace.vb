#Region "  Source Header "
'******************************************************************************************
'
'           ProRead
'   Class Name      :-  FrmFurnace
'
'   Synopsis        :-  Entry/Edit of remarks for Furnace Stop and Start Functions
'
'******************************************************************************************
#End Region

Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Records either a furnace stop or the restart of the latest open stop. The mode comes from
''' FurnaceStatus.
''' </summary>
Friend Class FrmFurnace
    Private cPQMS As New clsCommon
    Dim b_lclFurnaceStop As Boolean
    Dim b_lclActivated As Boolean 'set on the first activation after FurnaceStatus, so later ones keep the user's entry
    Private Sub FrmFurnace_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Err.Clear()
        On Error GoTo err_handler
        GetLabels()
        Exit Sub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Sub

    Private Sub FrmFurnace_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Err.Clear()
        On Error GoTo err_handler
        ' Activated fires every time the form regains focus (e.g. after a message box), so the
        ' pickers are set to now only on the first activation after FurnaceStatus.
        If b_lclActivated = True Then Exit Sub
        b_lclActivated = True
        If b_lclFurnaceStop = True Then 'if form is being opened for furnace stop
            Call EnableDisableControl(True, False)
            Me.DTPFurStopDate.Value = System.DateTime.Now
            Me.DTPFurStopTime.Value = TimeOfDay
        Else 'if form is being opened for furnace start
            Call EnableDisableControl(False, True)
            ' Must run before the start check and the update, because both read the stop pickers
            ' as the stop being closed. If the newest stop already has a start, the pickers keep
            ' their designer values.
            Call FurnaceStopDetails()
            Me.DTPFurStartDate.Value = System.DateTime.Now
            Me.DTPFurStartTime.Value = TimeOfDay
        End If
        Exit Sub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Sub

    ''' <summary>
    ''' Only one group is editable at a time, so a stop and a start are never entered together.
    ''' </summary>
    Private Sub EnableDisableControl(ByVal b_Stop As Boolean, ByVal b_Start As Boolean) 'b_Stop set true will enable stop date time control, similarly vice verser
        Err.Clear()
        On Error GoTo err_handler
        Me.DTPFurStopDate.Enabled = b_Stop
        Me.DTPFurStopTime.Enabled = b_Stop
        Me.txtFurStopRemarks.Enabled = b_Stop
        Me.DTPFurStartDate.Enabled = b_Start
        Me.DTPFurStartTime.Enabled = b_Start
        Me.txtFurStartRemarks.Enabled = b_Start
        Exit Sub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Sub
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Err.Clear()
        On Error GoTo err_handler
        Dim d_CurrentDate As Date 'Date time for comparing date
        Dim d_LastStopDate As Date 'Date time for comparing date
        Dim d_FurnaceTime As Date
        If b_lclFurnaceStop = True Then
            ' If Company has no row or a null LastAccessDate, the default Date comes back, and any
            ' stop date passes this check.
            d_LastStopDate = LastAccessDate()
            If IsDate(d_LastStopDate) = True Then
                'Error message will be raised if start date given is less than prev stop date time
                If DateDiff(VB.DateInterval.Day, d_LastStopDate, CDate(Me.DTPFurStopDate.Value)) < 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgFurStopDateTimeShdBeGtThan, "", VB6.Format(d_LastStopDate, "dd-MMM-yyyy hh:mm AM/PM"))
                    Me.DTPFurStopDate.Focus()
                    Exit Sub
                ElseIf DateDiff(VB.DateInterval.Day, d_LastStopDate, CDate(Me.DTPFurStopDate.Value)) = 0 Then
                    ' Only the hour and minute of the last date take part, and the stop time must
                    ' be strictly later. A last date of 10:15 AM and a stop at 10:15 AM gives 0
                    ' and is rejected.
                    If Not DateDiff(VB.DateInterval.Minute, CDate(VB6.Format(d_LastStopDate, "hh:mm AM/PM")), CDate(Me.DTPFurStopTime.Value)) > 0 Then 'loging date is current then checking furnace loging time of stop
                        RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgFurStopDateTimeShdBeGtThan, "", VB6.Format(d_LastStopDate, "dd-MMM-yyyy hh:mm AM/PM"))
                        Me.DTPFurStopTime.Focus()
                        Exit Sub
                    End If
                End If
            End If
            d_CurrentDate = System.DateTime.Now
            'check if furnace stop date<=current date
            If DateDiff(VB.DateInterval.Day, d_CurrentDate, CDate(Me.DTPFurStopDate.Value)) > 0 Then 'Error message will be raised if stop date given is more than current date
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShdNotBeGtThanCrDate, objLanguage.GetResString(4064))
                Me.DTPFurStopDate.Focus()
                Exit Sub
            ElseIf DateDiff(VB.DateInterval.Day, d_CurrentDate, CDate(Me.DTPFurStopDate.Value)) = 0 Then
                ' A time later than now by one minute or more is rejected. A time equal to the
                ' current minute is allowed.
                If DateDiff(VB.DateInterval.Minute, CDate(VB6.Format(d_CurrentDate, "hh:mm AM/PM")), CDate(Me.DTPFurStopTime.Value)) > 0 Then 'if stop date given is today's date Error message will be raised if stop time given is more than current time
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShdNotBeGtThanCrTime, objLanguage.GetResString(4064))
                    Me.DTPFurStopTime.Focus()
                    Exit Sub
                End If
            End If
            'Error message will be raised if stop date given is less than curr start date time
            If FurnacePrevStopDateWithCurrent(CDate(Me.DTPFurStopDate.Value & " " & Me.DTPFurStopTime.Value)) Then
                Exit Sub
            End If
            'Error message will be raised if stop remarks is blank
            If Trim(Me.txtFurStopRemarks.Text) = "" Then
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrFieldEmpty, objLanguage.GetResString(4065) & " ")
                Me.txtFurStopRemarks.Focus()
                Exit Sub
            End If
            ' The saved time keeps only hour and minute. A picked 2:37:52 PM is stored as 02:37
            ' PM, so two stops in the same minute count as duplicates.
            d_FurnaceTime = CDate(Me.DTPFurStopDate._Value & " " & VB6.Format(Me.DTPFurStopTime._Value, "hh:mm AM/PM"))
            ' False means a row with this exact stop time already exists, and nothing is inserted.
            If InsertInFurnaceTable(d_FurnaceTime, False) = True Then 'insert furnace stop data
                ' Tells frmReadingData the entry was saved. Cancel sets the flag to True instead.
                My.Forms.frmReadingData.Cancel = False
                Me.Close()
            Else
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgEnteredFurStopDateAlExist, "", "")
                Me.DTPFurStopDate.Focus()
                Exit Sub
            End If
        Else
            ' In start mode the stop pickers hold the open stop, so the start must be later than
            ' that stop.
            d_CurrentDate = CDate(Me.DTPFurStopDate.Value & " " & Me.DTPFurStopTime.Value)
            If IsDate(d_CurrentDate) = True Then
                'Error message will be raised if start date given is less than curr stop date time
                If DateDiff(VB.DateInterval.Day, d_CurrentDate, CDate(Me.DTPFurStartDate.Value)) < 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgFurStartDateTimeShdBeGtThan, "", VB6.Format(d_CurrentDate, "dd-MMM-yyyy hh:mm AM/PM"))
                    Me.DTPFurStartDate.Focus()
                    Exit Sub
                ElseIf DateDiff(VB.DateInterval.Day, d_CurrentDate, CDate(Me.DTPFurStartDate.Value)) = 0 Then
                    If Not DateDiff(VB.DateInterval.Minute, CDate(VB6.Format(d_CurrentDate, "hh:mm AM/PM")), CDate(Me.DTPFurStartTime.Value)) > 0 Then
                        RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgFurStartDateTimeShdBeGtThan, "", VB6.Format(d_CurrentDate, "dd-MMM-yyyy hh:mm AM/PM"))
                        Me.DTPFurStartTime.Focus()
                        Exit Sub
                    End If
                End If
            End If
            ' Despite its name, this now holds the current date and time, used to reject a start
            ' in the future.
            d_LastStopDate = System.DateTime.Now
            If DateDiff(VB.DateInterval.Day, d_LastStopDate, CDate(Me.DTPFurStartDate.Value)) > 0 Then 'Error message will be raised if current date is less than Start  date
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShdNotBeGtThanCrDate, objLanguage.GetResString(4066))
                Me.DTPFurStartDate.Focus()
                Exit Sub
            ElseIf DateDiff(VB.DateInterval.Day, d_LastStopDate, CDate(Me.DTPFurStartDate.Value)) = 0 Then 'Error message will be raised if current time is less than start time
                If DateDiff(VB.DateInterval.Minute, CDate(VB6.Format(d_LastStopDate, "hh:mm AM/PM")), CDate(Me.DTPFurStartTime.Value)) > 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgShdNotBeGtThanCrTime, objLanguage.GetResString(4066))
                    Me.DTPFurStartTime.Focus()
                    Exit Sub
                End If
            End If
            If Trim(Me.txtFurStartRemarks.Text) = "" Then 'Error message will be raised if start remarks is blank
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrFieldEmpty, objLanguage.GetResString(4067) & " ")
                Me.txtFurStartRemarks.Focus()
                Exit Sub
            End If
            d_FurnaceTime = CDate(Me.DTPFurStartDate._Value & " " & VB6.Format(Me.DTPFurStartTime._Value, "hh:mm AM/PM"))
            If InsertInFurnaceTable(d_FurnaceTime, True) = True Then
                My.Forms.frmReadingData.Cancel = False
                Me.Close()
            Else
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgEnteredFurStartDateAlExist, "", "")
                Me.DTPFurStartDate.Focus()
                Exit Sub
            End If
        End If
        Exit Sub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Err.Clear()
        On Error GoTo err_handler
        My.Forms.frmReadingData.Cancel = True
        Me.Close()
        Exit Sub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Sub

    Private Function InsertInFurnaceTable(ByRef d_FurnaceTime As Date, ByVal b_Start As Boolean) As Boolean
        Err.Clear()
        On Error GoTo err_handler
        Dim str_sql As String = ""
        Dim str_sqljoin As String = ""
        Dim str_Remarks As String = ""
        Dim rs_Furnace As DataSet
        If b_Start = False Then 'if remarks for stopping of furnace
            str_Remarks = Trim(Me.txtFurStopRemarks.Text)
            ' The date is compared as text, so the match depends on the same culture formatting
            ' used by the insert.
            str_sql = "Select FurnaceStopDate from FurnaceStartStop where FurnaceStopDate='" & d_FurnaceTime & "'"
            rs_Furnace = DataSetReturn(str_sql)
            If rs_Furnace.Tables(0).Rows.Count = 0 Then 'if remarks for stopping of furnace has not been entered previously then insert value
                ' Single quotes are doubled so the remarks stay inside the SQL literal. For
                ' example, can't becomes can''t.
                str_sqljoin = "Insert Into FurnaceStartStop(FurnaceStopDate,StopRemarks) values" & "('" & d_FurnaceTime & "','" & Replace(str_Remarks, "'", "''") & "')"
                Call ExecuteNonQueryForDML(str_sqljoin)
                InsertInFurnaceTable = True
            Else
                InsertInFurnaceTable = False
            End If
        Else
            str_Remarks = Trim(Me.txtFurStartRemarks.Text)
            str_sqljoin = "Update FurnaceStartStop set FurnaceStartDate='" & d_FurnaceTime & "', StartRemarks= '" & Replace(str_Remarks, "'", "''") & "'"
            ' The row is matched by the stop date and time text from the stop pickers, which
            ' FurnaceStopDetails fills from the latest stop without a start. True is returned
            ' whether or not any row matched.
            str_sqljoin = str_sqljoin & "  where FurnaceStopDate='" & Me.DTPFurStopDate.Value & " " & Me.DTPFurStopTime.Value & "'"
            Call DataSetReturn(str_sqljoin)
            InsertInFurnaceTable = True
        End If
        ' In start mode rs_Furnace is never assigned, so the Nothing test avoids a call on an
        ' empty reference.
        If rs_Furnace IsNot Nothing Then rs_Furnace.Dispose() : rs_Furnace = Nothing
        Exit Function
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Function

    Private Sub txtFurStopRemarks_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFurStopRemarks.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Err.Clear()
        On Error GoTo err_handler
        Dim i As Short
        i = 0
        ' 8 is Backspace. It skips both checks so that text at the limit can still be shortened.
        If Not KeyAscii = 8 Then
            ' The trimmed text before this key is checked against 100, so leading and trailing
            ' spaces are not counted.
            If Not cPQMS.MaxLengthCheck(Trim(Me.txtFurStopRemarks.Text), 100) Then
                KeyAscii = 0
                GoTo EventExitSub
            End If
            ' InStr with the one-character typed key is above 0 only when that key equals the
            ' listed character.
            For i = 1 To Len("`~!@#$%^&*+={}[]|\';:/?><")
                If InStr(Chr(KeyAscii), Mid("`~!@#$%^&*+={}[]|\';:/?><", i, 1)) > 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidCharacter)
                    KeyAscii = 0
                    Me.txtFurStopRemarks.Focus()
                    GoTo EventExitSub
                End If
            Next i
        End If
        GoTo EventExitSub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
        GoTo EventExitSub
EventExitSub:
        ' Setting the key to Chr(0) and marking it handled discards the keystroke.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub txtFurStartRemarks_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFurStartRemarks.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Err.Clear()
        On Error GoTo err_handler
        Dim i As Short
        i = 0
        If Not KeyAscii = 8 Then
            If Not cPQMS.MaxLengthCheck(Trim(Me.txtFurStartRemarks.Text), 100) Then
                KeyAscii = 0
                GoTo EventExitSub
            End If
            For i = 1 To Len("`~!@#$%^&*+={}[]|\';:/?><")
                If InStr(Chr(KeyAscii), Mid("`~!@#$%^&*+={}[]|\';:/?><", i, 1)) > 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidCharacter)
                    KeyAscii = 0
                    Me.txtFurStartRemarks.Focus()
                    GoTo EventExitSub
                End If
            Next i
        End If
        GoTo EventExitSub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
        GoTo EventExitSub
EventExitSub:
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Must be set before the form is shown. True opens it for a stop, and False opens it for a
    ''' start of the latest open stop.
    ''' </summary>
    Public WriteOnly Property FurnaceStatus() As Boolean
        Set(ByVal Value As Boolean) 'if Value is true then form is being opened for enabling stop
            Err.Clear()
            On Error GoTo err_handler
            b_lclFurnaceStop = Value
            b_lclActivated = False
            Exit Property
err_handler:
            Call DisplayError(Err.Number, Err.Description)
        End Set
    End Property

    Private Sub FurnaceStopDetails() 'Fill stop date/time and remarks from the last stop
        Err.Clear()
        On Error GoTo err_handler
        Dim str_sql As String = ""
        Dim rs_lclFurStrt As DataSet
        ' Newest stop first. Only row 0 is used, and it is loaded only while its start date is
        ' still null.
        str_sql = "Select * from FurnaceStartStop order by FurnaceStopDate desc"
        rs_lclFurStrt = DataSetReturn(str_sql)
        If rs_lclFurStrt.Tables(0).Rows.Count > 0 Then 'Fill last data if it exists
            If IsDBNull(rs_lclFurStrt.Tables(0).Rows(0).Item("FurnaceStartDate")) And Not IsDBNull(rs_lclFurStrt.Tables(0).Rows(0).Item("FurnaceStopDate")) Then 'check whether restart date exists in table for last stop date
                Me.DTPFurStopDate.Value = VB6.Format(rs_lclFurStrt.Tables(0).Rows(0).Item("FurnaceStopDate").ToString, "dd-MMM-yyyy")
                Me.DTPFurStopTime.Value = VB6.Format(rs_lclFurStrt.Tables(0).Rows(0).Item("FurnaceStopDate").ToString, "hh:mm AM/PM")
                Me.txtFurStopRemarks.Text = rs_lclFurStrt.Tables(0).Rows(0).Item("StopRemarks").ToString
            End If
        End If
        rs_lclFurStrt.Dispose() : rs_lclFurStrt = Nothing
        Exit Sub
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Sub
    Private Function LastAccessDate() As Date
        Err.Clear()
        On Error GoTo err_handler
        Dim str_sql As String = ""
        Dim rs_lclLastAccess As DataSet
        str_sql = "Select LastAccessDate from Company"
        rs_lclLastAccess = DataSetReturn(str_sql)
        If rs_lclLastAccess.Tables(0).Rows.Count > 0 Then 'check if any date has been entered in any entry
            If Not IsDBNull(rs_lclLastAccess.Tables(0).Rows(0).Item("LastAccessDate")) Then
                LastAccessDate = CDate(rs_lclLastAccess.Tables(0).Rows(0).Item("LastAccessDate").ToString)
            End If
        End If
        rs_lclLastAccess.Dispose() : rs_lclLastAccess = Nothing
        Exit Function
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Function

    ''' <summary>
    ''' Returns True when the new stop is not strictly later than the newest stored stop, after the
    ''' message is already shown. If the table is empty, it returns False.
    ''' </summary>
    Private Function FurnacePrevStopDateWithCurrent(ByVal d_StopDate As Date) As Boolean
        Err.Clear()
        On Error GoTo err_handler
        Dim str_sql As String = ""
        Dim d_PrevStopDate As Date
        Dim rs_lclDateDiff As DataSet
        FurnacePrevStopDateWithCurrent = False
        str_sql = "Select FurnaceStopDate,FurnaceStartDate from FurnaceStartStop order by FurnaceStopDate Desc"
        rs_lclDateDiff = DataSetReturn(str_sql)
        If rs_lclDateDiff.Tables(0).Rows.Count > 0 Then
            ' Only the newest row by FurnaceStopDate is compared.
            d_PrevStopDate = CDate(rs_lclDateDiff.Tables(0).Rows(0).Item("FurnaceStopDate").ToString)
            'Error message will be raised if stop date given is less than prev stop date time
            If DateDiff(VB.DateInterval.Day, d_PrevStopDate, d_StopDate) < 0 Then
                RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgGtThanPrevFurStopDateTime)
                FurnacePrevStopDateWithCurrent = True
            ElseIf DateDiff(VB.DateInterval.Day, d_PrevStopDate, d_StopDate) = 0 Then
                ' Full dates are compared here, and minute boundaries are counted. 10:15:59
                ' against 10:16:00 gives 1 and passes.
                If Not DateDiff(VB.DateInterval.Minute, d_PrevStopDate, d_StopDate) > 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgGtThanPrevFurStopDateTime)
                    FurnacePrevStopDateWithCurrent = True
                End If
            End If
            If Not FurnacePrevStopDateWithCurrent = True Then
                d_PrevStopDate = CDate(rs_lclDateDiff.Tables(0).Rows(0).Item("FurnaceStartDate").ToString)
                'Error message will be raised if stop date given is less than prev start date time
                If DateDiff(VB.DateInterval.Day, d_PrevStopDate, d_StopDate) < 0 Then
                    RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgGtThanPrevFurStartDateTime)
                    FurnacePrevStopDateWithCurrent = True
                ElseIf DateDiff(VB.DateInterval.Day, d_PrevStopDate, d_StopDate) = 0 Then
                    If Not DateDiff(VB.DateInterval.Minute, d_PrevStopDate, d_StopDate) > 0 Then
                        RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgGtThanPrevFurStartDateTime)
                        FurnacePrevStopDateWithCurrent = True
                    End If
                End If
            End If
        End If
        rs_lclDateDiff.Dispose() : rs_lclDateDiff = Nothing
        Exit Function
err_handler:
        Call DisplayError(Err.Number, Err.Description)
    End Function
    ''' <summary>
    ''' Resource strings 4064 to 4067 also name the fields in the error messages raised by
    ''' cmdOk_Click.
    ''' </summary>
    Private Sub GetLabels()
        Me.Text = objLanguage.GetResString(4068)
        Me.lblFurnaceStopDtTm.Text = objLanguage.GetResString(4064) 'Furnace Stop Date -Time
        Me.lblFurStopRemarks.Text = objLanguage.GetResString(4065) 'Stop Remarks
        Me.lblFurnaceStartDtTm.Text = objLanguage.GetResString(4066) 'Furnace Start Date -Time
        Me.lblFurStartRemarks.Text = objLanguage.GetResString(4067) 'Start Remarks
        Me.cmdCancel.Text = objLanguage.GetResString(2652) 'Cancel
        Me.cmdOK.Text = objLanguage.GetResString(2675) 'OK
    End Sub
End Class
