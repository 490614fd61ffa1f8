Option Strict Off
Option Explicit On
Imports System.Data.Odbc
Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mirabex trend (g_MirabexTrend) on a parameter's last readings (Arr_ReadingList, newest
    ''' last, "reading|date|time|sampleNo" each). Returns "0" for no signal, otherwise the newest
    ''' entry with the signal appended: 2 when the newest reading is outside the control limits,
    ''' 5 when the last MirabexTrendPoint readings all lie on one side of the centre line.
    ''' </summary>
    Private Function RaiseMirabexTrend(ByVal JobInd As Integer, ByVal ParaInd As Integer) As String
        Dim d_lclReadings() As Double = MirabexReadings(JobInd, ParaInd)
        Dim d_lclCentre As Double
        Dim i_lclAbove As Integer
        Dim i_lclBelow As Integer
        Dim i As Integer
        RaiseMirabexTrend = "0"
        If d_lclReadings.Length = 0 Then Exit Function
        With j_lclJobs(JobInd).JobPrameters(ParaInd)
            If .d_UCLx = .d_LCLx Then Exit Function
            If d_lclReadings(UBound(d_lclReadings)) > .d_UCLx Or d_lclReadings(UBound(d_lclReadings)) < .d_LCLx Then
                Return .Arr_ReadingList(.Arr_ReadingList.Count - 1) & "|2"
            End If
            If d_lclReadings.Length < MirabexTrendPoint Then Exit Function
            d_lclCentre = (.d_UCLx + .d_LCLx) / 2
            For i = d_lclReadings.Length - MirabexTrendPoint To UBound(d_lclReadings)
                If d_lclReadings(i) > d_lclCentre Then i_lclAbove += 1
                If d_lclReadings(i) < d_lclCentre Then i_lclBelow += 1
            Next
            If i_lclAbove = MirabexTrendPoint Or i_lclBelow = MirabexTrendPoint Then
                Return .Arr_ReadingList(.Arr_ReadingList.Count - 1) & "|5"
            End If
        End With
    End Function

    ''' <summary>True when each of the last MirabexTrendPoint readings is above the one before.</summary>
    Private Function IncreasingMirabexTrend(ByVal JobInd As Integer, ByVal ParaInd As Integer) As Boolean
        Return MirabexRun(MirabexReadings(JobInd, ParaInd), 1)
    End Function

    ''' <summary>True when each of the last MirabexTrendPoint readings is below the one before.</summary>
    Private Function DecreasingMirabexTrend(ByVal JobInd As Integer, ByVal ParaInd As Integer) As Boolean
        Return MirabexRun(MirabexReadings(JobInd, ParaInd), -1)
    End Function

    Private Function MirabexRun(ByVal d_Readings() As Double, ByVal i_Direction As Integer) As Boolean
        Dim i As Integer
        If d_Readings.Length < MirabexTrendPoint Then Return False
        For i = d_Readings.Length - MirabexTrendPoint + 1 To UBound(d_Readings)
            If Math.Sign(d_Readings(i) - d_Readings(i - 1)) <> i_Direction Then Return False
        Next
        Return True
    End Function

    Private Function MirabexReadings(ByVal JobInd As Integer, ByVal ParaInd As Integer) As Double()
        Dim l_lclList As ArrayList = j_lclJobs(JobInd).JobPrameters(ParaInd).Arr_ReadingList
        Dim d_lclReadings(l_lclList.Count - 1) As Double
        Dim i As Integer
        For i = 0 To l_lclList.Count - 1
            d_lclReadings(i) = Val(Split(l_lclList(i), "|")(0))
        Next
        Return d_lclReadings
    End Function

    ''' <summary>Writes a Mirabex trend signal of a job's parameter as a corrective action.</summary>
    Private Sub TrendForMirabex(ByVal JobInd As Integer, ByVal ParaInd As Integer, ByVal i_SignalNo As Integer, ByVal l_SampleNo As Object, ByVal s_JobStartDate As String, ByVal s_JobStartTime As String, ByVal s_WorkOrderDate As String, ByVal s_PartCode As String, ByVal s_WorkOrderNo As String, ByVal s_ProcessCode As String, ByVal s_ReadingDate As String, ByVal s_ReadingTime As String, ByVal s_MachineNo As String, ByVal s_StationNo As String, ByVal s_BatchNo As Object, ByVal i_Levels As Integer, ByVal s_Manned As String)
        Dim c_lclInsert As New OdbcCommand("Insert into CorrectiveAction(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", Cnn)
        Dim o_lclValue As Object
        For Each o_lclValue In New Object() {s_WorkOrderNo, CDate(s_JobStartDate), s_StationNo, CDate(s_WorkOrderDate), s_PartCode, s_ProcessCode, j_lclJobs(JobInd).l_JobSerialNumber, CStr(s_BatchNo), s_MachineNo, j_lclJobs(JobInd).JobPrameters(ParaInd).s_Code, s_JobStartTime, i_Levels, i_SignalNo, Val(l_SampleNo), CDate(s_ReadingDate), s_ReadingTime, s_Manned}
            c_lclInsert.Parameters.AddWithValue("", o_lclValue)
        Next
        c_lclInsert.ExecuteNonQuery()
    End Sub
End Class
