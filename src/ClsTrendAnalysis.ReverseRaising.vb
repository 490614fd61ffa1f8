' Counts how many of the most recent sample rows in a row form an unbroken run on one side of a
' centre line. Each function walks the first table of DsSamplesFormLoad backwards from its last
' row and stops at the first row that fails the test, after Nos rows, or when the rows run out.
' Two functions compare XBar with d_lclCenterMean, and two compare SampleRange with
' d_lclCenterRange. Errors go to DisplayError, and the function then returns 0.
Option Strict Off
Option Explicit On

Partial Friend Class ClsTrendAnalysis

    Public Function ReverseRaisingOfGreaterThMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Err.Clear()
        On Error GoTo ErrLabel
        Err.Clear()
        On Error GoTo ErrLabel
        Dim mainCntr As Short
        Dim numSampleCntr As Integer
        Dim retVal As Short

        retVal = 0
        mainCntr = 0
        numSampleCntr = 0

        ' With fewer than two rows the result is 0, even when a single row would pass the test.
        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then

            numSampleCntr = DsSamplesFormLoad.Tables(0).Rows.Count - 1

            ' Example: XBar values 5, 7, 8, 9 with a centre of 6 and Nos 5. Rows 9, 8 and 7 count,
            ' row 5 ends the run, and the function returns 3.
            For mainCntr = Nos To 1 Step -1
                ' Stops the walk when Nos is larger than the number of rows, so no negative row
                ' index is read.
                If numSampleCntr < 0 Then
                    Exit For
                End If

                ' The comparison is strict, so a value equal to the centre ends the run. Item
                ' returns Object, so this comparison is late-bound under Option Strict Off.
                If DsSamplesFormLoad.Tables(0).Rows(numSampleCntr).Item("XBar") > d_lclCenterMean Then
                    retVal = retVal + 1
                    numSampleCntr = numSampleCntr - 1
                Else
                    Exit For
                End If
            Next

            ' The result is assigned only after the loop. If an error jumps to ErrLabel first, the
            ' Short result keeps its default of 0.
            ReverseRaisingOfGreaterThMean = retVal
        Else
            retVal = 0
            ReverseRaisingOfGreaterThMean = retVal
        End If

        Exit Function

    ErrLabel:
        ' Reports the error without rethrowing it. The caller receives 0, which looks the same as
        ' an empty run.
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    Public Function ReverseRaisingOfLessThMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Err.Clear()
        On Error GoTo ErrLabel
        Err.Clear()
        On Error GoTo ErrLabel
        Dim mainCntr As Short
        Dim numSampleCntr As Integer
        Dim retVal As Short

        retVal = 0
        mainCntr = 0
        numSampleCntr = 0

        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then

            numSampleCntr = DsSamplesFormLoad.Tables(0).Rows.Count - 1

            For mainCntr = Nos To 1 Step -1
                If numSampleCntr < 0 Then
                    Exit For
                End If

                ' Mirrors the greater-than test with the run below the mean centre line, and equal
                ' values again end the run.
                If DsSamplesFormLoad.Tables(0).Rows(numSampleCntr).Item("XBar") < d_lclCenterMean Then
                    retVal = retVal + 1
                    numSampleCntr = numSampleCntr - 1
                Else
                    Exit For
                End If
            Next

            ReverseRaisingOfLessThMean = retVal
        Else
            retVal = 0
            ReverseRaisingOfLessThMean = retVal
        End If
        Exit Function

    ErrLabel:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    Public Function ReverseRaisingOfGreaterThRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Err.Clear()
        On Error GoTo ErrLabel
        Err.Clear()
        On Error GoTo ErrLabel
        Dim mainCntr As Short
        Dim numSampleCntr As Integer
        Dim retVal As Short

        retVal = 0
        mainCntr = 0
        numSampleCntr = 0

        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then

            numSampleCntr = DsSamplesFormLoad.Tables(0).Rows.Count - 1

            For mainCntr = Nos To 1 Step -1
                If numSampleCntr < 0 Then
                    Exit For
                End If

                ' Same backward walk as the XBar versions, but it tests SampleRange against the
                ' range centre line.
                If DsSamplesFormLoad.Tables(0).Rows(numSampleCntr).Item("SampleRange") > d_lclCenterRange Then
                    retVal = retVal + 1
                    numSampleCntr = numSampleCntr - 1
                Else
                    Exit For
                End If
            Next

            ReverseRaisingOfGreaterThRange = retVal
        Else
            retVal = 0
            ReverseRaisingOfGreaterThRange = retVal
        End If
        Exit Function

    ErrLabel:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    Public Function ReverseRaisingOfLessThRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
        Err.Clear()
        On Error GoTo ErrLabel
        Dim mainCntr As Short
        Dim numSampleCntr As Integer
        Dim retVal As Short

        retVal = 0
        mainCntr = 0
        numSampleCntr = 0

        If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then

            numSampleCntr = DsSamplesFormLoad.Tables(0).Rows.Count - 1

            For mainCntr = Nos To 1 Step -1
                If numSampleCntr < 0 Then
                    Exit For
                End If

                ' Counts the trailing rows whose SampleRange is strictly below d_lclCenterRange.
                If DsSamplesFormLoad.Tables(0).Rows(numSampleCntr).Item("SampleRange") < d_lclCenterRange Then
                    retVal = retVal + 1
                    numSampleCntr = numSampleCntr - 1
                Else
                    Exit For
                End If
            Next

            ReverseRaisingOfLessThRange = retVal
        Else
            retVal = 0
            ReverseRaisingOfLessThRange = retVal
        End If
        Exit Function

    ErrLabel:
        DisplayError(Err.Number, Err.Description, "", "")
    End Function

    Private Sub Class_Terminate_Renamed()
        Err.Clear()
        On Error GoTo ErrLabel
        ' Disposes the instance. Any failure is passed to DisplayError and is not raised further.
        Dispose()
        Exit Sub

    ErrLabel:
        DisplayError(Err.Number, Err.Description, "", "")
    End Sub
End Class
