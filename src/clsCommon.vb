Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.OleDb

''' <summary>
''' Shared helper class that screens use for keystroke and length validation, duplicate and
''' reference checks before saving or deleting, combo filling, probe formula validation and SPC
''' figures. Most database helpers build SQL text by string concatenation. CreateSQL and
''' DuplicateCheck quote each condition value by first calling RDBMSGetFieldType. That call sets the
''' prefix, suffix and text-field flag fields, which FieldValueLiteral and the query builders read
''' right afterwards, so it must run before each value is appended. The field, value and table-name
''' arrays are 1-based and element 0 is never read. A failure inside a member goes to DisplayError
''' through On Error, and the member then returns its type's default unless the handler sets another
''' value.
''' </summary>
Friend Class clsCommon
       ''' <summary>
       ''' Form name and origin label recorded by MaxLengthCheck and DateCheck; only DateCheck
       ''' passes them on to the raised message.
       ''' </summary>
       Private s_lclFormName As String
       Private s_lclOrigin As String
       ''' <summary>
       ''' Quote or date delimiter written before and after a condition value. RDBMSGetFieldType
       ''' resets both to empty and then sets them for the column it finds, so they always describe
       ''' the most recently looked-up column.
       ''' </summary>
       Private s_lclFieldPreFix As String
       Private s_lclFieldPostFix As String
       Private s_lclTableName As String
       Private s_lclFieldName As String
       ''' <summary>
       ''' 1-based copies of the caller's field names and values, filled by CheckDuplicateRecord and
       ''' fillcombo; DuplicateCheck reads these fields instead of taking parameters.
       ''' </summary>
       Private s_lclarrFields() As String
       Private s_lclarrFieldValues() As String
       ''' <summary>
       ''' Marks the first condition while a query is built, so later conditions get ' and ' or ', '
       ''' in front; each builder sets it back to True before its loops.
       ''' </summary>
       Private b_lclFirst As Boolean
       ''' <summary>
       ''' Holds the last data set from DuplicateCheck or GetValidRecCount; DeleteOk and its two
       ''' siblings declare a local of the same name, which hides this field inside them.
       ''' </summary>
       Private DsSet As DataSet
       ''' <summary>
       ''' Result code of the last duplicate check: 1 means a matching row exists, 2 means none, 3
       ''' means a field/value count mismatch or an error while querying.
       ''' </summary>
       Private i_lclDuplicateRecord As Short
       ''' <summary>
       ''' Loop counter and bound kept as fields and shared by CheckDuplicateRecord, DuplicateCheck,
       ''' CreateSQL and fillcombo; each of them reassigns these before use, so no value carries
       ''' over between calls.
       ''' </summary>
       Private i_lclCount1 As Short
       Private i_lclCount2 As Short
       ''' <summary>
       ''' Set through the Modify property; ChkReferenceforDelete reads it to choose between the
       ''' modify and the delete message, and clears it after raising the modify message.
       ''' </summary>
       Private b_lclModify As Boolean
       ''' <summary>
       ''' True when the last column looked up is a string column; CreateSQL uses it to keep a
       ''' date-looking text value from being rewritten by ChangeDateFormat.
       ''' </summary>
       Private b_lclTextField As Boolean

       Private Declare Function GetThreadLocale Lib "kernel32" () As Integer
       ''' <summary>
       ''' Windows locale API; GetLCID returns this value to callers.
       ''' </summary>
       Private Declare Function GetUserDefaultLCID Lib "kernel32" () As Short

       ''' <summary>
       ''' Returns True for an empty or whitespace-only value, because Trim reduces it to an empty
       ''' string; any other value leaves the result at its default, False.
       ''' </summary>
       Public Function NullCheck(ByRef txtvalue As String) As Boolean

           On Error GoTo ErrPart

           If Trim(txtvalue) = "" Or IsDBNull(Trim(txtvalue)) = True Then
               NullCheck = True
               Exit Function
           End If


           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' Fails once the trimmed text has reached Length, so the longest accepted text is Length -
       ''' 1 characters. With Length 10, 'abcdefghij' (10 characters) returns False and raises the
       ''' max-length message with ' 10' as its extra text.
       ''' </summary>
       Public Function MaxLengthCheck(ByRef txtvalue As String, ByRef Length As Short) As Boolean

           On Error GoTo ErrHandler

           ' The null-conditional access lets this line run when no form is active, leaving the
           ' name as Nothing.
           s_lclFormName = Form.ActiveForm?.Name
           s_lclOrigin = "Validation"

           If Len(Trim(txtvalue)) >= Length Then
               MaxLengthCheck = False
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrMaxlengthStr, "", " " & CStr(Length))
           Else
               MaxLengthCheck = True
           End If

           Exit Function
ErrHandler:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' The limit is 10 characters for text without '.', and for text with a '.' it is Length
       ''' when one is given, else 18. As in MaxLengthCheck the test is '&gt;=', so '1234567890'
       ''' fails under the default limit while '123456789' passes, and '1234.5' with Length 0 is
       ''' measured against 18.
       ''' </summary>
       Public Function MaxLengthCheckNumFields(ByRef txtvalue As String, Optional ByRef Length As Short = 0) As Boolean

           On Error GoTo ErrPart
           Dim iPos As Short
           Dim iMaxLengh As Short

           iMaxLengh = 10
           iPos = InStr(1, txtvalue, ".")

           If iPos > 0 Then
               If Length > 0 Then
                   iMaxLengh = Length
               Else
                   iMaxLengh = 18
               End If
           End If

           If Len(Trim(txtvalue)) >= iMaxLengh Then
               MaxLengthCheckNumFields = False
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrMaxlengthStr, "", CStr(iMaxLengh))
           Else
               MaxLengthCheckNumFields = True
           End If

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Accepts digits, backspace (8), Enter (13) and '-'. When DecimalVal is True it also
       ''' accepts '.' or ',', but only if that key equals the first character of g_DecimalSep, so
       ''' with g_DecimalSep ',' the '.' key is refused. Every refusal raises the only-integer
       ''' message and returns False.
       ''' </summary>
       Public Function NumericCheck(ByRef KeyAscii As Short, Optional ByRef DecimalVal As Boolean = False) As Boolean

           On Error GoTo ErrHandler

           If (KeyAscii >= Asc("0") And KeyAscii <= Asc("9") Or KeyAscii = 8 Or KeyAscii = 13 Or KeyAscii = Asc("-")) Then
               NumericCheck = True
           Else
               If DecimalVal = True And (KeyAscii = Asc(".") And VB.Asc(g_DecimalSep) = KeyAscii Or KeyAscii = Asc(",") And VB.Asc(g_DecimalSep) = KeyAscii) Then
                   NumericCheck = True
                   Exit Function
               End If
               NumericCheck = False
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrOnlyIntegerAllowed)
           End If
           Exit Function
ErrHandler:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' Validates with IsDate, which follows the current culture's date formats. On failure it
       ''' raises the generic error with the active form name and 'Validation' as the origin.
       ''' </summary>
       Public Function DateCheck(ByRef txtvalue As String) As Boolean

           On Error GoTo ErrHandler

           s_lclFormName = Form.ActiveForm.Name
           s_lclOrigin = "Validation"

           If Not (IsDate(txtvalue)) Then
               DateCheck = False
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.AnyOtherError, s_lclFormName, s_lclOrigin)
               Exit Function
           Else
               DateCheck = True
           End If
           Exit Function
ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Looks for any row in each listed table, starting at index 1, whose strFieldName equals
       ''' strFieldVal. The first table with a match stops the scan, raises the cannot-delete
       ''' message and returns False. The value has its single quotes doubled and is always placed
       ''' between quotes, so the column is compared as text whatever its type.
       ''' </summary>
       Public Function DeleteOk(ByRef strFieldVal As String, ByRef strFieldName As String, ByRef strarryTableName() As String) As Boolean

           On Error GoTo ErrPart

           Dim s_Qry As String
           Dim TblCounter As Short
           Dim DsSet As DataSet
           Dim s_tablename As String

           DeleteOk = True

           For TblCounter = 1 To UBound(strarryTableName)
               s_tablename = strarryTableName(TblCounter)
               s_Qry = "Select * from " & s_tablename & " where " & strFieldName & " = '" & Replace(strFieldVal, "'", "''") & "'"
               DsSet = DataSetReturn(s_Qry)
               If DsSet.Tables(0).Rows.Count > 0 Then
                   DeleteOk = False
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgCNoDeleteRec)
                   Exit Function
               End If
           Next TblCounter

           DsSet.Dispose()

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
           DeleteOk = False
       End Function

       ''' <summary>
       ''' Runs the same per-table scan as DeleteOk but matches on several columns at once. The
       ''' WHERE clause comes from CreateSQL in Delete mode, so each value is quoted to suit its
       ''' column type in that table. The name of the blocking table goes into the message.
       ''' </summary>
       Public Function DeleteOkArray(ByRef strarrlFields() As String, ByRef strFieldVal() As String, ByRef strarryTableName() As String) As Boolean

           On Error GoTo ErrPart

           Dim s_Qry As String
           Dim TblCounter As Short
           Dim DsSet As DataSet
           Dim s_tablename As String

           DeleteOkArray = True

           For TblCounter = 1 To UBound(strarryTableName)
               s_tablename = strarryTableName(TblCounter)
               ' In Delete mode the select list holds the condition fields themselves; only
               ' whether any row comes back matters here.
               s_Qry = CreateSQL(strarrlFields, strFieldVal, s_tablename, , False, True)
               DsSet = DataSetReturn(s_Qry)
               If DsSet.Tables(0).Rows.Count > 0 Then
                   DeleteOkArray = False
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgnotDeleteTableName, "", s_tablename)
                   Exit Function
               End If
           Next TblCounter

           DsSet.Dispose()

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
           DeleteOkArray = False
       End Function

       ''' <summary>
       ''' Runs the same scan as DeleteOkArray; only the message raised on a match differs: the
       ''' generic error, without the table name.
       ''' </summary>
       Public Function WODeleteOkArray(ByRef strarrlFields() As String, ByRef strFieldVal() As String, ByRef strarryTableName() As String) As Boolean

           On Error GoTo ErrPart

           Dim s_Qry As String
           Dim TblCounter As Short
           Dim DsSet As DataSet
           Dim s_tablename As String

           WODeleteOkArray = True

           For TblCounter = 1 To UBound(strarryTableName)
               s_tablename = strarryTableName(TblCounter)
               s_Qry = CreateSQL(strarrlFields, strFieldVal, s_tablename, , False, True)
               DsSet = DataSetReturn(s_Qry)
               If DsSet.Tables(0).Rows.Count > 0 Then
                   WODeleteOkArray = False
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.AnyOtherError)
                   Exit Function
               End If
           Next TblCounter

           DsSet.Dispose()

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
           WODeleteOkArray = False
       End Function

       ''' <summary>
       ''' Returns 1 when a row holding all the given field values exists, 2 when none does, and 3
       ''' when the two arrays have different upper bounds or the query fails. The arrays are copied
       ''' into the shared fields first, because DuplicateCheck reads only those fields. An error
       ''' raised in this method itself returns 0, which is none of those codes.
       ''' </summary>
       Public Function CheckDuplicateRecord(ByRef strTablename As Object, ByRef strarrFields() As String, ByRef strarrFieldValues() As String) As Short

           On Error GoTo ErrHandler

           s_lclTableName = CStr(strTablename)
           ' Only the upper bounds are compared; both arrays are read from index 1, so index 0 may
           ' hold anything.
           If UBound(strarrFields) <> UBound(strarrFieldValues) Then
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrUnMatchFieldAndVal)
               i_lclDuplicateRecord = 3
               CheckDuplicateRecord = i_lclDuplicateRecord
               Exit Function
           End If

           i_lclCount2 = 0
           i_lclCount2 = UBound(strarrFields)
           ReDim s_lclarrFields(i_lclCount2)
           For i_lclCount1 = 1 To i_lclCount2
               s_lclarrFields(i_lclCount1) = strarrFields(i_lclCount1)
           Next i_lclCount1

           i_lclCount2 = 0
           i_lclCount2 = UBound(strarrFieldValues)
           ReDim s_lclarrFieldValues(i_lclCount2)
           For i_lclCount1 = 1 To i_lclCount2
               s_lclarrFieldValues(i_lclCount1) = strarrFieldValues(i_lclCount1)
           Next i_lclCount1
           Call DuplicateCheck()

           CheckDuplicateRecord = i_lclDuplicateRecord

           Exit Function
ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Builds 'select f1 , f2 From T where f1 = v1 and f2 = v2' from the shared arrays and
       ''' writes the outcome to i_lclDuplicateRecord instead of returning it. With the text fields
       ''' Code and Name and the values A1 and O'Neil it yields: select Code , Name From T where
       ''' Code = 'A1' and Name = 'O''Neil'.
       ''' </summary>
       Private Sub DuplicateCheck()

           On Error GoTo ErrPart

           b_lclFirst = True

           Dim ErrEvent As ADODB.Error

           Dim strSql As String

           strSql = ""
           strSql = "select "
           i_lclCount2 = UBound(s_lclarrFields)

           For i_lclCount1 = 1 To i_lclCount2
               If b_lclFirst = True Then
                   strSql = strSql & s_lclarrFields(i_lclCount1)
                   strSql = strSql & " "
                   b_lclFirst = False
               Else
                   strSql = strSql & ", "
                   strSql = strSql & s_lclarrFields(i_lclCount1)
                   strSql = strSql & " "
               End If
           Next i_lclCount1
           b_lclFirst = True
           strSql = strSql & "From "
           strSql = strSql & s_lclTableName
           strSql = strSql & " where "

           i_lclCount2 = UBound(s_lclarrFields)

           For i_lclCount1 = 1 To i_lclCount2
               If b_lclFirst = True Then
                   strSql = strSql & s_lclarrFields(i_lclCount1) & " = "
                   s_lclFieldName = ""
                   s_lclFieldName = s_lclarrFields(i_lclCount1)
                   ' Must run before the value is appended: it sets the prefix, the suffix and the
                   ' text flag for this column, which the next lines and FieldValueLiteral read.
                   Call RDBMSGetFieldType(s_lclTableName, s_lclFieldName)
                   ' On an ORACLE back end, a value containing 'To_date' is written as is, with no
                   ' prefix, no suffix and no quote doubling, so the caller supplies the whole
                   ' expression. On other back ends the value is always wrapped in the column's
                   ' delimiters.
                   If gblBackEnd = "ORACLE" Then
                       If InStr(1, s_lclarrFieldValues(i_lclCount1), "To_date") > 0 Then
                           strSql = strSql & ""
                       Else
                           strSql = strSql & s_lclFieldPreFix
                       End If
                   Else
                       strSql = strSql & s_lclFieldPreFix
                   End If

                   If gblBackEnd = "ORACLE" And InStr(1, s_lclarrFieldValues(i_lclCount1), "To_date") > 0 Then
                       strSql = strSql & s_lclarrFieldValues(i_lclCount1)
                   Else
                       strSql = strSql & FieldValueLiteral(s_lclarrFieldValues(i_lclCount1))
                   End If
                   If gblBackEnd = "ORACLE" Then
                       If InStr(1, s_lclarrFieldValues(i_lclCount1), "To_date") > 0 Then
                           strSql = strSql & ""
                       Else
                           strSql = strSql & s_lclFieldPostFix
                       End If
                   Else
                       strSql = strSql & s_lclFieldPostFix
                   End If
                   b_lclFirst = False
               Else
                   ' Each later condition repeats the first-condition logic with ' and ' in front.
                   strSql = strSql & " and "
                   strSql = strSql & s_lclarrFields(i_lclCount1) & " = "
                   s_lclFieldName = ""
                   s_lclFieldName = s_lclarrFields(i_lclCount1)
                   Call RDBMSGetFieldType(s_lclTableName, s_lclFieldName)
                   If gblBackEnd = "ORACLE" Then
                       If InStr(1, s_lclarrFieldValues(i_lclCount1), "To_date") > 0 Then
                           strSql = strSql & ""
                       Else
                           strSql = strSql & s_lclFieldPreFix
                       End If
                   Else
                       strSql = strSql & s_lclFieldPreFix
                   End If
                   If gblBackEnd = "ORACLE" And InStr(1, s_lclarrFieldValues(i_lclCount1), "To_date") > 0 Then
                       strSql = strSql & s_lclarrFieldValues(i_lclCount1)
                   Else
                       strSql = strSql & FieldValueLiteral(s_lclarrFieldValues(i_lclCount1))
                   End If
                   If gblBackEnd = "ORACLE" Then
                       If InStr(1, s_lclarrFieldValues(i_lclCount1), "To_date") > 0 Then
                           strSql = strSql & ""
                       Else
                           strSql = strSql & s_lclFieldPostFix
                       End If
                   Else
                       strSql = strSql & s_lclFieldPostFix
                   End If
               End If
           Next i_lclCount1

           ' Any returned row counts as a duplicate; only Tables(0) is examined.
           DsSet = DataSetReturn(strSql)
           If DsSet.Tables(0).Rows.Count > 0 Then
               i_lclDuplicateRecord = 1
               Exit Sub
           Else
               i_lclDuplicateRecord = 2
               Exit Sub
           End If

ExitPart:
           Exit Sub
           For Each ErrEvent In db.Errors
               Call DisplayError(ErrEvent.Number, ErrEvent.Description)
               i_lclDuplicateRecord = 3
           Next
           Resume ExitPart
           DsSet.Dispose()
           Exit Sub
' Any failure while building or running the query is reported and recorded as code 3.
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
           i_lclDuplicateRecord = 3
       End Sub

       ''' <summary>
       ''' Finds the column's .NET type by loading 'select * from' the table and matching the column
       ''' name without regard to case. String columns get single quotes and set b_lclTextField, and
       ''' Date/DateTime columns get gblDatePreSuffix. Any other type, or a name not found in the
       ''' table, leaves both delimiters empty, so the value is written bare. The query returns
       ''' every row of the table, but only its column schema is used.
       ''' </summary>
       Private Sub RDBMSGetFieldType(ByRef strlTableName As String, ByRef strFieldName As String)

           On Error GoTo ErrPart

           Dim s_sql As String
           Dim s_dbFieldValue As String
           Dim i_Cnt1 As Integer
           Dim s_fieldName As String

           Dim rsFields As DataSet

           s_sql = ""
           s_dbFieldValue = ""
           i_Cnt1 = 0
           s_fieldName = ""
           ' Resetting first means a column that is not found never inherits the previous column's
           ' delimiters.
           s_lclFieldPreFix = ""
           s_lclFieldPostFix = ""
           b_lclTextField = False

           s_sql = "select * from " & strlTableName
           rsFields = DataSetReturn(s_sql)

           For i_Cnt1 = 0 To rsFields.Tables(0).Columns.Count - 1
               s_fieldName = rsFields.Tables(0).Columns(i_Cnt1).ColumnName
               If UCase(s_fieldName) = UCase(strFieldName) Then
                   s_dbFieldValue = rsFields.Tables(0).Columns(s_fieldName).DataType.Name
                   ' DataType.Name is the CLR type name, such as 'String' or 'DateTime', compared
                   ' here in upper case.
                   Select Case UCase(s_dbFieldValue)
                       Case "STRING"
                           b_lclTextField = True
                           s_lclFieldPostFix = "'"
                           s_lclFieldPreFix = "'"
                           Exit Sub
                       ' The date branch does not return early, so the loop keeps scanning and the
                       ' data set is disposed below.
                       Case "DATE", "DATETIME"
                           s_lclFieldPostFix = gblDatePreSuffix
                           s_lclFieldPreFix = gblDatePreSuffix
                       Case Else
                           s_lclFieldPreFix = ""
                           s_lclFieldPostFix = ""
                           Exit Sub
                   End Select
               End If
           Next i_Cnt1
           rsFields.Dispose()

           Exit Sub
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Sub

       ''' <summary>
       ''' Doubles single quotes only when the current prefix is a single quote, that is, when the
       ''' last RDBMSGetFieldType call found a string column; O'Neil becomes O''Neil. Numeric and
       ''' date values pass through unchanged.
       ''' </summary>
       Private Function FieldValueLiteral(ByVal s_Value As String) As String
           If s_lclFieldPreFix = "'" Then
               Return Replace(s_Value, "'", "''")
           End If
           Return s_Value
       End Function

       ''' <summary>
       ''' Empties the named table in the local database file Data\proqms.mdb under the application
       ''' folder. The file is opened through DAO for this one statement and closed afterwards, and
       ''' the statement has no WHERE clause, so every row is removed.
       ''' </summary>
       Public Sub DeleteFromTempTable(ByRef strTablename As String)

           On Error GoTo ErrPart

           Dim Db As DAO.Database
           Dim strSql As String

           Db = DAODBEngine_definst.OpenDatabase(My.Application.Info.DirectoryPath & "\Data\proqms.mdb")
           strSql = "Delete * from " & strTablename
           Db.Execute(strSql)
           Db.Close()
           Db = Nothing

           Exit Sub
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
           If Not Db Is Nothing Then Db.Close()
       End Sub

       ''' <summary>
       ''' Turns placeholder dates into blanks. An empty string stays empty, a date whose year is
       ''' 1900 or earlier becomes empty, and any later date is returned as the original text, not
       ''' reformatted. Text that CDate cannot parse is reported by DisplayError, and the function
       ''' then returns Nothing.
       ''' </summary>
       Public Function GetDateVal(ByRef lclDateVal As String) As String

           On Error GoTo ErrPart

           Dim dtOldPick As Date

           If lclDateVal = "" Then
               GetDateVal = ""
               Exit Function
           End If
           dtOldPick = CDate(lclDateVal)

           If Year(dtOldPick) <= 1900 Then
               GetDateVal = ""
           Else
               GetDateVal = lclDateVal
           End If

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Builds a SELECT with one equality condition per field, joined by ' and '. The column list
       ''' is strFieldName, or '*' when it is empty, with 'distinct ' in front when Distinct is
       ''' True; when Delete is True the list is replaced by the condition fields. For text fields
       ''' PartCode and Grade with values P'1 and A, Delete False: select * From Part where PartCode
       ''' = 'P''1' and Grade = 'A'.
       ''' </summary>
       Public Function CreateSQL(ByRef strarrlFields() As String, ByRef strarrlFieldValues() As String, ByRef strTablename As String, Optional ByRef strFieldName As String = "", Optional ByRef Distinct As Boolean = False, Optional ByRef Delete As Boolean = False) As String

           On Error GoTo ErrPart

           Dim rsFields As DataSet
           Dim strSql As String = ""
           ' This local table name hides the field of the same name, so CreateSQL leaves the table
           ' name that DuplicateCheck reads unchanged.
           Dim s_lclTableName As String

           b_lclFirst = True
           s_lclTableName = strTablename
           s_lclFieldName = strFieldName
           If Distinct = True Then
               strSql = "select distinct " & s_lclFieldName
           Else
               If s_lclFieldName = "" Then
                   s_lclFieldName = "*"
               End If
               strSql = "select " & s_lclFieldName
           End If
           If Delete = True Then
               strSql = "select "
               For i_lclCount1 = 1 To UBound(strarrlFields)
                   If i_lclCount1 > 1 Then
                       strSql = strSql & ","
                   End If
                   strSql = strSql & strarrlFields(i_lclCount1)
               Next i_lclCount1
           End If

           strSql = strSql & " From "
           strSql = strSql & s_lclTableName
           strSql = strSql & " where "

           i_lclCount2 = UBound(strarrlFields)

           For i_lclCount1 = 1 To i_lclCount2
               If b_lclFirst = True Then
                   strSql = strSql & strarrlFields(i_lclCount1) & " = "
                   s_lclFieldName = ""
                   s_lclFieldName = strarrlFields(i_lclCount1)
                   Call RDBMSGetFieldType(s_lclTableName, s_lclFieldName)
                   strSql = strSql & s_lclFieldPreFix
                   strSql = strSql & FieldValueLiteral(strarrlFieldValues(i_lclCount1))
                   strSql = strSql & s_lclFieldPostFix
                   b_lclFirst = False
               Else
                   strSql = strSql & " and "
                   strSql = strSql & strarrlFields(i_lclCount1) & " = "
                   s_lclFieldName = ""
                   s_lclFieldName = strarrlFields(i_lclCount1)
                   Call RDBMSGetFieldType(s_lclTableName, s_lclFieldName)

                   ' Only conditions after the first take this path. A value that IsDate accepts,
                   ' in a column that is not text, is replaced by ChangeDateFormat's output with
                   ' no prefix or suffix added. The first condition is always wrapped in its
                   ' column's delimiters.
                   If IsDate(Trim(strarrlFieldValues(i_lclCount1))) = True And b_lclTextField = False Then
                       strSql = strSql & ChangeDateFormat(Trim(strarrlFieldValues(i_lclCount1)))
                   Else
                       strSql = strSql & s_lclFieldPreFix
                       strSql = strSql & FieldValueLiteral(strarrlFieldValues(i_lclCount1))
                       strSql = strSql & s_lclFieldPostFix
                   End If
               End If
           Next i_lclCount1
           CreateSQL = strSql

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Clears the combo and fills it with the first column of the rows that match the
       ''' field/value conditions. Null values are skipped, and FormatType is applied through
       ''' VB6.Format when one is given. The first row's value then becomes the combo text. If the
       ''' arrays' upper bounds differ, it raises the mismatch message and leaves the combo
       ''' untouched.
       ''' </summary>
       Public Sub fillcombo(ByRef combo As System.Windows.Forms.ComboBox, ByRef FieldName As String, ByRef TableName As String, ByRef strarrFields() As String, ByRef strarrFieldValues() As String, Optional ByRef Dist As Boolean = False, Optional ByRef FormatType As String = "")

           On Error GoTo ErrPart

           Dim strSql As String
           Dim rsFields As New ADODB.Recordset
           s_lclTableName = TableName
           s_lclFieldName = FieldName
           If UBound(strarrFields) <> UBound(strarrFieldValues) Then
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrUnMatchFieldAndVal)
               Exit Sub
           End If

           i_lclCount2 = 0
           i_lclCount2 = UBound(strarrFields)
           ReDim s_lclarrFields(i_lclCount2)
           For i_lclCount1 = 1 To i_lclCount2
               s_lclarrFields(i_lclCount1) = strarrFields(i_lclCount1)
           Next i_lclCount1

           i_lclCount2 = 0
           i_lclCount2 = UBound(strarrFieldValues)
           ReDim s_lclarrFieldValues(i_lclCount2)
           For i_lclCount1 = 1 To i_lclCount2
               s_lclarrFieldValues(i_lclCount1) = strarrFieldValues(i_lclCount1)
           Next i_lclCount1

           combo.Items.Clear()
           If Dist = True Then
               strSql = CreateSQL(s_lclarrFields, s_lclarrFieldValues, s_lclTableName, s_lclFieldName, True, False)
           Else
               strSql = CreateSQL(s_lclarrFields, s_lclarrFieldValues, s_lclTableName, s_lclFieldName, False, False)
           End If
           If rsFields.State = ObjectStateEnum.adStateOpen Then
               rsFields.Close()
           End If
           rsFields.Open(strSql, db, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified)
           ' BOF right after opening means no rows: the combo stays empty and its text is not
           ' changed.
           If rsFields.BOF Then
               rsFields.Close()
               Exit Sub
           End If
           If Not rsFields.BOF Then
               rsFields.MoveLast()
               rsFields.MoveFirst()
           End If
           Do While Not rsFields.EOF
               If Not IsDBNull(rsFields.Fields(0).Value) Then
                   If FormatType <> "" Then
                       combo.Items.Add(VB6.Format(rsFields.Fields(0).Value, FormatType))
                   Else
                       combo.Items.Add(rsFields.Fields(0).Value)
                   End If
               End If
               rsFields.MoveNext()
           Loop
           ' Back on the first row: a date value is formatted with FormatType, and any other value
           ' is converted with CStr.
           rsFields.MoveFirst()
           If Not IsDBNull(rsFields.Fields(0).Value) Then
               If IsDate(rsFields.Fields(0).Value) = True Then
                   combo.Text = VB6.Format(rsFields.Fields(0).Value, FormatType)
               Else
                   combo.Text = CStr(rsFields.Fields(0).Value)
               End If
           End If
           rsFields.Close()
           rsFields = Nothing
           Exit Sub
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Sub

       ''' <summary>
       ''' Sample standard deviation of Values(0) to Values(Count - 1), computed from one pass of
       ''' sums: variance = (sum of squares - Count * mean^2) / (Count - 1). For 2,4,4,4,5,5,7,9 the
       ''' sum is 40, the mean 5 and the sum of squares 232, so (232 - 200) / 7 = 4.571 and the root
       ''' is about 2.138.
       ''' </summary>
       Public Function StandardDeviation(ByRef Values() As Double, ByRef Count As Integer) As Double
           On Error GoTo ErrPart
           Dim S As Double
           Dim Sum As Double
           Dim SumOfSqr As Double
           Dim i As Integer

           Sum = 0.0#
           SumOfSqr = 0.0#

           For i = 0 To Count - 1
               Sum = Sum + Values(i)
               SumOfSqr = SumOfSqr + Values(i) ^ 2
           Next

           Sum = Sum / Count

           ' With Count 1 or less no variance is formed and the result stays 0; a zero or slightly
           ' negative S caused by rounding also gives 0.
           If Count > 1 Then
               S = (SumOfSqr - Count * Sum ^ 2) / (Count - 1)
               If S > 0.0# Then
                   StandardDeviation = Math.Sqrt(S)
               Else
                   StandardDeviation = 0.0#
               End If
           End If

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Reads the single character at lclposition (1-based) in a rights string. It matches when
       ''' that character equals lclrights, or when it is 'F', which passes for every right. With
       ''' 'RAF', position 2 and 'A' the result is True, and position 3 passes for any right. A
       ''' position past the end yields an empty character and False.
       ''' </summary>
       Public Function AccessRights(ByRef txtvalue As String, ByRef lclposition As Short, ByRef lclrights As String) As Boolean

           On Error GoTo ErrPart

           If Mid(txtvalue, lclposition, 1) = lclrights Or Mid(txtvalue, lclposition, 1) = "F" Then
               AccessRights = True
           Else
               AccessRights = False
           End If

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Pads or rounds the value's text to exactly Precision decimals. The decimal count is the
       ''' number of characters after the first '.' in CStr(Decval). With Precision 2, 3.14159 has 5
       ''' and is rounded to '3.14', 3.5 has 1 and gets one zero to give '3.50', and 3 has none and
       ''' becomes '3.00'. Only '.' is searched for, so text that uses another separator takes the
       ''' no-decimals branch.
       ''' </summary>
       Public Function DecToString(ByRef Decval As Double, ByRef Precision As Short) As String

           On Error GoTo ErrPart

           Dim i_Len As Short
           Dim strDecval As String
           Dim strlZeros As String

           strDecval = CStr(Decval)
           i_Len = 0

           i_Len = InStr(1, strDecval, ".")

           If i_Len <> 0 Then
               i_Len = Len(strDecval) - i_Len
           End If

           If i_Len > Precision Then
               Return Math.Round(CDbl(strDecval), Precision).ToString("F" & Precision)
           ElseIf i_Len = 0 Then
               Return strDecval & "." & New String("0"c, Precision)
           Else
               strlZeros = New String("0"c, Precision - i_Len)
               Return strDecval & strlZeros
           End If

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Default property, so an instance indexed with SQL text returns that query's row count.
       ''' The data set is kept in the shared DsSet field. A count beyond the Short range raises an
       ''' overflow, which the handler reports, and the property then returns 0.
       ''' </summary>
       Default Public ReadOnly Property GetValidRecCount(ByVal sql) As Short
           Get
               On Error GoTo ErrPart
               DsSet = DataSetReturn(CStr(sql))
               GetValidRecCount = DsSet.Tables(0).Rows.Count
               Exit Property
ErrPart:
               Call DisplayError(Err.Number, Err.Description)
           End Get
       End Property

       ''' <summary>
       ''' True while sVal holds no g_DecimalSep yet; NumericCheckValidation uses it to refuse a
       ''' second decimal separator.
       ''' </summary>
       Public ReadOnly Property ValidFloat(ByVal sVal As String) As Boolean
           Get
               On Error GoTo ErrPart
               If InStr(1, sVal, g_DecimalSep) > 0 Then
                   Return False
               Else
                   Return True
               End If
               Exit Property
ErrPart:
               Call DisplayError(Err.Number, Err.Description)
           End Get
       End Property

       ''' <summary>
       ''' Write-only switch read by ChkReferenceforDelete; set it to True before that call when a
       ''' record is being modified rather than deleted.
       ''' </summary>
       Public WriteOnly Property Modify() As Boolean
           Set(ByVal Value As Boolean)
               On Error GoTo ErrPart
               b_lclModify = Value
               Exit Property
ErrPart:
               Call DisplayError(Err.Number, Err.Description)
           End Set
       End Property

       Private Sub Class_Terminate_Renamed()

           On Error GoTo ErrPart


           Exit Sub
ErrPart:
           Call DisplayError(Err.Number, Err.Description)

       End Sub

       ''' <summary>
       ''' Checks each table from index 1 for rows that still match the field/value conditions,
       ''' built by CreateSQL in Delete mode. A table with matches gets a screen caption for the
       ''' message. With Modify set and b_Modify True the function returns True despite the match.
       ''' With Modify set and b_Modify False it raises the cannot-modify message and clears Modify.
       ''' Otherwise it raises the cannot-delete message. Both message cases return False. If no
       ''' table matches the result is True, and an empty table list returns False.
       ''' </summary>
       Public Function ChkReferenceforDelete(ByRef s_arrFieldNames() As String, ByRef s_arrFieldValues() As String, ByRef s_arrTableNames() As String, Optional ByRef b_Modify As Boolean = False) As Boolean

           On Error GoTo ErrPart

           Dim rsTemp As New ADODB.Recordset
           Dim i_Cnt As Short
           Dim s_Mdlname As String = ""
           Dim s_Qry As String = ""
           Dim s_TableName As String = ""
           i_Cnt = 0

           For i_Cnt = 1 To UBound(s_arrTableNames)
               s_TableName = s_arrTableNames(i_Cnt)
               s_Qry = CreateSQL(s_arrFieldNames, s_arrFieldValues, s_TableName, , False, True)
               ' Each table is queried separately, so the message names the screen of the first
               ' table that still holds matching rows.
               rsTemp = db.Execute(s_Qry)
               If rsTemp.RecordCount > 0 Then
                   ChkReferenceforDelete = False
                   Select Case s_TableName
                       Case "ModelShiftTarget"
                           s_Mdlname = "Model Shift Target"
                       Case "Production"
                           s_Mdlname = "Production"
                       Case "JobReading"
                           s_Mdlname = "Job"
                       Case "JobParameter"
                           s_Mdlname = "Job"
                       Case "ModelToolLinkRange"
                           s_Mdlname = "Model Tool Link"
                       Case "QapProcess"
                           s_Mdlname = "Standard QAP"
                       Case "PartMachine"
                           s_Mdlname = "Part-Machines"
                       Case "CustomerPart"
                           s_Mdlname = "Customer-Parts"
                       Case "JobSample"
                           s_Mdlname = "Job"
                       Case "Setppppk"
                           s_Mdlname = "Local Monitoring"
                       Case "MachineOperation"
                           s_Mdlname = "Machine Operation"
                       Case "Users"
                           s_Mdlname = "User master"
                       Case "QAPPartParameter"
                           s_Mdlname = "Standard QAP"
                       Case "Instrument"
                           s_Mdlname = "Instrument master"
                       Case "Machine"
                           s_Mdlname = "Machine master"
                       Case "fixtureparameter"
                           s_Mdlname = "Fixture Settings"
                       Case "fixtureprobes"
                           s_Mdlname = "Fixture Settings"
                       Case "fixturemapping"
                           s_Mdlname = "Fixture Mapping"
                       Case "WOQAPParameter"
                           ' For this table and woQAPPROCESS the caption depends on
                           ' g_WoJobCombine: 'Y', in any case, names the job creation screen.
                           If UCase(g_WoJobCombine) = "Y" Then
                               s_Mdlname = "Job Creation"
                           Else
                               s_Mdlname = "Work Order QAP"
                           End If
                       Case "Customer"
                           s_Mdlname = "Customer master"
                       Case "CustomerPart"
                           s_Mdlname = "Customer Part"
                       Case "CorrectiveAction"
                           s_Mdlname = "Corrective Action Completion"
                       Case "RootCauseDetail"
                           s_Mdlname = "Root Cause Detail"
                       Case "job"
                           s_Mdlname = "Job"
                       Case "ToolTypeParameter"
                           s_Mdlname = "Tool Type"
                       Case "Tool"
                           s_Mdlname = "Tool master"
                       Case "OperationToolLink"
                           s_Mdlname = "Operation Tool Link"
                       Case "ToolIssue"
                           s_Mdlname = "Tool Issue"
                       Case "ToolIssueHist"
                           s_Mdlname = "Tool Issue History"
                       Case "ModelToolLife"
                           s_Mdlname = "Model Tool Link"
                       Case "historyJob"
                           s_Mdlname = "History Job"
                       Case "Batch"
                           s_Mdlname = "Batch Maintenance"
                       Case "woQAPPROCESS"
                           If UCase(g_WoJobCombine) = "Y" Then
                               s_Mdlname = "Job Creation"
                           Else
                               s_Mdlname = "Work Order QAP"
                           End If
                       Case "Supervisor"
                           s_Mdlname = "Supervisor"
                       Case "OperationToolLinkParameter"
                           s_Mdlname = "Operation Tool Link"
                       Case "PartParameterGRR"
                           s_Mdlname = "Gauge Repeatability & Reproducibilty Screens"
                       Case "GrrMapping"
                           ' The study tables choose their caption through ClosedStudy, using only
                           ' the first field name and value. A study with no open row (null
                           ' enddate) sends the user to the analysis screen; otherwise the mapping
                           ' screen is named.
                           If Me.ClosedStudy("GrrMapping", s_arrFieldNames(1), s_arrFieldValues(1)) = True Then
                               s_Mdlname = "Gauge R&R Data Analysis"
                           Else
                               s_Mdlname = "Gauge R&R Mapping"
                           End If
                       Case "BiasMapping"
                           If Me.ClosedStudy("BiasMapping", s_arrFieldNames(1), s_arrFieldValues(1)) = True Then
                               s_Mdlname = "Bias Data Analysis"
                           Else
                               s_Mdlname = "Bias Mapping"
                           End If
                       Case "StabilityMapping"
                           If Me.ClosedStudy("StabilityMapping", s_arrFieldNames(1), s_arrFieldValues(1)) = True Then
                               s_Mdlname = "Stability Data Analysis"
                           Else
                               s_Mdlname = "Stability Mapping"
                           End If
                       Case "LinearityMappingDetail"
                           If Me.ClosedStudy("LinearityMappingDetail", s_arrFieldNames(1), s_arrFieldValues(1)) = True Then
                               s_Mdlname = "Linearity Data Analysis"
                           Else
                               s_Mdlname = "Linearity Mapping"
                           End If
                       Case "LinearityMappingMaster"
                           If Me.ClosedStudy("LinearityMappingMaster", s_arrFieldNames(1), s_arrFieldValues(1)) = True Then
                               s_Mdlname = "Linearity Data Analysis"
                           Else
                               s_Mdlname = "Linearity Mapping"
                           End If
                       Case "HistoryWoQapParameter"
                           s_Mdlname = "History WorkOrder Qap."
                       Case "UserMachineDetail"
                           s_Mdlname = "Configure UserMachine"
                       Case "ShiftUser"
                           s_Mdlname = "Configure ShiftUser"
                       Case "Email"
                           s_Mdlname = "Configure ShiftUser"
                       Case "InstCalibrationMaster"
                           s_Mdlname = "Instrument Calibration Master"
                       Case "GaugeCalibration"
                           s_Mdlname = "Gauge Calibration"
                       Case "ToolChange"
                           s_Mdlname = "Tool Changing"
                       Case "UserDetail"
                           s_Mdlname = "Assign Dashboard Level To User"
                       Case "EventRemarks"
                           s_Mdlname = "Event Remarks"
                       Case "EventRemarks"
                           s_Mdlname = "Event Remarks"
                       Case "MachineEvent"
                           s_Mdlname = "Machine Event Screen"
                   End Select
                   If b_lclModify = True Then
                       If b_Modify = False Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgCNotModifyRecordExistsScreen, "", " " & s_Mdlname)
                           b_lclModify = False
                       Else
                           Return True
                       End If
                   Else
                       Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgCNotDeleteRecordExistsScreen, "", " " & s_Mdlname)
                   End If
                   Exit Function
               Else
                   ChkReferenceforDelete = True
               End If
           Next

           rsTemp = Nothing

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
           ChkReferenceforDelete = False

       End Function

       ''' <summary>
       ''' Validates one keystroke against the text already typed (s_stringvalue) in three stages:
       ''' minus sign, decimal separator, then the general digit check. '-' is allowed only with
       ''' b_NegativeVal and only while the text is empty, so with '12' already typed it raises the
       ''' invalid-value message naming s_stringname. A separator needs b_DecimalVal and no
       ''' separator already present.
       ''' </summary>
       Public Function NumericCheckValidation(ByRef i_KeyAscii As Short, Optional ByRef s_stringvalue As String = "", Optional ByRef s_stringname As String = "", Optional ByRef b_NegativeVal As Boolean = False, Optional ByRef b_DecimalVal As Boolean = False) As Boolean
           On Error GoTo ErrPart

           If i_KeyAscii = Asc("-") Then
               If Not b_NegativeVal Then
                   NumericCheckValidation = False
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrNegativeValuesNotAllowed)
                   Exit Function
               End If
               If Len(s_stringvalue) >= 1 And i_KeyAscii = Asc("-") Then
                   NumericCheckValidation = False
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueString, "", s_stringname)
                   Exit Function
               Else
                   NumericCheckValidation = True
               End If
           End If

           ' A key counts as the decimal separator only when it is '.' or ',' and also equals the
           ' first character of g_DecimalSep. The other of the two falls through to the final
           ' check and gets the numeric-only message.
           If i_KeyAscii = Asc(".") And VB.Asc(g_DecimalSep) = i_KeyAscii Or i_KeyAscii = Asc(",") And VB.Asc(g_DecimalSep) = i_KeyAscii Then
               If Not b_DecimalVal Then
                   NumericCheckValidation = False
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrOnlyIntegerAllowed)
                   Exit Function
               End If
               If ValidFloat(s_stringvalue) = False And (i_KeyAscii = Asc(".") And VB.Asc(g_DecimalSep) = i_KeyAscii Or i_KeyAscii = Asc(",") And VB.Asc(g_DecimalSep) = i_KeyAscii) Then
                   NumericCheckValidation = False
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueString, "", s_stringname)
                   Exit Function
               End If
           End If

           ' Backspace (8) and Enter (13) pass, and a '-' that got through the first stage passes
           ' here too.
           If (i_KeyAscii >= Asc("0") And i_KeyAscii <= Asc("9") Or i_KeyAscii = 8 Or i_KeyAscii = 13 Or i_KeyAscii = Asc("-")) Then
               NumericCheckValidation = True
           ElseIf b_DecimalVal = True And (i_KeyAscii = Asc(".") And VB.Asc(g_DecimalSep) = i_KeyAscii Or i_KeyAscii = Asc(",") And VB.Asc(g_DecimalSep) = i_KeyAscii) Then
               NumericCheckValidation = True
           Else
               NumericCheckValidation = False
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.MsgOnlyNumericVal)
           End If

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' Validates a probe formula for fixture s_Fixture in stages, raising the invalid-formula
       ''' message or a more specific one and returning False at the first failure. The stages are:
       ''' probe references, the D/N pattern rule, bracket balance, first character, forbidden
       ''' symbols, allowed capital letters, the SQRT( form, and then neighbour rules for operators,
       ''' '.', '(', D, P, N and S. '(P1+P2)/2' passes every stage as long as probes 1 and 2 exist
       ''' for the fixture.
       ''' </summary>
       Public Function CheckValidFormula(ByRef s_Formula As String, ByRef s_Fixture As String, ByRef b_DNPattern As Boolean) As Boolean
           On Error GoTo ErrPart

           Dim i_Cnt As Short
           Dim i_Cnt1 As Short
           Dim i_OpQty As Short
           Dim i_ClQty As Short
           Dim i_Cnt2 As Short
           Dim s_Str As String
           Dim Bln_Flag As Boolean
           Dim s_FieldValue As String
           Dim rsResult As New ADODB.Recordset

           i_Cnt2 = 1
           i_Cnt = 0
           i_OpQty = 0
           i_ClQty = 0

           If Len(s_Formula) > 1 Then 'Formula string length has to be more than 1 character
               ' InStr moves the loop variable to each 'P' and the inner loop moves it past the
               ' digits, so Next lands on the character just after a probe number, and that is
               ' where the '.' test looks: 'P1.5' fails because '.' follows probe 1.
               For i_Cnt2 = 1 To Len(s_Formula)
                   If i_Cnt2 > 1 And Mid(s_Formula, i_Cnt2, 1) = "." Then 'A . round off charcter is not allowed
                       Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                       Return False
                   End If
                   i_Cnt2 = InStr(i_Cnt2, s_Formula, "P")
                   s_FieldValue = "" 'Check the value of probe in the formulae defined for the probe is present or not
                   If i_Cnt2 = 0 Then
                       Exit For
                   Else
                       Do While IsNumeric(Mid(s_Formula, i_Cnt2 + 1, 1))
                           s_FieldValue = s_FieldValue & Mid(s_Formula, i_Cnt2 + 1, 1)
                           i_Cnt2 = i_Cnt2 + 1
                       Loop
                   End If

                   ' A probe number must have 1 to 4 digits, so 'P' alone or 'P12345' is invalid,
                   ' and each number must exist in FixtureProbes for this fixture. CShort turns
                   ' the digits into a number, so 'P007' looks up probe 7.
                   If Len(s_FieldValue) > 0 And Len(s_FieldValue) <= 4 Then
                       s_Str = " Select ProbeNo from FixtureProbes where Probeno = " & CShort(s_FieldValue) & " and FixtureCode = '" & Replace(s_Fixture, "'", "''") & "'"
                       If rsResult.State = ObjectStateEnum.adStateOpen Then rsResult.Close()
                       rsResult.Open(s_Str, db, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                       If rsResult.RecordCount = 0 Then
                           'There is no probe corresponding to the entered Probe number
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrNoProbe)
                           Return False
                       End If


                   Else
                       'Invalid Value in formulae
                       Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                       Return False
                   End If

               Next
           Else
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae) 'Formula string length has to be more than 1 character
               Return False
           End If

           '******************************************************************
           'Check whether the Formula is present in DN format
           'D has to be present along with a respective probe if Single intent is there
           'A N cannot be the single digit in the formula.
           '******************************************************************
           If (((g_IsDravorio) And Not b_DNPattern) Or Not (g_IsDravorio)) Then
               ' Unless the global flag and b_DNPattern are both True, a formula may not contain D
               ' or N and must contain at least one P.
               If InStr(1, s_Formula, "D") > 0 Or InStr(1, s_Formula, "N") > 0 Or InStr(1, s_Formula, "P") = 0 Then
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                   Return False
               End If
           End If

           If ((g_IsDravorio) And (b_DNPattern)) Then
               ' With the flag and b_DNPattern both True, the pair 'DN' must appear somewhere in
               ' the formula.
               If (InStr(1, s_Formula, "DN") = 0) Then
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrFormulaeNotDNPattern)
                   Return False
               End If
           End If
           i_Cnt1 = 0
           ' Counts '(' by jumping from one occurrence to the next with InStr; the next loop
           ' counts ')' the same way. Only the totals are compared, so ')(' balances at this
           ' stage.
           For i_Cnt2 = 1 To Len(s_Formula)
               i_Cnt2 = InStr(i_Cnt2, s_Formula, "(")
               If (i_Cnt2 > 0) Then
                   i_Cnt1 = i_Cnt1 + 1
               Else
                   Exit For
               End If
           Next i_Cnt2

           i_Cnt = 0

           For i_Cnt2 = 1 To Len(s_Formula)
               i_Cnt2 = InStr(i_Cnt2, s_Formula, ")")
               If (i_Cnt2 > 0) Then
                   i_Cnt = i_Cnt + 1
               Else
                   Exit For
               End If
           Next i_Cnt2

           If i_Cnt1 <> i_Cnt Then
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
               Return False
           End If

           'Check the parenthesis start
           i_Cnt1 = InStr(1, s_Formula, ")")
           ' Rejects a formula whose text before the first ')' is a lone '(', meaning it starts
           ' with '()'.
           If (i_Cnt1 > 0) Then
               If (Mid(s_Formula, 1, i_Cnt1 - 1) = "(") Then
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                   Return False
               End If
           End If
           ' The leading character must be a sign, '(', '.', a digit, P, D or S.
           s_Str = "+-(.0123456789PDS"
           Bln_Flag = False
           For i_Cnt = 1 To Len(s_Str)
               If Mid(s_Formula, 1, 1) = Mid(s_Str, i_Cnt, 1) Then 'Formula cannot start with ) or numbers
                   Bln_Flag = True
               End If
           Next
           If Bln_Flag = False Then
               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
               Return Bln_Flag
           End If
           s_Str = "~`!@$&_={[}]:;'?><,|\"
           For i_Cnt = 1 To Len(s_Str) ' Formula should not contain any characters not specified in the string
               If InStr(1, s_Formula, Mid(s_Str, i_Cnt, 1)) > 0 Then
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                   Return False
               End If
           Next i_Cnt

           ' Upper-case letters other than P, D, N, S, Q, R and T are refused; this loop does not
           ' test lower-case letters.
           For i_Cnt1 = 1 To Len(s_Formula)
               If (Mid(s_Formula, i_Cnt1, 1) >= "A" And Mid(s_Formula, i_Cnt1, 1) <= "Z" And _
                   Mid(s_Formula, i_Cnt1, 1) <> "P" And Mid(s_Formula, i_Cnt1, 1) <> "D" And _
                   Mid(s_Formula, i_Cnt1, 1) <> "N" And Mid(s_Formula, i_Cnt1, 1) <> "S" And _
                   Mid(s_Formula, i_Cnt1, 1) <> "Q" And Mid(s_Formula, i_Cnt1, 1) <> "R" And _
                   Mid(s_Formula, i_Cnt1, 1) <> "T") Then
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                   Return False
               End If
           Next i_Cnt1

           'Square root condition
           If InStr(1, s_Formula, "S") > 0 Or InStr(1, s_Formula, "Q") > 0 Or InStr(1, s_Formula, "R") > 0 Or InStr(1, s_Formula, "T") > 0 Then
               ' Any S, Q, R or T requires the text 'SQRT(' with a ')' somewhere after it, so a
               ' lone S or Q, or 'SQRT' without '(', fails.
               i_Cnt = InStr(1, s_Formula, "SQRT(")
               If i_Cnt > 0 Then
                   If InStr(i_Cnt + 5, s_Formula, ")") = 0 Then
                       Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                       Return False
                   End If
               Else
                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                   Return False
               End If
           End If

           ' The neighbour rules start at position 2 because each may read the previous character.
           ' At the last position, Mid for the next character returns an empty string, which
           ' matches none of the sets.
           For i_Cnt1 = 2 To Len(s_Formula) 'Each character in the expression is been checked

               'Begin Math Expression Validations
               s_Str = "#%^*/+-"
               For i_Cnt = 1 To Len(s_Str)
                   If Mid(s_Formula, i_Cnt1, 1) = Mid(s_Str, i_Cnt, 1) Then 'checking for operator before symbols
                       s_FieldValue = "(#%^*/."
                       For i_Cnt2 = 1 To Len(s_FieldValue)
                           If Mid(s_Formula, i_Cnt1 - 1, 1) = Mid(s_FieldValue, i_Cnt2, 1) Then
                               If (Mid(s_Formula, i_Cnt1, 1) <> "+" And Mid(s_Formula, i_Cnt1, 1) <> "-") Or Mid(s_Formula, i_Cnt1 - 1, 1) <> "(" Then
                                   Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                                   Return False
                               End If
                           End If
                       Next i_Cnt2
                       s_FieldValue = ")N#%^*/"
                       For i_Cnt2 = 1 To Len(s_FieldValue)
                           If Mid(s_Formula, i_Cnt1 + 1, 1) = Mid(s_FieldValue, i_Cnt2, 1) Then
                               Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                               Return False
                           End If
                       Next i_Cnt2
                   End If
               Next i_Cnt

               If Mid(s_Formula, i_Cnt1, 1) = "." Then 'checking for operator before and after "."
                   ' A '.' may not be followed by ')', D, P, '(' or an operator, nor preceded by
                   ' ')' or N, so '2.5' is accepted while '.*' or ').' is refused.
                   s_Str = ")DP(#%^*/+-"
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 + 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt
                   s_Str = ")N"
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 - 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt
               End If

               'checking for operator after parenthesis
               If Mid(s_Formula, i_Cnt1, 1) = "(" Then
                   ' '(' may not directly follow a digit, N or ')', so '2(P1)' and ')(' are
                   ' refused, and '()' is refused anywhere past the first character.
                   s_Str = "0123456789N)"
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 - 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt
                   s_Str = ")"
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 + 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt
               End If

               If Mid(s_Formula, i_Cnt1, 1) = "D" Then 'checking for operator after D
                   ' D may not follow ')', a digit, N, D or '.'; the P rule below likewise refuses
                   ' ')', a digit or N before P, so 'P1P2' fails.
                   s_Str = ")0123456789ND."
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 - 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt

               End If
               If Mid(s_Formula, i_Cnt1, 1) = "P" Then 'checking for operator after P
                   s_Str = ")0123456789N"
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 - 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt
               End If

               If Mid(s_Formula, i_Cnt1, 1) = "N" Then 'checking for operator after N
                   ' N may not be followed by '(', a digit, N, P or D, and the S rule below
                   ' refuses N, '.', a digit, ')' or S before S.
                   s_Str = "(0123456789NPD"
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 + 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt
               End If

               If Mid(s_Formula, i_Cnt1, 1) = "S" Then 'checking for operator after s
                   s_Str = "N.0123456789)S"
                   For i_Cnt = 1 To Len(s_Str)
                       If Mid(s_Str, i_Cnt, 1) = Mid(s_Formula, i_Cnt1 - 1, 1) Then
                           Call RaiseErrorsMultiLang(PROQMSErrorsMultiLang.ErrInvalidvalueFormulae)
                           Return False
                       End If
                   Next i_Cnt
               End If

           Next i_Cnt1

           ' Reaching this line means every stage passed; Bln_Flag was set to True by the
           ' first-character check.
           Return Bln_Flag
           '*****************************************************************************************
           'End of validation of the formula expression
           '*****************************************************************************************
ErrPart:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' True when no row for the given field value still has a null enddate. For
       ''' LinearityMappingDetail, the open-row test runs on LinearityMappingMaster through the
       ''' detail's LinearityMapSrNo. A query error returns False, which ChkReferenceforDelete reads
       ''' as an open study.
       ''' </summary>
       Private Function ClosedStudy(ByRef TableName As String, ByRef FieldName As String, ByRef FieldValue As String) As Boolean

           On Error GoTo ErrPart

           Dim rsTemp As New ADODB.Recordset
           Dim strSql As String = ""

           If TableName <> "LinearityMappingDetail" Then
               strSql = "Select * from " & TableName & " where " & FieldName & " = '" & Replace(FieldValue, "'", "''") & "' and enddate is null"
           Else
               strSql = "Select * from LinearityMappingMaster where LinearityMapSrNo = (select LinearityMapSrNo from " & TableName & " where " & FieldName & " = '" & Replace(FieldValue, "'", "''") & "' and enddate is null)"
           End If

           rsTemp.Open(strSql, db, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

           If rsTemp.RecordCount > 0 Then
               ClosedStudy = False
           Else
               ClosedStudy = True
           End If

           rsTemp = Nothing

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' Returns the Windows user default locale identifier, widened from the Short declared above
       ''' to Integer.
       ''' </summary>
       Public Function GetLCID() As Integer

           On Error GoTo ErrPart

           GetLCID = GetUserDefaultLCID()

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Works in two steps: it finds the highest SampleNo recorded for the job and parameter,
       ''' then reads that sample's XBar. A null maximum, meaning no samples, leaves i_LastSample at
       ''' 0, skips the second query and returns 0.
       ''' </summary>
       Public Function XBarValue(ByVal l_JobSrNo As Integer, ByVal s_PartParaCode As String) As Double

           On Error GoTo ErrPart

           Dim rs_Temp As New ADODB.Recordset
           Dim rs_Temp1 As New ADODB.Recordset
           Dim s_Sql As String = ""
           Dim i_LastSample As Short = 0
           XBarValue = 0.0#

           s_Sql = "Select max(SampleNo) from JobSample where JobSerialNo=" & l_JobSrNo & " and " & " PartParaCode ='" & Replace(s_PartParaCode, "'", "''") & "'"
           rs_Temp = db.Execute(s_Sql)
           If (rs_Temp.RecordCount > 0) Then
               If Not rs_Temp.EOF Then
                   i_LastSample = IIf(IsDBNull(rs_Temp.Fields(0).Value), 0, rs_Temp.Fields(0).Value)
               End If
           End If
           s_Sql = ""
           If i_LastSample <> 0 Then
               s_Sql = "Select XBar from JobSample where JobSerialNo=" & l_JobSrNo & " and " & " PartParaCode ='" & Replace(s_PartParaCode, "'", "''") & "' and SampleNo=" & i_LastSample & ""
               rs_Temp1 = db.Execute(s_Sql)
               If (rs_Temp1.RecordCount > 0) Then
                   If Not rs_Temp1.EOF Then
                       XBarValue = rs_Temp1.Fields(0).Value
                   End If
               End If
           End If
           rs_Temp = Nothing
           rs_Temp1 = Nothing

           Exit Function
ErrPart:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Returns a one-letter status code, and 'N' when XBar, Cpk and Ppk are all zero. Otherwise,
       ''' when the global flag tested below is False, the code combines control position with
       ''' capability: inside [LCL, UCL] and capable gives 'G', inside but not capable 'B', outside
       ''' but capable 'Y', and outside and not capable 'R'. LCL 9, UCL 11, XBar 11.2 and Cpk 1.8
       ''' against limit 1.66 give 'Y'.
       ''' </summary>
       Public Function ProcessStatusColor(ByRef d_XBar As Double, ByRef d_LCL As Double, ByRef d_UCL As Double, ByRef d_Cpk As Double, ByRef d_Ppk As Double, Optional ByVal s_CpkOrPpk As String = "") As String

           On Error GoTo Errorhandler

           Dim rs_Temp As DataSet
           Dim s_XBarRange As String = ""
           Dim s_CpkRange As String = ""
           ProcessStatusColor = ""
           Dim d_CpkLimit As Double = 0
           Dim d_PpkLimit As Double = 0
           Dim sSQL As String
           Dim ComparedVal As Double = 0.0#

           sSQL = "Select CPKLimit,PpkLimit  from XBarSettings"
           rs_Temp = DataSetReturn(sSQL)
           ' The limits come from the first XBarSettings row. With no row, or a stored 0, the 1.66
           ' default below applies.
           If rs_Temp.Tables(0).Rows.Count > 0 Then
               d_CpkLimit = rs_Temp.Tables(0).Rows(0).Item("CpkLimit").ToString
               d_PpkLimit = rs_Temp.Tables(0).Rows(0).Item("PpkLimit").ToString
           End If

           If d_XBar = 0.0# And d_Cpk = 0.0# And d_Ppk = 0.0# Then
               Return "N"
           End If

           ' s_CpkOrPpk is matched against two localized resource strings: resource 2372 selects
           ' the Ppk test and 2084 the Cpk test. Any other text leaves s_CpkRange empty, so the
           ' non-flag branch sets no colour and the result is an empty string.
           Select Case s_CpkOrPpk
               Case objLanguage.GetResString(2372)
                   If d_PpkLimit = 0 Then
                       d_PpkLimit = 1.66
                   End If
                   If d_Ppk >= d_PpkLimit Then
                       s_CpkRange = "CAP"
                   ElseIf d_Ppk < d_PpkLimit Then
                       s_CpkRange = "NCAP"
                   End If
               Case objLanguage.GetResString(2084)
                   If d_CpkLimit = 0 Then
                       d_CpkLimit = 1.66
                   End If
                   If d_Cpk >= d_CpkLimit Then
                       s_CpkRange = "CAP"
                   ElseIf d_Cpk < d_CpkLimit Then
                       s_CpkRange = "NCAP"
                   End If
           End Select

           If d_XBar >= d_LCL And d_XBar <= d_UCL Then
               s_XBarRange = "WIC" 'Within control limit
           ElseIf d_XBar > d_UCL Or d_XBar < d_LCL Then
               s_XBarRange = "NIC" 'Not within control limit
           End If

           ' Under this flag the colour depends only on the index named by the literal 'Ppk' or
           ' 'Cpk', in fixed bands: 1.67 and above gives 'D', from 1.33 'G', from 1.0 'Y', and
           ' below 1 'R'. Cpk 1.5 gives 'G'. Any other s_CpkOrPpk compares 0 and gives 'R'.
           If g_MirabexCompressorAssembly = True Then
               ComparedVal = 0.0#
               If s_CpkOrPpk = "Ppk" Then
                   ComparedVal = d_Ppk
               ElseIf s_CpkOrPpk = "Cpk" Then
                   ComparedVal = d_Cpk
               End If

               If ComparedVal >= 1.67 Then
                   ProcessStatusColor = "D"
               ElseIf ComparedVal < 1.67 And ComparedVal >= 1.33 Then
                   ProcessStatusColor = "G"
               ElseIf ComparedVal < 1.33 And ComparedVal >= 1.0 Then
                   ProcessStatusColor = "Y"
               ElseIf ComparedVal < 1 Then
                   ProcessStatusColor = "R"
               End If
           Else
               'Dark    : "D"
               'Green   : "G"
               'Yellow  : "Y"
               'Red     : "R"
               'Blue    : "B"
               If s_XBarRange = "NIC" And s_CpkRange = "NCAP" Then
                   ProcessStatusColor = "R"
               ElseIf s_XBarRange = "WIC" And s_CpkRange = "NCAP" Then
                   ProcessStatusColor = "B"
               ElseIf s_XBarRange = "NIC" And s_CpkRange = "CAP" Then
                   ProcessStatusColor = "Y"
               ElseIf s_XBarRange = "WIC" And s_CpkRange = "CAP" Then
                   ProcessStatusColor = "G"
               End If
           End If

           rs_Temp.Dispose()

           Exit Function
Errorhandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Returns the SrNo values of EventRemarks rows flagged MachineEvent = 'Y' for a job,
       ''' parameter and sample, as a 0-based string array sized from RecordCount; b_NoRecord
       ''' becomes False only when rows come back. i_ReadingSrNo 0 means all readings of the sample.
       ''' With b_SingleInst True, s_PartParaCode becomes the body of an IN list, so the caller
       ''' passes it already quoted and comma-separated, and DISTINCT removes duplicate SrNo values.
       ''' </summary>
       Public Function RetMachineEventSrNo(ByVal l_JobSrNo As Integer, ByVal s_PartParaCode As String, ByRef l_SampleNo As Integer, ByVal i_ReadingSrNo As Short, ByRef b_NoRecord As Boolean, Optional ByVal b_SingleInst As Boolean = False) As String()

           On Error GoTo ErrHandler

           Dim strMchnEventSrNo() As String
           Dim i_Cnt As Short = 0
           Dim rstTemp As New ADODB.Recordset
           Dim sSQL As String = ""

           b_NoRecord = True

           If b_SingleInst = False Then
               If i_ReadingSrNo = 0 Then
                   sSQL = "Select SrNo from EventRemarks where JobSerialNo=" & l_JobSrNo & " and " & " PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and SampleNo=" & l_SampleNo & " And MachineEvent = 'Y'"
               Else
                   sSQL = "Select SrNo from EventRemarks where JobSerialNo=" & l_JobSrNo & " and " & " PartParaCode='" & Replace(s_PartParaCode, "'", "''") & "' and SampleNo=" & l_SampleNo & " and ReadingSerialNo=" & i_ReadingSrNo & " And MachineEvent = 'Y'"
               End If
           ElseIf b_SingleInst = True Then
               If i_ReadingSrNo = 0 Then
                   sSQL = "Select distinct SrNo from EventRemarks where JobSerialNo=" & l_JobSrNo & " and " & " PartParaCode in (" & s_PartParaCode & ") and SampleNo=" & l_SampleNo & " And MachineEvent = 'Y'"
               Else
                   sSQL = "Select distinct SrNo from EventRemarks where JobSerialNo=" & l_JobSrNo & " and " & " PartParaCode in (" & s_PartParaCode & ") and SampleNo=" & l_SampleNo & " and ReadingSerialNo=" & i_ReadingSrNo & " And MachineEvent = 'Y'"
               End If
           End If

           rstTemp = db.Execute(sSQL)

           If rstTemp.RecordCount > 0 Then
               ReDim strMchnEventSrNo(rstTemp.RecordCount - 1)
               b_NoRecord = False
           End If

           While Not rstTemp.EOF
               strMchnEventSrNo(i_Cnt) = rstTemp.Fields("SrNo").Value
               i_Cnt = i_Cnt + 1
               rstTemp.MoveNext()
           End While

           RetMachineEventSrNo = CType(VB6.CopyArray(strMchnEventSrNo), String())

           rstTemp = Nothing

           Exit Function
ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Rolls the per-parameter statuses in MachineEventDetail up into MachineEvent: if any
       ''' detail row for SrNo has Status 'N', the event becomes 'N', otherwise 'Y'. The outcome
       ''' reflects the detail rows as they stand when this runs, so they must already hold the new
       ''' status.
       ''' </summary>
       Public Sub UpdateMachineEventMaster(ByVal l_JobSrNo As Integer, ByVal i_SrNo As Short, ByVal s_Status As String)

           On Error GoTo ErrPart

           Dim rstTemp2 As New ADODB.Recordset
           Dim sSQL As String = ""
           Dim sSQL1 As String = ""
           Dim b_Flag As Boolean

           b_Flag = True
           sSQL1 = "Select * from MachineEventDetail where SrNo=" & i_SrNo & " and Status='N'"
           rstTemp2 = db.Execute(sSQL1)
           If rstTemp2.RecordCount > 0 Then ' In case other para has marked N
               If Not rstTemp2.EOF Then
                   b_Flag = True
               Else
                   b_Flag = False ' else has not marked N
               End If
           Else
               b_Flag = False
           End If
           If b_Flag = True Then 'if any other para marked os making the event False
               sSQL = "Update MachineEvent set Status='N' where SrNo=" & i_SrNo & ""
               db.Execute(sSQL)
           ElseIf b_Flag = False Then 'else making it Ok only if all others para marked it Ok only
               sSQL = "Update MachineEvent set Status='Y' where SrNo=" & i_SrNo & ""
               db.Execute(sSQL)
           End If
           rstTemp2 = Nothing

           Exit Sub
ErrPart:
           Call DisplayError(Err.Number, Err.Description)

       End Sub

       ''' <summary>
       ''' Adds a control-limit revision for a job, parameter and starting sample unless a row with
       ''' those three keys already exists, so repeated calls insert at most once. Month and Year
       ''' come from g_MonthForcalCulation and g_YearForcalCulation, and each Double passes through
       ''' ReplaceCommaByDecimal before being concatenated into the INSERT.
       ''' </summary>
       Public Sub InsertIntoControlLimitsRevision(ByVal l_JobSerialNo As Long, ByVal s_PartParacode As String, ByVal d_LCLXBar As Double, ByVal d_UCLXBar As Double, _
                                                  ByVal d_XDBar As Double, _
                                                  ByVal d_LCLR As Double, ByVal d_UCLR As Double, ByVal d_RBar As Double, ByVal l_FromSample As Long)

           On Error GoTo ErrPart

           Dim Ds As DataSet
           Dim s_sql As String = ""

           '*** Check for the existance of data in ControlLimitsRevision table

           s_sql = "Select JobSerialNo From ControlLimitsRevision Where Jobserialno = " & l_JobSerialNo & _
           " and PartParaCode = '" & Replace(s_PartParacode, "'", "''") & "'"
           s_sql = s_sql & " And FromSample =" & l_FromSample & ""

           Ds = DataSetReturn(s_sql)

           If Ds.Tables(0).Rows.Count > 0 Then
               Ds.Dispose()
               Exit Sub
           End If

           ' For the first revision, the passed centre lines are replaced by the midpoints of
           ' their limits: LCLXBar 9.8 and UCLXBar 10.4 give XDBar 10.1, and LCLR 0 and UCLR 0.6
           ' give RBar 0.3.
           If l_FromSample = 1 Then
               d_RBar = (d_LCLR + d_UCLR) / 2
               d_XDBar = (d_LCLXBar + d_UCLXBar) / 2
           End If

           s_sql = " Insert into ControlLimitsRevision (Month,Year,JobSerialNo,PartParacode,LCLXBar,UCLXBar,XDBar,"
           s_sql = s_sql & " LCLR,UCLR,RBar,FromSample)"
           s_sql = s_sql & " Values ('" & g_MonthForcalCulation & "','" & g_YearForcalCulation & "'," & l_JobSerialNo & ","
           s_sql = s_sql & " '" & Replace(s_PartParacode, "'", "''") & "'," & ReplaceCommaByDecimal(d_LCLXBar) & "," & ReplaceCommaByDecimal(d_UCLXBar) & "," & ReplaceCommaByDecimal(d_XDBar) & "," & ReplaceCommaByDecimal(d_LCLR) & ","
           s_sql = s_sql & " " & ReplaceCommaByDecimal(d_UCLR) & "," & ReplaceCommaByDecimal(d_RBar) & "," & l_FromSample & ""
           s_sql = s_sql & " )"

           ExecuteNonQueryForDML(s_sql)

           Exit Sub
ErrPart:
           Call DisplayError(Err.Number, Err.Description)

       End Sub

       ''' <summary>
       ''' Looks for the job this one refers to through JobParameter.RefJobserialNo, optionally
       ''' limited to one parameter. If none is found and no parameter was given, it looks the other
       ''' way, for a job whose RefJobserialNo is this job. Only the first row is used, and 0 means
       ''' no link was found either way.
       ''' </summary>
       Public Function GetRefJobSrNo(ByVal l_JobSrNo As Long, Optional ByVal s_PartParCode As String = "") As Long

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim l_RefJobSrNo As Long = 0
           Dim s_sql As String = ""

           s_sql = "Select Distinct RefJobserialNo From JobParameter Where JobSerialNo = " & l_JobSrNo & " and RefJobserialNo is not null"
           If s_PartParCode <> "" Then
               s_sql = s_sql & " And PartParaCode = '" & Replace(s_PartParCode, "'", "''") & "'"
           End If
           Ds = DataSetReturn(s_sql)

           If Ds.Tables(0).Rows.Count > 0 Then
               l_RefJobSrNo = CLng(Ds.Tables(0).Rows(0).Item("RefJobserialNo").ToString)
           End If

           Ds.Dispose()

           If l_RefJobSrNo = 0 And s_PartParCode = "" Then
               s_sql = "Select Distinct JobSerialNo  From JobParameter Where RefJobserialNo = " & l_JobSrNo & " "
               Ds = DataSetReturn(s_sql)

               If Ds.Tables(0).Rows.Count > 0 Then
                   l_RefJobSrNo = CLng(Ds.Tables(0).Rows(0).Item("JobSerialNo").ToString)
               End If
           End If

           Ds.Dispose()

           Return l_RefJobSrNo

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Reads JobParameter.ReadingNumberToXBar for the job and parameter. Val turns an empty or
       ''' null field into 0, and a missing row also returns 0.
       ''' </summary>
       Public Function GetReadingNumberToXBar(ByVal l_JobSrNo As Long, ByVal s_ParaCode As String) As Long

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim l_ReadingNumberToXBar As Long = 0
           Dim s_sql As String = ""

           If l_ReadingNumberToXBar = 0 Then
               s_sql = "Select ReadingNumberToXBar From JobParameter Where JobserialNo = " & l_JobSrNo & " "
               s_sql = s_sql & " And PartParaCode = '" & Replace(s_ParaCode, "'", "''") & "'"
               Ds = DataSetReturn(s_sql)

               If Ds.Tables(0).Rows.Count > 0 Then
                   l_ReadingNumberToXBar = Val(Ds.Tables(0).Rows(0).Item("ReadingNumberToXBar").ToString)
               End If
           End If

           Ds.Dispose()

           Return l_ReadingNumberToXBar

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' Uses the same lookup pattern as GetReadingNumberToXBar, for JobParameter.MonthCpk.
       ''' </summary>
       Public Function GetMonthsForCpkCal(ByVal l_JobSrNo As Long, ByVal s_ParaCode As String) As Long

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim l_MonthCpk As Long = 0
           Dim s_sql As String = ""

           If l_MonthCpk = 0 Then
               s_sql = "Select MonthCpk From JobParameter Where JobserialNo = " & l_JobSrNo & " "
               s_sql = s_sql & " And PartParaCode = '" & Replace(s_ParaCode, "'", "''") & "'"
               Ds = DataSetReturn(s_sql)

               If Ds.Tables(0).Rows.Count > 0 Then
                   l_MonthCpk = Val(Ds.Tables(0).Rows(0).Item("MonthCpk").ToString)
               End If
           End If

           Ds.Dispose()

           Return l_MonthCpk

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Uses the same lookup pattern as GetReadingNumberToXBar, for JobParameter.MonthCtrlLimits.
       ''' </summary>
       Public Function GetMonthsForCntrlLimitCal(ByVal l_JobSrNo As Long, ByVal s_ParaCode As String) As Long

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim l_MonthCtrlLimits As Long = 0
           Dim s_sql As String = ""

           If l_MonthCtrlLimits = 0 Then
               s_sql = "Select MonthCtrlLimits From JobParameter Where JobserialNo = " & l_JobSrNo & " "
               s_sql = s_sql & " And PartParaCode = '" & Replace(s_ParaCode, "'", "''") & "'"
               Ds = DataSetReturn(s_sql)

               If Ds.Tables(0).Rows.Count > 0 Then
                   l_MonthCtrlLimits = Val(Ds.Tables(0).Rows(0).Item("MonthCtrlLimits").ToString)
               End If
           End If

           Ds.Dispose()

           Return l_MonthCtrlLimits

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Returns the month and year of the latest revision, the one with the highest FromSample,
       ''' as 'Month-Year', or an empty string when the job and parameter have no revision.
       ''' </summary>
       Public Function GetMonthYearFromRev(ByVal l_JobSerialNo As Long, ByVal s_ParaCode As String) As String

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim s_MonthYear As String = ""
           Dim s_sql As String = ""

           s_sql = "Select Month, Year From ControlLimitsRevision Where JobSerialNo =" & l_JobSerialNo & ""
           s_sql = s_sql & " And PartParaCode = '" & Replace(s_ParaCode, "'", "''") & "' Order by FromSample Desc"
           Ds = DataSetReturn(s_sql)

           If Ds.Tables(0).Rows.Count > 0 Then
               s_MonthYear = Ds.Tables(0).Rows(0).Item("Month").ToString & "-" & Ds.Tables(0).Rows(0).Item("Year").ToString
           End If

           Ds.Dispose()

           Return s_MonthYear

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)

       End Function

       ''' <summary>
       ''' Returns the starting sample of the latest revision, using the same descending FromSample
       ''' order as GetMonthYearFromRev, or 0 when no revision exists.
       ''' </summary>
       Public Function GetFromSampleFromRev(ByVal l_JobSerialNo As Long, ByVal s_ParaCode As String) As Integer

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim i_FromSample As Integer = 0
           Dim s_sql As String = ""
           s_sql = "Select FromSample From ControlLimitsRevision Where JobSerialNo =" & l_JobSerialNo & ""
           s_sql = s_sql & " And PartParaCode = '" & Replace(s_ParaCode, "'", "''") & "' Order by FromSample Desc"
           Ds = DataSetReturn(s_sql)

           If Ds.Tables(0).Rows.Count > 0 Then
               i_FromSample = Val(Ds.Tables(0).Rows(0).Item("FromSample").ToString)
           End If

           Ds.Dispose()

           Return i_FromSample

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Picks the earliest revision, the lowest FromSample, whose Cp, Cpk, Pp and Ppk are all
       ''' still null, and returns '01-' followed by its 'Month-Year'. With no such revision the
       ''' result is just '01-'.
       ''' </summary>
       Public Function GetMonthYearForCpCpkFromRev(ByVal l_JobSerialNo As Long, ByVal s_ParaCode As String) As String

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim s_MonthYear As String = ""
           Dim s_sql As String = ""

           s_sql = "Select Month, Year From ControlLimitsRevision Where JobSerialNo =" & l_JobSerialNo & ""
           s_sql = s_sql & " And PartParaCode = '" & Replace(s_ParaCode, "'", "''") & "' And Cp is Null And " & _
           "  Cpk is Null And Pp  is Null  and Ppk is Null"
           s_sql = s_sql & " Order by FromSample"
           Ds = DataSetReturn(s_sql)

           If Ds.Tables(0).Rows.Count > 0 Then
               s_MonthYear = Ds.Tables(0).Rows(0).Item("Month").ToString & "-" & Ds.Tables(0).Rows(0).Item("Year").ToString
           End If

           Ds.Dispose()

           s_MonthYear = "01-" & s_MonthYear

           Return s_MonthYear

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)
       End Function

       ''' <summary>
       ''' Returns the raw CpkCalcFlag text for the job and parameter, or an empty string when no
       ''' JobParameter row matches.
       ''' </summary>
       Public Function GetCalculationMethod(ByVal l_JobSrNo As Long, ByVal s_ParaCode As String) As String

           On Error GoTo ErrHandler

           Dim Ds As DataSet
           Dim s_CalcMethod As String = ""
           Dim s_sql As String = ""

           s_sql = "Select CpkCalcFlag From JobParameter Where JobserialNo = " & l_JobSrNo & " "
           s_sql = s_sql & " And PartParaCode = '" & Replace(s_ParaCode, "'", "''") & "'"
           Ds = DataSetReturn(s_sql)

           If Ds.Tables(0).Rows.Count > 0 Then
               s_CalcMethod = Ds.Tables(0).Rows(0).Item("CpkCalcFlag").ToString
           End If

           Ds.Dispose()

           Return s_CalcMethod

ErrHandler:
           Call DisplayError(Err.Number, Err.Description)

       End Function
   End Class
