Option Strict Off
Option Explicit On

Imports System.Globalization

Partial Friend Class frmReadingData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' OPC mode (tmrSFrequency_Tick): reads, job by job, one item per parameter of the screen from
    ''' the job's OPC XML-DA server (s_OPCServerUrl, set in AddJobs). The item name is the
    ''' parameter description, which GetParaIndex matches back. Each value read goes to
    ''' ProcessCSVFileData as {parameter, value, time}, so it is saved like every other mode. A job
    ''' whose server fails, and an item the server could not read, are written to the ProcessTime
    ''' log and skipped.
    ''' </summary>
    Private Sub ReadDataFromOPCServer()
        Dim opcService As New OPCServerRefrence.OPC_XML_DA_WrapperService
        Dim itemList As OPCServerRefrence.ReadRequestItemList
        Dim replyList As OPCServerRefrence.ReplyItemList
        Dim s_ReadingData(2) As String
        Dim i_MappedSeq(0) As Short
        Dim i_Job As Short
        Dim i_Para As Short
        Dim s_Value As String
        Dim d_Time As Date

        reqOpt.ReturnItemTime = True
        reqOpt.ReturnItemName = True
        reqOpt.ReturnErrorText = True

        For i_Job = 0 To i_lcljobCount - 1
            Try
                ' JobPrameters has one spare slot at the end (AddJobs), so UBound is the count.
                If UBound(j_lclJobs(i_Job).JobPrameters) < 1 Then Continue For
                itemList = New OPCServerRefrence.ReadRequestItemList
                ReDim itemList.Items(UBound(j_lclJobs(i_Job).JobPrameters) - 1)
                For i_Para = 0 To UBound(itemList.Items)
                    itemList.Items(i_Para) = New OPCServerRefrence.ReadRequestItem
                    itemList.Items(i_Para).ItemName = Trim(j_lclJobs(i_Job).JobPrameters(i_Para).s_ParameterDesc)
                    itemList.Items(i_Para).ClientItemHandle = CStr(i_Para)
                Next i_Para

                queryId = j_lclJobs(i_Job).l_JobSerialNumber & "-" & Now.ToString("yyyyMMddHHmmss")
                reqOpt.ClientRequestHandle = queryId
                opcService.Url = j_lclJobs(i_Job).s_OPCServerUrl
                replyList = Nothing
                errors = Nothing
                opcService.Read(reqOpt, itemList, replyList, errors)
                If replyList Is Nothing OrElse replyList.Items Is Nothing Then Continue For

                For Each opcItem As OPCServerRefrence.ItemValue In replyList.Items
                    If opcItem.Value Is Nothing Then
                        WritrProcessTime(Application.StartupPath.ToString, "ProcessTime", "OPC " & opcService.Url & " " & queryId & " - " & opcItem.ItemName & " - " & If(opcItem.ResultID Is Nothing, "", opcItem.ResultID.Name) & OPCErrorText(opcItem.ResultID))
                        Continue For
                    End If
                    If TypeOf opcItem.Value Is System.Xml.XmlNode() Then
                        s_Value = CType(opcItem.Value, System.Xml.XmlNode())(0).InnerText
                    Else
                        s_Value = Convert.ToString(opcItem.Value, CultureInfo.InvariantCulture)
                    End If
                    ' ItemName comes back because ReturnItemName is set; the request order is the
                    ' fallback through ClientItemHandle.
                    If opcItem.ItemName Is Nothing Then opcItem.ItemName = itemList.Items(CShort(opcItem.ClientItemHandle)).ItemName
                    s_ReadingData(0) = opcItem.ItemName
                    s_ReadingData(1) = s_Value
                    d_Time = If(opcItem.TimestampSpecified, opcItem.Timestamp, Now)
                    If d_Time.Kind = DateTimeKind.Utc Then d_Time = d_Time.ToLocalTime
                    s_ReadingData(2) = d_Time.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                    ProcessCSVFileData(i_Job, 1, "", i_MappedSeq, "", s_ReadingData)
                Next opcItem
            Catch ex As Exception
                WritrProcessTime(Application.StartupPath.ToString, "ProcessTime", "OPC " & j_lclJobs(i_Job).s_OPCServerUrl & " " & queryId & " - " & ex.Message)
            End Try
        Next i_Job
    End Sub

    ''' <summary>
    ''' The text of the reply's OPCError whose ID is the item's ResultID, after " - ", or "".
    ''' </summary>
    Private Function OPCErrorText(ByVal resultId As System.Xml.XmlQualifiedName) As String
        OPCErrorText = ""
        If resultId Is Nothing Or errors Is Nothing Then Exit Function
        For Each opcErr As OPCServerRefrence.OPCError In errors
            If resultId.Equals(opcErr.ID) And opcErr.Text <> "" Then OPCErrorText = " - " & opcErr.Text
        Next opcErr
    End Function
End Class
