Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace OPCServerRefrence
    
    ''' <summary>
    ''' Client of an OPC XML-DA 1.0 server (document/literal SOAP over HTTP), holding only the
    ''' operation the program calls: Read. The Url starts from the setting
    ''' ProRead_OPCServerRefrence_OPC_XML_DA_WrapperService and may be set per job before a call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service", [Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Partial Public Class OPC_XML_DA_WrapperService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = Global.ProRead.My.MySettings.Default.ProRead_OPCServerRefrence_OPC_XML_DA_WrapperService
        End Sub
        
        ''' <summary>
        ''' Sends Options and ItemList in a Read element and returns ReadResult. RItemList holds one
        ''' ItemValue per requested item in request order; an item the server could not read has a
        ''' ResultID and no Value, and its OPCError comes back in Errors (Nothing when none).
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://opcfoundation.org/webservices/XMLDA/1.0/Read", RequestNamespace:="http://opcfoundation.org/webservices/XMLDA/1.0/", ResponseNamespace:="http://opcfoundation.org/webservices/XMLDA/1.0/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Read(ByVal Options As RequestOptions, ByVal ItemList As ReadRequestItemList, <System.Runtime.InteropServices.OutAttribute()> ByRef RItemList As ReplyItemList, <System.Xml.Serialization.XmlElementAttribute("Errors"), System.Runtime.InteropServices.OutAttribute()> ByRef Errors() As OPCError) As <System.Xml.Serialization.XmlElementAttribute("ReadResult")> ReplyBase
            Dim results() As Object = Me.Invoke("Read", New Object() {Options, ItemList})
            RItemList = CType(results(1),ReplyItemList)
            Errors = CType(results(2),OPCError())
            Return CType(results(0),ReplyBase)
        End Function
    End Class
End Namespace
