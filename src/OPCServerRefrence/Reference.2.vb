' Defines the callback delegates, XML-serializable enumerations and completion-argument classes
' that report the outcome of asynchronous OPC XML-DA service calls. Each completion class keeps
' the untyped object array it is built with and exposes typed, read-only views over fixed
' positions in it. The slot order inside that array is therefore the contract between whoever
' builds the arguments and whoever reads them. Every typed getter first asks the base
' AsyncCompletedEventArgs to throw if the call failed or was cancelled, and only then casts its
' slot. The enumerations have no explicit values or XmlEnum names, so XmlSerializer writes them by
' member name and renaming a member changes what goes over the wire.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace OPCServerRefrence
    
    ''' <summary>
    ''' Handler signature for a finished GetStatus call: a subscriber receives the sender and a
    ''' GetStatusCompletedEventArgs, and the type of e fixes which typed results it can read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub GetStatusCompletedEventHandler(ByVal sender As Object, ByVal e As GetStatusCompletedEventArgs)
    
    ''' <summary>
    ''' Write completion handler; WriteCompletedEventArgs below uses the same three-slot layout as
    ''' the read arguments: reply header, item list and errors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub WriteCompletedEventHandler(ByVal sender As Object, ByVal e As WriteCompletedEventArgs)
    
    ''' <summary>
    ''' Read completion handler, taking the ReadCompletedEventArgs declared below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub ReadCompletedEventHandler(ByVal sender As Object, ByVal e As ReadCompletedEventArgs)
    
    ''' <summary>
    ''' Subscribe completion handler; its arguments add the server subscription handle as a fourth
    ''' slot after the errors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub SubscribeCompletedEventHandler(ByVal sender As Object, ByVal e As SubscribeCompletedEventArgs)
    
    ''' <summary>
    ''' Polled-refresh completion handler; its arguments hold five slots, ending with the
    ''' data-buffer overflow flag.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub SubscriptionPolledRefreshCompletedEventHandler(ByVal sender As Object, ByVal e As SubscriptionPolledRefreshCompletedEventArgs)
    
    ''' <summary>
    ''' Cancel completion handler; its arguments carry only the client request handle and no reply
    ''' header.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub SubscriptionCancelCompletedEventHandler(ByVal sender As Object, ByVal e As SubscriptionCancelCompletedEventArgs)
    
    ''' <summary>
    ''' Browse completion handler; its arguments carry paging data, ContinuationPoint and
    ''' MoreElements, alongside the browsed elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub BrowseCompletedEventHandler(ByVal sender As Object, ByVal e As BrowseCompletedEventArgs)
    
    ''' <summary>
    ''' Property-query completion handler, taking GetPropertiesCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>  _
    Public Delegate Sub GetPropertiesCompletedEventHandler(ByVal sender As Object, ByVal e As GetPropertiesCompletedEventArgs)
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408")>  _
    Public Enum qualityBits
        
        '''<remarks/>
        bad
        
        '''<remarks/>
        badConfigurationError
        
        '''<remarks/>
        badNotConnected
        
        '''<remarks/>
        badDeviceFailure
        
        '''<remarks/>
        badSensorFailure
        
        '''<remarks/>
        badLastKnownValue
        
        '''<remarks/>
        badCommFailure
        
        '''<remarks/>
        badOutOfService
        
        '''<remarks/>
        badWaitingForInitialData
        
        '''<remarks/>
        uncertain
        
        '''<remarks/>
        uncertainLastUsableValue
        
        '''<remarks/>
        uncertainSensorNotAccurate
        
        '''<remarks/>
        uncertainEUExceeded
        
        '''<remarks/>
        uncertainSubNormal
        
        '''<remarks/>
        good
        
        '''<remarks/>
        goodLocalOverride
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408")>  _
    Public Enum limitBits
        
        '''<remarks/>
        none
        
        '''<remarks/>
        low
        
        '''<remarks/>
        high
        
        '''<remarks/>
        constant
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408")>  _
    Public Enum interfaceVersion
        
        '''<remarks/>
        XML_DA_Version_1_0
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408")>  _
    Public Enum browseFilter
        
        '''<remarks/>
        all
        
        '''<remarks/>
        branch
        
        '''<remarks/>
        item
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408")>  _
    Public Enum serverState
        
        '''<remarks/>
        running
        
        '''<remarks/>
        failed
        
        '''<remarks/>
        noConfig
        
        '''<remarks/>
        suspended
        
        '''<remarks/>
        test
        
        '''<remarks/>
        commFault
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ReadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Untyped outcome of the read in fixed order: slot 0 is the ReplyBase header, slot 1 the
        ''' ReplyItemList and slot 2 the OPCError array. The array reference is stored as passed, so
        ''' later changes to its elements by the creator show through these properties.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend limits construction to this assembly; exception, cancelled and userState go to
        ''' the base class, which exposes them as Error, Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ReplyBase
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, so a failed read never yields a
                ' half-filled result.
                Me.RaiseExceptionIfNecessary
                ' A slot of the wrong type raises InvalidCastException, and an array shorter than
                ' the slot index raises IndexOutOfRangeException; a Nothing slot comes back as
                ' Nothing.
                Return CType(Me.results(0),ReplyBase)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property RItemList() As ReplyItemList
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),ReplyItemList)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Errors() As OPCError()
            Get
                Me.RaiseExceptionIfNecessary
                ' An empty or Nothing error array is passed through unchanged, so callers
                ' distinguish "no errors" from "no error list" themselves.
                Return CType(Me.results(2),OPCError())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class WriteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same three-slot layout as the read arguments: header at 0, ReplyItemList at 1, OPCError
        ''' array at 2.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ReplyBase
            Get
                ' Same guard as the read result: failure or cancellation surfaces here as an
                ' exception before any slot is touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReplyBase)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property RItemList() As ReplyItemList
            Get
                Me.RaiseExceptionIfNecessary
                ' The write reply uses the same ReplyItemList type as the read reply, so code that
                ' walks read items can walk these too.
                Return CType(Me.results(1),ReplyItemList)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Errors() As OPCError()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),OPCError())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SubscribeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Four slots: 0 the header, 1 the SubscribeReplyItemList, 2 the OPCError array, 3 the
        ''' server subscription handle string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ReplyBase
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReplyBase)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property RItemList() As SubscribeReplyItemList
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),SubscribeReplyItemList)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Errors() As OPCError()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),OPCError())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ServerSubHandle() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 3 is the last one; a results array with only three entries makes this
                ' getter alone throw IndexOutOfRangeException while the other three still work.
                Return CType(Me.results(3),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SubscriptionPolledRefreshCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Five slots in this order: header, InvalidServerSubHandles string array,
        ''' SubscribePolledRefreshReplyItemList array, OPCError array and DataBufferOverflow flag.
        ''' The handle list comes before the items here, unlike the subscribe layout, so shared
        ''' index code would read the wrong slot.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ReplyBase
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReplyBase)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property InvalidServerSubHandles() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Read from slot 1 even though the property is declared second; the getter's
                ' index, not the property order, decides which value comes back.
                Return CType(Me.results(1),String())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property RItemList() As SubscribePolledRefreshReplyItemList()
            Get
                Me.RaiseExceptionIfNecessary
                ' Unlike the read and subscribe arguments, RItemList here is an array of item
                ' lists rather than a single list.
                Return CType(Me.results(2),SubscribePolledRefreshReplyItemList())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Errors() As OPCError()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(3),OPCError())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property DataBufferOverflow() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Converting a Nothing slot to Boolean yields False, so a missing flag reads the
                ' same as "no overflow".
                Return CType(Me.results(4),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SubscriptionCancelCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' A single slot, 0, holding the client request handle string; cancellation has no
        ''' ReplyBase header.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property ClientRequestHandle() As String
            Get
                ' Even this lone handle is withheld when the call errored or was cancelled; only
                ' the base class's Error, Cancelled and UserState stay readable then.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BrowseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Five slots: header at 0, continuation point string at 1, BrowseElement array at 2,
        ''' OPCError array at 3, MoreElements flag at 4.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ReplyBase
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReplyBase)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property ContinuationPoint() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Browse paging state sits in slots 1 and 4. Both the browse and polled-refresh
                ' arrays have five entries but different meanings per slot, so index changes must
                ' follow each class's own order.
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Elements() As BrowseElement()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),BrowseElement())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Errors() As OPCError()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(3),OPCError())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property MoreElements() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' As with DataBufferOverflow, a Nothing slot converts to False, which reads as "no
                ' more elements".
                Return CType(Me.results(4),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPropertiesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Three slots: header at 0, PropertyReplyList array at 1, OPCError array at 2.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ReplyBase
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReplyBase)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property PropertyLists() As PropertyReplyList()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the stored array itself rather than a copy, so edits made through it are
                ' visible to any later reader of this same argument object.
                Return CType(Me.results(1),PropertyReplyList())
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Errors() As OPCError()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),OPCError())
            End Get
        End Property
    End Class
End Namespace
