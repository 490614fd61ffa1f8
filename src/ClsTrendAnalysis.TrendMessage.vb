' Turns each detected trend into a popup and a follow-up action on the given form.
' RaisingOfTrendMessage reads a two-row table one column at a time: row 1 holds the trend id and
' row 0 holds a level flag. For each trend it asks CustomisedMessage to prepare text in the shared
' field s_lclTrendMessage and shows that text with MsgBox, prefixed by s_lclPartParaCode. It then
' passes the same id and form to ActionForTrendsAtLevel1 or ActionForTrendsAtLevel2. The class
' field i_lclNoOfTrends and the table must both be filled before the call. Option Strict Off lets
' the Object-typed table be indexed late-bound.
Option Strict Off
Option Explicit On

Partial Friend Class ClsTrendAnalysis
	
	
	''' <summary>
	''' LevelTrendId is indexed as (row, column), so it must have at least two rows and
	''' i_lclNoOfTrends + 1 columns. Measure is never read here; it is only passed on to the action
	''' methods.
	''' </summary>
	Public Sub RaisingOfTrendMessage(ByRef LevelTrendId As Object, ByRef Measure As System.Windows.Forms.Form)
		' Any run-time error, such as an index outside the table, jumps straight to the handler.
		' Trends after the failing column then get no message and no action.
		On Error GoTo ErrorHandler
        Dim StrLevel As String
        ' The counter is a Short, so a value of i_lclNoOfTrends above 32767 overflows it and ends
        ' in the error handler.
        Dim llevel_loop As Short

		StrLevel = ""
		llevel_loop = 0
		' The upper bound is inclusive. With i_lclNoOfTrends = 2, columns 0, 1 and 2 are all
		' examined. A negative count runs no iterations.
		For llevel_loop = 0 To i_lclNoOfTrends
			' Only ids 1 to 26 have a case. A column holding 0, Empty or 27 matches nothing and is
			' skipped silently, with no message and no action.
			Select Case LevelTrendId(1, llevel_loop)
				' Id 1 ignores the level flag and is always reported and handled as level 2.
				Case 1
                    ' s_lclTrendMessage is read straight after this call, so the popup shows
                    ' whatever text CustomisedMessage leaves in that field.
                    CustomisedMessage((1), "")
                    StrLevel = CStr(2)
                    MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                    ActionForTrendsAtLevel2((1), Measure)
                ' Ids 2 and 3 ignore the level flag and are always reported and handled as level
                ' 1.
                Case 2
                    CustomisedMessage((2), "")
                    StrLevel = CStr(1)
                    MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((2), Measure)
                Case 3
                    CustomisedMessage((3), "")
                    StrLevel = CStr(1)
                    MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((3), Measure)
                ' Ids 4 to 11 use the flag in row 0 to pick both the level shown and the action
                ' routine, so the two always agree.
                Case 4
                    ' Only a flag equal to 1 selects level 1. Any other value, such as 0, 2 or
                    ' Empty, falls to the level 2 branch. For example, a column holding (0 → 1, 1
                    ' → 4) reports "Level - 1" and calls ActionForTrendsAtLevel1 with 4, while (0
                    ' → 2, 1 → 4) reports "Level - 2" and calls ActionForTrendsAtLevel2.
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        ' Here the level text is set before CustomisedMessage runs, while ids 1 to
                        ' 3 set it after. StrLevel is a local variable, so the order does not
                        ' change what is shown.
                        StrLevel = CStr(1)
                        CustomisedMessage((4), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((4), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((4), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((4), Measure)
                    End If
                Case 5
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        StrLevel = CStr(1)
                        CustomisedMessage((5), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((5), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((5), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((5), Measure)
                    End If
                Case 6
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        StrLevel = CStr(1)
                        CustomisedMessage((6), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((6), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((6), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((6), Measure)
                    End If
                Case 7
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        StrLevel = CStr(1)
                        CustomisedMessage((7), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((7), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((7), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((7), Measure)
                    End If
                Case 8
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        StrLevel = CStr(1)
                        CustomisedMessage((8), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((8), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((8), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((8), Measure)
                    End If
                Case 9
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        StrLevel = CStr(1)
                        CustomisedMessage((9), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((9), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((9), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((9), Measure)
                    End If
                Case 10
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        StrLevel = CStr(1)
                        CustomisedMessage((10), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((10), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((10), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((10), Measure)
                    End If
                Case 11
                    If LevelTrendId(0, llevel_loop) = 1 Then
                        StrLevel = CStr(1)
                        CustomisedMessage((11), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel1((11), Measure)
                    Else
                        StrLevel = CStr(2)
                        CustomisedMessage((11), "")
                        MsgBox(s_lclPartParaCode & ": Level - " & StrLevel & " - " & s_lclTrendMessage)
                        ActionForTrendsAtLevel2((11), Measure)
                    End If
                ' Ids 12 to 26 leave the level out of the popup text and always go to the level 1
                ' action. The row 0 flag is never read for them.
                Case 12
                    CustomisedMessage((12), "")
                    ' The message has the form "<part code>: <trend message>", without the " Level
                    ' - n - " part used for ids 1 to 11.
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((12), Measure)
                Case 13
                    CustomisedMessage((13), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((13), Measure)
                Case 14
                    CustomisedMessage((14), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((14), Measure)
                Case 15
                    CustomisedMessage((15), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((15), Measure)
                Case 16
                    CustomisedMessage((16), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((16), Measure)
                Case 17
                    CustomisedMessage((17), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((17), Measure)
                Case 18
                    CustomisedMessage((18), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((18), Measure)
                Case 19
                    CustomisedMessage((19), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((19), Measure)
                Case 20
                    CustomisedMessage((20), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((20), Measure)
                Case 21
                    CustomisedMessage((21), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((21), Measure)
                Case 22
                    CustomisedMessage((22), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((22), Measure)
                Case 23
                    CustomisedMessage((23), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((23), Measure)
                Case 24
                    CustomisedMessage((24), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((24), Measure)
                Case 25
                    CustomisedMessage((25), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ActionForTrendsAtLevel1((25), Measure)
                Case 26
                    CustomisedMessage((26), "")
                    MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                    ' This is the last id with a case. Adding a new trend id needs a new case
                    ' here, or that id is dropped without notice.
                    ActionForTrendsAtLevel1((26), Measure)
            End Select
        Next llevel_loop
		
		' This exit keeps normal completion from falling through into the handler below.
		Exit Sub
		
ErrorHandler: 
		' Only the error number and description are passed on, with the other two arguments left
		' as empty strings. The method then ends without resuming, so the remaining trends are not
		' processed.
		DisplayError(Err.Number, Err.Description, "", "")
	End Sub
End Class
