' Each of the four saving routines copies one pair of run counts from class fields into a
' TrendForXBar row keyed by eleven columns: work order, job start date, station, work order date,
' part, process, job serial, batch, machine, parameter code and job start time. Each selects on
' that key first. If a row exists, it updates only its own two count columns; if not, it inserts
' the key plus those two counts, so the routines can fill the same row in any order. A write
' happens only when s_lclActiveForm is empty, and any runtime error is passed to DisplayError
' instead of reaching the caller.
Option Strict Off
Option Explicit On
Partial Friend Class ClsTrendAnalysis

    'Saving data into TrendForXBar table of UP/DOWN of Mean Runs
    Function TrendUpDownMeanRuns()
        Err.Clear()
        ' From here any error in building the SQL, running the select or executing the write jumps
        ' to ERR_Renamed, which reports it and ends the function without raising it further.
        On Error GoTo ERR_Renamed
        Dim CheckingData As String
        ' The function returns Nothing on every path, so callers cannot tell from its result
        ' whether anything was saved.
        TrendUpDownMeanRuns = Nothing
        CheckingData = ""

        Dim FormOpenedStatus As Boolean
        Dim i_lclFormCount As Integer

        FormOpenedStatus = False
        i_lclFormCount = 0

        ' The flag becomes True only when s_lclActiveForm is empty; the loop below only ever
        ' assigns False, so when a form name is set the flag stays False whether or not that form
        ' is open, and nothing is saved.
        If s_lclActiveForm <> "" Then
            For i_lclFormCount = 0 To My.Application.OpenForms.Count - 1
                If My.Application.OpenForms.Item(i_lclFormCount).Name = s_lclActiveForm Then
                    FormOpenedStatus = False
                End If
            Next
        Else
            FormOpenedStatus = True
        End If

        If FormOpenedStatus = True Then
            ' The select is kept in the class field s_lclUpMeanRuns. StationNo comes from
            ' gblLocalHostName, so each host keeps its own row for the same job. Text key values
            ' pass through SqlQuote and dates through ChangeDateFormat, and the job serial is
            ' written unquoted.
            s_lclUpMeanRuns = "Select *  from TrendForXBar where  WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime =  '" & SqlQuote(s_lclJobStartTime) & "'"
            DsUpMeanRuns = DataSetReturn(s_lclUpMeanRuns)

            ' One or more matching rows leads to an UPDATE whose WHERE repeats the same
            ' eleven-column key, so every matching row gets the new counts. Only zero rows leads
            ' to the INSERT.
            If DsUpMeanRuns.Tables(0).Rows.Count > 0 Then
                ' Only UpMeanRuns and DownMeanRuns change here, which leaves the range and
                ' greater/less counts written by the sibling routines untouched.
                CheckingData = "Update TrendForXBar SET UpMeanRuns =" & Trim(CStr(i_lclTrendsRuns)) & ",DownMeanRuns =" & Trim(CStr(i_lclTrendsRunsDown)) & " Where WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime = '" & SqlQuote(s_lclJobStartTime) & "'"
            Else
                ' The insert sets just the key and the two mean-run counts. For example,
                ' i_lclTrendsRuns = 3 and i_lclTrendsRunsDown = 1 make the statement end in
                ' ",3,1)", and the remaining count columns are left for the other routines to fill
                ' later.
                CheckingData = "Insert into TrendForXBar (WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,UpMeanRuns,DownMeanRuns) values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "', '" & SqlQuote(Trim(s_lclProcessCode)) & "'," & Trim(CStr(l_lclJobSrNo)) & ",'" & SqlQuote(Trim(s_lclBatchNo)) & "','" & SqlQuote(Trim(s_lclMachineNo)) & "', '" & SqlQuote(Trim(s_lclPartParaCode)) & "','" & SqlQuote(Trim(s_lclJobStartTime)) & "'," & Trim(CStr(i_lclTrendsRuns)) & "," & CStr(i_lclTrendsRunsDown) & ")"
            End If
            ' Whichever statement was built above goes through the same call, and it runs only
            ' when the flag is True.
            Call ExecuteNonQueryForDML(CheckingData)
        End If
        Exit Function

ERR_Renamed:
        ' The error number and description are handed to DisplayError with two empty strings, and
        ' the function then ends returning Nothing.
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

    'Saving data into TrendForXBar table of UPDOWN of Range Runs
    Function TrendUpDownRangeRuns()
        Err.Clear()
        On Error GoTo ERR_Renamed
        ' In VB.NET a single As clause types both variables here as String. Inserting holds the
        ' write statement and CheckingData holds the lookup.
        Dim Inserting, CheckingData As String
        TrendUpDownRangeRuns = Nothing
        Inserting = ""
        CheckingData = ""

        Dim FormOpenedStatus As Boolean
        Dim i_lclFormCount As Integer

        FormOpenedStatus = False
        i_lclFormCount = 0

        ' The gate works as in TrendUpDownMeanRuns: only an empty s_lclActiveForm lets the save
        ' below run.
        If s_lclActiveForm <> "" Then
            For i_lclFormCount = 0 To My.Application.OpenForms.Count - 1
                If My.Application.OpenForms.Item(i_lclFormCount).Name = s_lclActiveForm Then
                    FormOpenedStatus = False
                End If
            Next
        Else
            FormOpenedStatus = True
        End If


        If FormOpenedStatus = True Then
            ' The lookup uses the same eleven-column key as the other routines, so all four
            ' routines read and write one shared row per job, parameter and host.
            CheckingData = "Select *  from TrendForXBar where  WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & "' and JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime = '" & SqlQuote(s_lclJobStartTime) & "'"
            DsUpRangeRuns = DataSetReturn(CheckingData)
            ' Any existing row is updated in place; the insert below runs only when the lookup
            ' returns zero rows.
            If DsUpRangeRuns.Tables(0).Rows.Count > 0 Then
                ' Only UpRangeRuns and DownRangeRuns are set, taken from i_lclTrendsRunsRange and
                ' i_lclTrendsDownRange.
                Inserting = "Update TrendForXBar SET UpRangeRuns =" & Trim(CStr(i_lclTrendsRunsRange)) & ",DownRangeRuns =" & Trim(CStr(i_lclTrendsDownRange)) & " Where WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & "' and  JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime = '" & SqlQuote(s_lclJobStartTime) & "'"
            Else
                ' The new row carries the key and the two range-run counts. The mean and
                ' greater/less counts stay empty until their own routines update this row.
                Inserting = "Insert into TrendForXBar(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,UpRangeRuns,DownRangeRuns) values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "','" & SqlQuote(Trim(s_lclProcessCode)) & "', '" & Trim(CStr(l_lclJobSrNo)) & "','" & SqlQuote(Trim(s_lclBatchNo)) & "','" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "', '" & SqlQuote(Trim(s_lclJobStartTime)) & "'," & Trim(CStr(i_lclTrendsRunsRange)) & "," & CStr(i_lclTrendsDownRange) & ")"
            End If
            ' The update or insert runs here, and an error from it jumps to ERR_Renamed.
            Call ExecuteNonQueryForDML(Inserting)
        End If



        Exit Function

ERR_Renamed:
        ' As in the other routines, a failure is reported and the function returns Nothing.
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Function

    'Saving data into TrendForXBar table of Greater than and less than mean
    Private Sub GreaterLessthanMean()
        Err.Clear()
        ' This routine is a private Sub, so it has no return value; callers inside the class learn
        ' nothing about success or failure.
        On Error GoTo ERR_Renamed
        Dim Inserting, CheckingData As String
        Inserting = ""
        CheckingData = ""
        Dim FormOpenedStatus As Boolean
        Dim i_lclFormCount As Integer

        FormOpenedStatus = False
        i_lclFormCount = 0

        ' Saving depends on an empty s_lclActiveForm; whenever a form name is set, the loop leaves
        ' the flag False.
        If s_lclActiveForm <> "" Then
            For i_lclFormCount = 0 To My.Application.OpenForms.Count - 1
                If My.Application.OpenForms.Item(i_lclFormCount).Name = s_lclActiveForm Then
                    FormOpenedStatus = False
                End If
            Next
        Else
            FormOpenedStatus = True
        End If


        If FormOpenedStatus = True Then
            'Checking the data is present in the TrendForXBar table or not 
            CheckingData = "Select *  from TrendForXBar where  WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & "' and  JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime = '" & SqlQuote(s_lclJobStartTime) & "'"
            ' The lookup DataSet is stored in the class field DsGreaterLessThan, and only its
            ' first table's row count is read.
            DsGreaterLessThan = DataSetReturn(CheckingData)
            ' The row count picks the branch: greater than zero updates, zero inserts.
            If DsGreaterLessThan.Tables(0).Rows.Count > 0 Then
                'Updating the TrendForXBar table
                Inserting = "Update TrendForXBar SET GreaterThanMeanRuns =" & Trim(CStr(i_lclGreaterThanMean)) & ",LessThanMeansRuns =" & Trim(CStr(i_lclLessThanMean)) & " Where WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & "' and  JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime = '" & SqlQuote(s_lclJobStartTime) & "'"
            Else
                'Saving the Data into TrendForXBar table
                Inserting = "Insert into TrendForXBar(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,GreaterThanMeanRuns,LessThanMeansRuns) values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & SqlQuote(Trim(s_lclPartNo)) & "','" & SqlQuote(Trim(s_lclProcessCode)) & "', '" & Trim(CStr(l_lclJobSrNo)) & "','" & SqlQuote(Trim(s_lclBatchNo)) & "','" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(Trim(s_lclPartParaCode)) & "', '" & SqlQuote(Trim(s_lclJobStartTime)) & "'," & Trim(CStr(i_lclGreaterThanMean)) & "," & CStr(i_lclLessThanMean) & ")"
            End If
            ' i_lclGreaterThanMean and i_lclLessThanMean must already hold the counts to store,
            ' because they are read while the statement is built above.
            Call ExecuteNonQueryForDML(Inserting)
        End If
        Exit Sub

ERR_Renamed:
        ' The error goes to DisplayError and the sub ends without rethrowing.
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    'Saving data into TrendForXBar table of Greater than or less than Range
    Private Sub GreaterLessthanRange()
        Err.Clear()
        On Error GoTo ERR_Renamed
        Dim Inserting, CheckingData As String
        Inserting = ""
        CheckingData = ""

        Dim FormOpenedStatus As Boolean
        Dim i_lclFormCount As Integer

        ' i_lclFormCount is not reset here because the For statement below assigns its start
        ' value.
        FormOpenedStatus = False

        ' As in the routines above, only an empty s_lclActiveForm leads to a save.
        If s_lclActiveForm <> "" Then
            For i_lclFormCount = 0 To My.Application.OpenForms.Count - 1
                If My.Application.OpenForms.Item(i_lclFormCount).Name = s_lclActiveForm Then
                    FormOpenedStatus = False
                End If
            Next
        Else
            FormOpenedStatus = True
        End If


        If FormOpenedStatus = True Then
            CheckingData = "Select *  from TrendForXBar where  WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime = '" & SqlQuote(s_lclJobStartTime) & "'"
            ' The result is kept in the class field DsGreaterLessThanRange, and only the row count
            ' of its first table is used.
            DsGreaterLessThanRange = DataSetReturn(CheckingData)
            ' An existing row gets GreaterThanRangeRuns and LessThanRangeRuns updated. With no
            ' row, the insert below creates one holding the key and these two counts.
            If DsGreaterLessThanRange.Tables(0).Rows.Count > 0 Then
                'Updating the TrendForXBar table
                Inserting = "Update TrendForXBar SET GreaterThanRangeRuns =" & Trim(CStr(i_lclGreaterThanRange)) & ",LessThanRangeRuns =" & Trim(CStr(i_lclLessThanRange)) & " Where WorkOrderNo = '" & SqlQuote(s_lclWorkorderNo) & _
                  "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & SqlQuote(s_lclPartNo) & "' and ProcessCode = '" & SqlQuote(s_lclProcessCode) & "' and  JobSerialno = " & Trim(CStr(l_lclJobSrNo)) & " and  BatchNo = '" & SqlQuote(s_lclBatchNo) & "' and MachineNo = '" & SqlQuote(s_lclMachineNo) & "' and PartParaCode = '" & SqlQuote(s_lclPartParaCode) & "' and  JobStartTime = '" & SqlQuote(s_lclJobStartTime) & "'"
            Else
                'Saving the Data into TrendForXBar table
                Inserting = "Insert into TrendForXBar (WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode, JobStartTime,GreaterThanRangeRuns,LessThanRangeRuns) values ('" & SqlQuote(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & " ,'" & SqlQuote(Trim(s_lclPartNo)) & "','" & SqlQuote(Trim(s_lclProcessCode)) & "', '" & Trim(CStr(l_lclJobSrNo)) & "','" & SqlQuote(Trim(s_lclBatchNo)) & "','" & SqlQuote(Trim(s_lclMachineNo)) & "','" & SqlQuote(s_lclPartParaCode) & "', '" & SqlQuote(Trim(s_lclJobStartTime)) & "'," & Trim(CStr(i_lclGreaterThanRange)) & "," & CStr(i_lclLessThanRange) & ")"
            End If
            ' The chosen statement runs once per call; calling again with new counts overwrites
            ' the same two columns through the update branch.
            Call ExecuteNonQueryForDML(Inserting)
        End If
        Exit Sub

ERR_Renamed:
        ' Errors are shown through DisplayError, and the sub then exits.
        Call DisplayError(Err.Number, Err.Description, "", "")
    End Sub

    'Doubles single quotes so a text value stays inside its SQL literal
    Private Shared Function SqlQuote(ByVal value As String) As String
        ' Every apostrophe is doubled so the value cannot end the quoted SQL literal early; for
        ' example Part'7 becomes Part''7, and a value with no apostrophe comes back unchanged.
        Return Replace(value, "'", "''")
    End Function

End Class
