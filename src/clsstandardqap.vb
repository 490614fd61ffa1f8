''' <summary>
''' Serves lookups and pick lists for screens that edit part inspection plans. Each member builds
''' SQL text against the part, process, parameter, unit and instrument tables and runs it through
''' ModCommon. DataSetReturn supplies a DataSet and ExecuteReaderSelect supplies an open ODBC
''' reader. Results come back three ways: a single description string, a DataSet or reader for the
''' caller to bind, or codes loaded into a passed ComboBox. Most members store their result in the
''' shared DsRst field, so it holds only the latest query. Errors go to ModCommon.DisplayError, and
''' the member then returns its default (Nothing, or whatever it had set).
''' </summary>
Friend Class clsStandardQap

    ''' <summary>
    ''' Most members replace this reference rather than change its contents, so a DataSet already
    ''' handed out by lclrstData stays as it was after later calls.
    ''' </summary>
    Dim DsRst As DataSet
    Dim Ds As New DataSet

    ''' <summary>
    ''' This is the class's default property, so qap("P100") returns that part's name. It has no
    ''' declared type, so it returns Object: "" when no row matches and Nothing after an error.
    ''' </summary>
    Default ReadOnly Property GetPart(ByVal PartNo As String)
        Get

        On Error GoTo SrvErr

        Dim Rs As Odbc.OdbcDataReader = Nothing
        Dim Szsql As String = ""

        ' Each single quote in the value is doubled, so O'Ring becomes 'O''Ring' and the whole
        ' value stays inside the SQL literal.
        Szsql = "Select partname from Part where PartNo = '" & Replace(PartNo, "'", "''") & "'"
        Rs = ModCommon.ExecuteReaderSelect(Szsql)
        If Rs.HasRows Then
            GetPart = Rs("PartName").ToString
        Else
            GetPart = ""
        End If
        Rs.Close()

        Exit Property
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        ' Rs starts as Nothing, so a failure inside ExecuteReaderSelect reaches here without a
        ' reader. The null check prevents a second error, and an open reader is closed.
        If Rs IsNot Nothing AndAlso Not Rs.IsClosed Then Rs.Close()
        Exit Property

        End Get
    End Property
    ''' <summary>
    ''' Runs whatever SQL the caller passes and returns the DataSet. The text is printed to the
    ''' debug output first. After an error the result is Nothing.
    ''' </summary>
    ReadOnly Property lclrstData(ByVal lclsql As String) As DataSet
        Get

        On Error GoTo SrvErr
        Debug.Print(lclsql)
        DsRst = ModCommon.DataSetReturn(lclsql)
        lclrstData = DsRst
        Exit Property
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Property

        End Get
    End Property

    ReadOnly Property GetProcessName(ByVal ProcessCode As String)
        Get

        On Error GoTo SrvErr


        Dim Szsql As String = ""

        Szsql = "Select processdescription  from process where PROCESSCODE = '" & Replace(ProcessCode, "'", "''") & "'"

        DsRst = ModCommon.DataSetReturn(Szsql)
        If DsRst.Tables(0).Rows.Count > 0 Then
            ' Only the first matching row is used, and surrounding spaces are trimmed from the
            ' description.
            GetProcessName = Trim(DsRst.Tables(0).Rows(0).Item("processdescription").ToString)
        Else
            GetProcessName = ""
        End If


        Exit Property
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Property

        End Get
    End Property
    ''' <summary>
    ''' Returns the description for a part parameter code, or "" when the code has no row. The
    ''' return type is Object, as with GetPart.
    ''' </summary>
    ReadOnly Property GetParameter(ByVal ParameterCode As String)
        Get

        On Error GoTo SrvErr


        Dim Szsql As String = ""

        Szsql = "Select partparacode,partparadescription from Partparameter where partparacode = '" & Replace(ParameterCode, "'", "''") & "'"

        DsRst = ModCommon.DataSetReturn(Szsql)
        If DsRst.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(DsRst.Tables(0).Rows(0).Item("PartParaDescription").ToString) Then
                GetParameter = (DsRst.Tables(0).Rows(0).Item("PartParaDescription").ToString)
            Else
                GetParameter = ""
            End If
        Else
            GetParameter = ""
        End If


        Exit Property
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Property

        End Get
    End Property
    ReadOnly Property GetInstrumentDescription(ByVal lclInstrument As String) As String
        Get

        On Error GoTo SrvErr
        Dim Szsql As String
        ' A blank or all-space instrument number exits before any query and leaves the result at
        ' Nothing. This is the default for a String property, not "".
        If Trim(lclInstrument) = "" Then
            Exit Property
        End If

        Szsql = "Select description from Instrument where InstrumentNo = '" & Replace(lclInstrument, "'", "''") & "'"
        DsRst = ModCommon.DataSetReturn(Szsql)


        ' AndAlso is needed here: without it, Rows(0) would still be evaluated on an empty table
        ' and raise an error.
        If DsRst.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(DsRst.Tables(0).Rows(0).Item("Description").ToString) Then
            GetInstrumentDescription = (DsRst.Tables(0).Rows(0).Item("Description").ToString)
        Else
            GetInstrumentDescription = ""
        End If


        Exit Property
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Property

        End Get
    End Property
    ReadOnly Property GetInterFaceCode(ByVal lclInstrumentType As String) As String
        Get

        On Error GoTo SrvErr
        Dim Szsql As String = ""
        ' A blank instrument type returns Nothing without querying. Otherwise the result is the
        ' first row's interface code, or "" when no row exists.
        If Trim(lclInstrumentType) = "" Then
            Exit Property
        End If

        Szsql = "Select interfacecode from InstrumentType where InstrumentType = '" & Replace(lclInstrumentType, "'", "''") & "'"
        DsRst = ModCommon.DataSetReturn(Szsql)
        If DsRst.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(DsRst.Tables(0).Rows(0).Item("InterfaceCode").ToString) Then
                GetInterFaceCode = DsRst.Tables(0).Rows(0).Item("InterfaceCode").ToString
            Else
                GetInterFaceCode = ""
            End If
        Else
            GetInterFaceCode = ""
        End If

        Exit Property
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Property

        End Get
    End Property

    ''' <summary>
    ''' Mode "V" lists parts that already have at least one QapProcess row. Any other value,
    ''' including "", lists parts with none. The rows are ordered by part number.
    ''' </summary>
    Function PopulatePart(ByRef lclmode As String) As DataSet

        On Error GoTo SrvErr
        Dim Rs1 As New DataSet
        Dim Szsql As String
        Dim Rs As DataSet

        If lclmode = "V" Then
            Szsql = "Select PartNo,partname from Part where partno  in (select partno from QapProcess) order by partno"
        Else
            Szsql = "Select PartNo,partname from Part where partno  Not In (select partno from QapProcess) order by partno"
        End If
        Rs1 = ModCommon.DataSetReturn(Szsql)
        ' Return exits here, so the error block below runs only after a failure. In that case the
        ' function returns Nothing.
        Return Rs1

SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Function

    End Function

    ''' <summary>
    ''' The query runs only in mode "V", and any other mode returns Nothing. The reader is returned
    ''' open, and closing it is left to the caller.
    ''' </summary>
    Function PopulateProcess(ByVal vpartno As String, ByVal lclmode As String) As Odbc.OdbcDataReader

        On Error GoTo SrvErr

        Dim Szsql As String
        Dim Rs1 As Odbc.OdbcDataReader = Nothing


        ' Setting the result to Nothing first gives the same value for non-"V" modes and for
        ' failures.
        PopulateProcess = Rs1

        If lclmode = "V" Then
            ' Joins qapprocess to process to add each process description, and orders the rows by
            ' sequence number. A process code with no process row drops out of the result.
            Szsql = "Select qapprocess.QapProcessSeqno," & _
                    "qapprocess.Processcode," & _
                    "qapprocess.FinalInspectionprocessind," & _
                    " process.Processdescription,qapprocess.Preparedby,qapprocess.releasedby ," & _
                        "qapprocess.partno " & _
                    "from qapprocess,process " & _
                    " where qapprocess.processcode = process.processcode " & _
                    " and qapprocess.partno = '" & Replace(vpartno, "'", "''") & "'" & _
                    " order by qapprocess.QapProcessSeqno"
            Rs1 = ModCommon.ExecuteReaderSelect(Szsql)
            PopulateProcess = Rs1


        End If

        Exit Function
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Function

    End Function

    ''' <summary>
    ''' Returns the parameters recorded for one part and process, in sequence order, with
    ''' descriptions from partparameter and unit descriptions from unitofmeasurement. Because these
    ''' are inner joins, a row whose parameter or unit code has no match is left out.
    ''' </summary>
    Function PopulatePartPara(ByVal vPartCode As String, ByVal vProcessCode As String, ByVal lclmode As String) As Odbc.OdbcDataReader

        On Error GoTo SrvErr

        Dim Szsql As String
        Dim Rs1 As Odbc.OdbcDataReader = Nothing

        PopulatePartPara = Rs1
        If lclmode = "V" Then
            Szsql = "Select qappartparameter.partparaseqno," & _
                        "qappartparameter.partparacode," & _
                        " partparameter.partparadescription as partparadescription," & _
                        " qappartparameter.uomcode,unitofmeasurement.uomdescription as uomdescription," & _
                        " qappartparameter.partparatype,qappartparameter.criticalind " & _
                    " from qappartparameter,partparameter,unitofmeasurement" & _
                    " where partno = '" & Replace(vPartCode, "'", "''") & "'" & _
                    " and qappartparameter.processcode = '" & Replace(vProcessCode & "", "'", "''") & "'" & _
                    " and partparameter.partparacode = qappartparameter.partparacode " & _
                    " and unitofmeasurement.uomcode = qappartparameter.uomcode " & _
                    " order by qappartparameter.partparaseqno"

            Rs1 = ModCommon.ExecuteReaderSelect(Szsql)
            PopulatePartPara = Rs1

        End If

        Exit Function
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Function

    End Function

    ''' <summary>
    ''' Clears the combo first, so repeated calls do not duplicate entries. It then adds every part
    ''' number in order. When the Part table is empty, the combo is left empty.
    ''' </summary>
    Sub PopulatePartCombo(ByRef cboPartNo As System.Windows.Forms.ComboBox, Optional ByRef lclmode As String = "")

        Dim Szsql As String
        Dim i As Integer = 0
        On Error GoTo SrvErr
        cboPartNo.Items.Clear()

        Szsql = "Select PartNo,partname from Part order by partno"

        DsRst = ModCommon.DataSetReturn(Szsql)

        If DsRst.Tables(0).Rows.Count > 0 Then
            For i = 0 To DsRst.Tables(0).Rows.Count - 1
                cboPartNo.Items.Add((DsRst.Tables(0).Rows(i).Item("PartNo").ToString))
            Next
        Else

            Exit Sub
        End If
        Exit Sub
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub

    End Sub
    ''' <summary>
    ''' Lists only processes not yet linked to this part in QapProcess. After a process is added and
    ''' the list is refilled, that process disappears from the choices.
    ''' </summary>
    Sub PopulateProcessList(ByRef cboProcess As System.Windows.Forms.ComboBox, ByVal vPartCode As String)

        Dim Szsql As String = ""
        Dim i As Integer = 0
        On Error GoTo SrvErr
        cboProcess.Items.Clear()

        Szsql = "Select distinct process.PROCESSCODE,process.processdescription from process " & _
                "where  process.pROCESSCODE  NOT IN (select QapProcess.PROCESSCODE from QapProcess " & _
                "WHERE QapProcess.PARTNO =  '" & Replace(vPartCode, "'", "''") & "')"


        DsRst = ModCommon.DataSetReturn(Szsql)

        If DsRst.Tables(0).Rows.Count > 0 Then
            For i = 0 To DsRst.Tables(0).Rows.Count - 1
                ' Only the code is added, and the descriptions fetched with it are not placed in
                ' the combo.
                cboProcess.Items.Add((DsRst.Tables(0).Rows(i).Item("ProcessCode").ToString))
            Next
        Else

            Exit Sub
        End If
        Exit Sub
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub

    End Sub
    ''' <summary>
    ''' Offers only parameter codes not yet recorded for this part and process pair, sorted by code.
    ''' A code already used under a different process for the same part is still offered.
    ''' </summary>
    Sub PopulateParameterList(ByRef cboParameter As System.Windows.Forms.ComboBox, ByRef lclPartNum As String, ByRef lclprocesscode As String)

        Dim Szsql As String = ""
        Dim i As Integer = 0
        On Error GoTo SrvErr
        cboParameter.Items.Clear()

        ' The subquery filters on both process and part. Without the part condition, a parameter
        ' used for any part would be hidden.
        Szsql = "Select Partparameter.partparacode,partparameter.partparadescription from Partparameter where " & _
                "  Partparameter.partparacode NOT IN (select QapPartparameter.partparacode from QapPartparameter " & _
                "WHERE QapPartparameter.processcode = '" & Replace(lclprocesscode, "'", "''") & "' and QapPartparameter.partno = '" & Replace(lclPartNum, "'", "''") & "') " & _
                "order by Partparameter.partparacode"


        DsRst = ModCommon.DataSetReturn(Szsql)

        If DsRst.Tables(0).Rows.Count > 0 Then
            For i = 0 To DsRst.Tables(0).Rows.Count - 1
                cboParameter.Items.Add((DsRst.Tables(0).Rows(i).Item("PartParaCode").ToString))
            Next
        Else

            Exit Sub
        End If
        Exit Sub
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Fills the combo with unit codes. DISTINCT applies to the code and description pair, and
    ''' there is no ORDER BY, so the database decides the order.
    ''' </summary>
    Sub PopulateUOMList(ByRef cboUOM As System.Windows.Forms.ComboBox)

        Dim Szsql As String = ""
        Dim i As Integer = 0
        On Error GoTo SrvErr
        cboUOM.Items.Clear()

        Szsql = "Select distinct uomcode,uomdescription from unitofmeasurement  "

        DsRst = ModCommon.DataSetReturn(Szsql)

        If DsRst.Tables(0).Rows.Count > 0 Then
            For i = 0 To DsRst.Tables(0).Rows.Count - 1
                cboUOM.Items.Add((DsRst.Tables(0).Rows(i).Item("UomCode").ToString))
            Next
        Else

            Exit Sub
        End If
        Exit Sub
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Fills the combo with every instrument number, in no guaranteed order. Descriptions are
    ''' looked up separately through GetInstrumentDescription.
    ''' </summary>
    Sub PopulateInstrument(ByRef cboInstrumentNo As System.Windows.Forms.ComboBox)

        Dim Szsql As String = ""
        Dim i As Integer = 0
        On Error GoTo SrvErr
        cboInstrumentNo.Items.Clear()

        Szsql = "Select instrumentno,description from Instrument"

        DsRst = ModCommon.DataSetReturn(Szsql)

        If DsRst.Tables(0).Rows.Count > 0 Then
            For i = 0 To DsRst.Tables(0).Rows.Count - 1
                cboInstrumentNo.Items.Add((DsRst.Tables(0).Rows(i).Item("InstrumentNo").ToString))
            Next
        Else

            Exit Sub
        End If
        Exit Sub
SrvErr:
        ModCommon.DisplayError(Err.Number, Err.Description, "", "")
        Exit Sub

    End Sub
End Class
