' Holds the message shapes for an XML service that reads, writes, subscribes to and browses named
' items. There are request lists and their items, reply lists carrying item values, quality and
' errors, browse and property results, and server status, plus the event arguments that return the
' two results of an asynchronous GetStatus call. The data classes hold no logic: each property
' stores and returns one private field, and XmlSerializer maps them to XML in the namespace named
' on each type. XmlAttribute members become attributes, unmarked members become child elements,
' and arrays marked XmlElement become repeated elements with no wrapper. Optional value-type
' settings travel as a value plus an XmlIgnore'd Specified flag that decides whether the value is
' written at all.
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
    ''' Common header for replies: two timestamps, the client request handle, a revised locale and
    ''' the server state, all written as attributes of the reply element. Serializable lets the
    ''' runtime serializers copy the private fields as well. DebuggerStepThrough makes the debugger
    ''' step over these one-line accessors. DesignerCategory("code") keeps the designer from opening
    ''' the class as a component. Each data class below carries the same set of attributes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ReplyBase
        
        ''' <summary>
        ''' RcvTime has no Specified partner and no DefaultValue, so XmlSerializer always writes it.
        ''' A reply whose RcvTime was never set goes out as Date.MinValue, that is
        ''' 0001-01-01T00:00:00, rather than being left out.
        ''' </summary>
        Private rcvTimeField As Date
        
        ''' <summary>
        ''' Same rule as RcvTime: ReplyTime is always emitted, so code building a reply must assign
        ''' it or the minimum date is sent.
        ''' </summary>
        Private replyTimeField As Date
        
        ''' <summary>
        ''' A String attribute. When it is Nothing the attribute is left out of the XML entirely;
        ''' any other value is written as given. This class does not compare it with the handle sent
        ''' in RequestOptions.ClientRequestHandle.
        ''' </summary>
        Private clientRequestHandleField As String
        
        ''' <summary>
        ''' Stored exactly as it arrives in the reply. Nothing in this class checks it against the
        ''' locale asked for in RequestOptions.LocaleID.
        ''' </summary>
        Private revisedLocaleIDField As String
        
        Private serverStateField As serverState
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RcvTime() As Date
            Get
                Return Me.rcvTimeField
            End Get
            Set
                ' Plain assignment with no validation; every setter in these data classes follows
                ' this pattern, so any range or format rule must be enforced by the caller.
                Me.rcvTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ReplyTime() As Date
            Get
                Return Me.replyTimeField
            End Get
            Set
                Me.replyTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ClientRequestHandle() As String
            Get
                Return Me.clientRequestHandleField
            End Get
            Set
                Me.clientRequestHandleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RevisedLocaleID() As String
            Get
                Return Me.revisedLocaleIDField
            End Get
            Set
                Me.revisedLocaleIDField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ServerState() As serverState
            Get
                Return Me.serverStateField
            End Get
            Set
                Me.serverStateField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class PropertyReplyList
        
        ''' <summary>
        ''' XmlElement("Properties") makes each ItemProperty a sibling Properties element directly
        ''' inside the list element, with no array wrapper around them. A Nothing array writes no
        ''' Properties elements.
        ''' </summary>
        Private propertiesField() As ItemProperty
        
        ''' <summary>
        ''' ItemPath and ItemName name the item whose properties follow. The same pair also appears
        ''' on each ItemProperty, and nothing here keeps the two copies in step.
        ''' </summary>
        Private itemPathField As String
        
        Private itemNameField As String
        
        ''' <summary>
        ''' An XmlQualifiedName attribute is written as prefix:name, with XmlSerializer declaring
        ''' the namespace prefix on the element where needed. A Nothing ResultID omits the
        ''' attribute.
        ''' </summary>
        Private resultIDField As System.Xml.XmlQualifiedName
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Properties")>  _
        Public Property Properties() As ItemProperty()
            Get
                Return Me.propertiesField
            End Get
            Set
                ' Keeps the caller's array reference rather than a copy, so later changes to that
                ' array's elements show up in what gets serialized.
                Me.propertiesField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemName() As String
            Get
                Return Me.itemNameField
            End Get
            Set
                Me.itemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ResultID() As System.Xml.XmlQualifiedName
            Get
                Return Me.resultIDField
            End Get
            Set
                Me.resultIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ItemProperty
        
        ''' <summary>
        ''' Declared As Object, so XmlSerializer writes the Value element with an xsi:type naming
        ''' its runtime type and rebuilds that type on reading. A runtime type the serializer cannot
        ''' map makes serialization throw.
        ''' </summary>
        Private valueField As Object
        
        ''' <summary>
        ''' Unlike BrowseElement.Name, which is a plain String, this Name is a qualified name, so
        ''' its namespace travels with it in the attribute.
        ''' </summary>
        Private nameField As System.Xml.XmlQualifiedName
        
        Private descriptionField As String
        
        Private itemPathField As String
        
        Private itemNameField As String
        
        ''' <summary>
        ''' Each ItemProperty carries its own ResultID, separate from the ResultID on the
        ''' PropertyReplyList that contains it; neither is derived from the other here.
        ''' </summary>
        Private resultIDField As System.Xml.XmlQualifiedName
        
        '''<remarks/>
        Public Property Value() As Object
            Get
                Return Me.valueField
            End Get
            Set
                ' Accepts any object without checking that XmlSerializer can handle its type; a
                ' problem only appears when the object is serialized.
                Me.valueField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Name() As System.Xml.XmlQualifiedName
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemName() As String
            Get
                Return Me.itemNameField
            End Get
            Set
                Me.itemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ResultID() As System.Xml.XmlQualifiedName
            Get
                Return Me.resultIDField
            End Get
            Set
                Me.resultIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ItemIdentifier
        
        ''' <summary>
        ''' Just the path-and-name pair that several other types here also hold as separate fields.
        ''' No class in this namespace inherits from ItemIdentifier or holds one.
        ''' </summary>
        Private itemPathField As String
        
        Private itemNameField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemName() As String
            Get
                Return Me.itemNameField
            End Get
            Set
                Me.itemNameField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class BrowseElement
        
        ''' <summary>
        ''' Same flattened layout as PropertyReplyList.Properties: each entry becomes a Properties
        ''' child element of the browse element, and Nothing writes none.
        ''' </summary>
        Private propertiesField() As ItemProperty
        
        ''' <summary>
        ''' A plain String, kept apart from ItemName, so the label shown for an element and the name
        ''' used to address it can differ.
        ''' </summary>
        Private nameField As String
        
        Private itemPathField As String
        
        Private itemNameField As String
        
        ''' <summary>
        ''' IsItem and HasChildren are Booleans with no Specified flag and no DefaultValue, so both
        ''' are always written, False included. For example, IsItem = False and HasChildren = True
        ''' produce IsItem="false" HasChildren="true".
        ''' </summary>
        Private isItemField As Boolean
        
        Private hasChildrenField As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Properties")>  _
        Public Property Properties() As ItemProperty()
            Get
                Return Me.propertiesField
            End Get
            Set
                Me.propertiesField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemName() As String
            Get
                Return Me.itemNameField
            End Get
            Set
                Me.itemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property IsItem() As Boolean
            Get
                Return Me.isItemField
            End Get
            Set
                Me.isItemField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property HasChildren() As Boolean
            Get
                Return Me.hasChildrenField
            End Get
            Set
                Me.hasChildrenField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class SubscribePolledRefreshReplyItemList
        
        ''' <summary>
        ''' Each ItemValue becomes a repeated Items element. A single SubscriptionHandle attribute
        ''' covers the whole group, since ItemValue itself has no field of that kind.
        ''' </summary>
        Private itemsField() As ItemValue
        
        Private subscriptionHandleField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Items")>  _
        Public Property Items() As ItemValue()
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property SubscriptionHandle() As String
            Get
                Return Me.subscriptionHandleField
            End Get
            Set
                Me.subscriptionHandleField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ItemValue
        
        ''' <summary>
        ''' DiagnosticInfo, Value and Quality carry no XmlAttribute, so they become child elements
        ''' of the item. The remaining members of ItemValue are attributes of the item element.
        ''' </summary>
        Private diagnosticInfoField As String
        
        Private valueField As Object
        
        ''' <summary>
        ''' If left Nothing, no Quality element is written. A freshly constructed OPCQuality writes
        ''' an empty Quality element instead, because all three of its attributes start at their
        ''' DefaultValues and are therefore omitted.
        ''' </summary>
        Private qualityField As OPCQuality
        
        Private itemPathField As String
        
        Private itemNameField As String
        
        ''' <summary>
        ''' The same attribute name appears on ReadRequestItem and SubscribeRequestItem. Matching a
        ''' returned ItemValue to the request item it answers is left to the caller.
        ''' </summary>
        Private clientItemHandleField As String
        
        ''' <summary>
        ''' Timestamp is written only while TimestampSpecified is True. For example, setting
        ''' Timestamp to a reading time but leaving the flag at its default False sends no timestamp
        ''' at all.
        ''' </summary>
        Private timestampField As Date
        
        ''' <summary>
        ''' When XmlSerializer reads an item that has a Timestamp attribute, it sets this flag to
        ''' True. A False flag on a received ItemValue therefore means the attribute was absent,
        ''' even though Timestamp then holds Date.MinValue.
        ''' </summary>
        Private timestampFieldSpecified As Boolean
        
        Private resultIDField As System.Xml.XmlQualifiedName
        
        ''' <summary>
        ''' A qualified name kept beside Value. Nothing here checks it against the xsi:type that
        ''' XmlSerializer writes for the Object-typed Value.
        ''' </summary>
        Private valueTypeQualifierField As System.Xml.XmlQualifiedName
        
        '''<remarks/>
        Public Property DiagnosticInfo() As String
            Get
                Return Me.diagnosticInfoField
            End Get
            Set
                Me.diagnosticInfoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Value() As Object
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Quality() As OPCQuality
            Get
                Return Me.qualityField
            End Get
            Set
                Me.qualityField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemName() As String
            Get
                Return Me.itemNameField
            End Get
            Set
                Me.itemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ClientItemHandle() As String
            Get
                Return Me.clientItemHandleField
            End Get
            Set
                Me.clientItemHandleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Timestamp() As Date
            Get
                Return Me.timestampField
            End Get
            Set
                Me.timestampField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property TimestampSpecified() As Boolean
            Get
                ' XmlIgnore keeps the flag itself off the wire. XmlSerializer links it to
                ' Timestamp purely by the name Timestamp plus Specified, so renaming either
                ' property silently breaks the link.
                Return Me.timestampFieldSpecified
            End Get
            Set
                Me.timestampFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ResultID() As System.Xml.XmlQualifiedName
            Get
                Return Me.resultIDField
            End Get
            Set
                Me.resultIDField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ValueTypeQualifier() As System.Xml.XmlQualifiedName
            Get
                Return Me.valueTypeQualifierField
            End Get
            Set
                Me.valueTypeQualifierField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class OPCQuality
        
        ''' <summary>
        ''' Starts at qualityBits.good to match the DefaultValue on QualityField. XmlSerializer
        ''' omits an attribute that equals its DefaultValue and leaves the field untouched when the
        ''' attribute is absent, so the initialiser and the DefaultValue must agree or a round trip
        ''' changes the value.
        ''' </summary>
        Private qualityFieldField As qualityBits = qualityBits.good
        
        ''' <summary>
        ''' Same pairing as qualityFieldField: limitBits.none is both the starting value and the
        ''' DefaultValue, so none is never written and a missing attribute reads back as none.
        ''' </summary>
        Private limitFieldField As limitBits = limitBits.none
        
        ''' <summary>
        ''' A Byte, so 0 to 255. VendorField = 0 equals the DefaultValue and is omitted, while
        ''' VendorField = 7 is written as VendorField="7".
        ''' </summary>
        Private vendorFieldField As Byte = 0
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(qualityBits.good)>  _
        Public Property QualityField() As qualityBits
            Get
                Return Me.qualityFieldField
            End Get
            Set
                Me.qualityFieldField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(limitBits.none)>  _
        Public Property LimitField() As limitBits
            Get
                Return Me.limitFieldField
            End Get
            Set
                Me.limitFieldField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(GetType(Byte), "0")>  _
        Public Property VendorField() As Byte
            Get
                Return Me.vendorFieldField
            End Get
            Set
                Me.vendorFieldField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class SubscribeItemValue
        
        ''' <summary>
        ''' Not marked as an attribute, so the wrapped ItemValue becomes a child element named
        ''' ItemValue. When it is Nothing, only the RevisedSamplingRate attribute can appear.
        ''' </summary>
        Private itemValueField As ItemValue
        
        ''' <summary>
        ''' Per-item rate with its own Specified flag. RevisedSamplingRate = 1000 is written only
        ''' when RevisedSamplingRateSpecified is True, and a received item without the attribute
        ''' reads back as 0 with the flag False.
        ''' </summary>
        Private revisedSamplingRateField As Integer
        
        Private revisedSamplingRateFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property ItemValue() As ItemValue
            Get
                Return Me.itemValueField
            End Get
            Set
                Me.itemValueField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RevisedSamplingRate() As Integer
            Get
                Return Me.revisedSamplingRateField
            End Get
            Set
                Me.revisedSamplingRateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property RevisedSamplingRateSpecified() As Boolean
            Get
                Return Me.revisedSamplingRateFieldSpecified
            End Get
            Set
                Me.revisedSamplingRateFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class SubscribeReplyItemList
        
        ''' <summary>
        ''' The list has its own RevisedSamplingRate pair, separate from each SubscribeItemValue's
        ''' pair. Nothing here fills one from the other, so a reader must check both flags.
        ''' </summary>
        Private itemsField() As SubscribeItemValue
        
        Private revisedSamplingRateField As Integer
        
        Private revisedSamplingRateFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Items")>  _
        Public Property Items() As SubscribeItemValue()
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RevisedSamplingRate() As Integer
            Get
                Return Me.revisedSamplingRateField
            End Get
            Set
                Me.revisedSamplingRateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property RevisedSamplingRateSpecified() As Boolean
            Get
                Return Me.revisedSamplingRateFieldSpecified
            End Get
            Set
                Me.revisedSamplingRateFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class SubscribeRequestItem
        
        Private itemPathField As String
        
        ''' <summary>
        ''' Qualified-name attribute; a Nothing ReqType is left out of the XML.
        ''' </summary>
        Private reqTypeField As System.Xml.XmlQualifiedName
        
        Private itemNameField As String
        
        Private clientItemHandleField As String
        
        ''' <summary>
        ''' A Single, written only while DeadbandSpecified is True. Deadband = 0 with the flag True
        ''' writes Deadband="0", which is different from leaving the attribute out.
        ''' </summary>
        Private deadbandField As Single
        
        Private deadbandFieldSpecified As Boolean
        
        ''' <summary>
        ''' An Integer rate paired with RequestedSamplingRateSpecified. Assigning a rate without
        ''' also setting the flag to True sends nothing.
        ''' </summary>
        Private requestedSamplingRateField As Integer
        
        Private requestedSamplingRateFieldSpecified As Boolean
        
        ''' <summary>
        ''' With EnableBuffering = False and EnableBufferingSpecified = True the request writes
        ''' EnableBuffering="false". With the flag left False nothing is written, which is how "not
        ''' stated" is kept distinct from "off".
        ''' </summary>
        Private enableBufferingField As Boolean
        
        Private enableBufferingFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ReqType() As System.Xml.XmlQualifiedName
            Get
                Return Me.reqTypeField
            End Get
            Set
                Me.reqTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemName() As String
            Get
                Return Me.itemNameField
            End Get
            Set
                Me.itemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ClientItemHandle() As String
            Get
                Return Me.clientItemHandleField
            End Get
            Set
                Me.clientItemHandleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Deadband() As Single
            Get
                Return Me.deadbandField
            End Get
            Set
                Me.deadbandField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property DeadbandSpecified() As Boolean
            Get
                Return Me.deadbandFieldSpecified
            End Get
            Set
                Me.deadbandFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RequestedSamplingRate() As Integer
            Get
                Return Me.requestedSamplingRateField
            End Get
            Set
                Me.requestedSamplingRateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property RequestedSamplingRateSpecified() As Boolean
            Get
                Return Me.requestedSamplingRateFieldSpecified
            End Get
            Set
                Me.requestedSamplingRateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property EnableBuffering() As Boolean
            Get
                Return Me.enableBufferingField
            End Get
            Set
                Me.enableBufferingField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property EnableBufferingSpecified() As Boolean
            Get
                Return Me.enableBufferingFieldSpecified
            End Get
            Set
                Me.enableBufferingFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class SubscribeRequestItemList
        
        ''' <summary>
        ''' The list repeats the item-level settings ItemPath, ReqType, Deadband,
        ''' RequestedSamplingRate and EnableBuffering, each with its own Specified flag where it has
        ''' one. Values set here are not copied into the SubscribeRequestItem entries by this code.
        ''' </summary>
        Private itemsField() As SubscribeRequestItem
        
        Private itemPathField As String
        
        Private reqTypeField As System.Xml.XmlQualifiedName
        
        Private deadbandField As Single
        
        Private deadbandFieldSpecified As Boolean
        
        Private requestedSamplingRateField As Integer
        
        Private requestedSamplingRateFieldSpecified As Boolean
        
        Private enableBufferingField As Boolean
        
        Private enableBufferingFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Items")>  _
        Public Property Items() As SubscribeRequestItem()
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ReqType() As System.Xml.XmlQualifiedName
            Get
                Return Me.reqTypeField
            End Get
            Set
                Me.reqTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Deadband() As Single
            Get
                Return Me.deadbandField
            End Get
            Set
                Me.deadbandField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property DeadbandSpecified() As Boolean
            Get
                Return Me.deadbandFieldSpecified
            End Get
            Set
                Me.deadbandFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RequestedSamplingRate() As Integer
            Get
                Return Me.requestedSamplingRateField
            End Get
            Set
                Me.requestedSamplingRateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property RequestedSamplingRateSpecified() As Boolean
            Get
                Return Me.requestedSamplingRateFieldSpecified
            End Get
            Set
                Me.requestedSamplingRateFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property EnableBuffering() As Boolean
            Get
                Return Me.enableBufferingField
            End Get
            Set
                Me.enableBufferingField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property EnableBufferingSpecified() As Boolean
            Get
                Return Me.enableBufferingFieldSpecified
            End Get
            Set
                Me.enableBufferingFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class WriteRequestItemList
        
        ''' <summary>
        ''' Write requests reuse ItemValue, the same type reads return, so the Value, Quality and
        ''' Timestamp rules described on ItemValue apply to outgoing writes too.
        ''' </summary>
        Private itemsField() As ItemValue
        
        ''' <summary>
        ''' One ItemPath attribute for the whole write list, alongside the ItemPath on each
        ''' ItemValue; this class does not merge them.
        ''' </summary>
        Private itemPathField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Items")>  _
        Public Property Items() As ItemValue()
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class OPCError
        
        ''' <summary>
        ''' Text has no XmlAttribute, so it becomes a child element, while ID is a qualified-name
        ''' attribute of the same error element.
        ''' </summary>
        Private textField As String
        
        Private idField As System.Xml.XmlQualifiedName
        
        '''<remarks/>
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ID() As System.Xml.XmlQualifiedName
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ReplyItemList
        
        ''' <summary>
        ''' Each ItemValue becomes a repeated Items element. Reserved is stored and written like any
        ''' other string attribute, and nothing shown here reads it.
        ''' </summary>
        Private itemsField() As ItemValue
        
        Private reservedField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Items")>  _
        Public Property Items() As ItemValue()
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Reserved() As String
            Get
                Return Me.reservedField
            End Get
            Set
                Me.reservedField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ReadRequestItem
        
        Private itemPathField As String
        
        Private reqTypeField As System.Xml.XmlQualifiedName
        
        Private itemNameField As String
        
        Private clientItemHandleField As String
        
        ''' <summary>
        ''' MaxAge is written only while MaxAgeSpecified is True. MaxAge = 500 with the flag False
        ''' sends nothing; setting the flag to True writes MaxAge="500", and MaxAge = 0 with the
        ''' flag True writes MaxAge="0".
        ''' </summary>
        Private maxAgeField As Integer
        
        ''' <summary>
        ''' Set to True by XmlSerializer when a received ReadRequestItem carries the MaxAge
        ''' attribute. Code that builds requests must set it itself.
        ''' </summary>
        Private maxAgeFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ReqType() As System.Xml.XmlQualifiedName
            Get
                Return Me.reqTypeField
            End Get
            Set
                Me.reqTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemName() As String
            Get
                Return Me.itemNameField
            End Get
            Set
                Me.itemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ClientItemHandle() As String
            Get
                Return Me.clientItemHandleField
            End Get
            Set
                Me.clientItemHandleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property MaxAge() As Integer
            Get
                Return Me.maxAgeField
            End Get
            Set
                Me.maxAgeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MaxAgeSpecified() As Boolean
            Get
                Return Me.maxAgeFieldSpecified
            End Get
            Set
                Me.maxAgeFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ReadRequestItemList
        
        ''' <summary>
        ''' The items keep their own ItemPath, ReqType and MaxAge beside these list-level copies. No
        ''' code here fills empty item values from the list.
        ''' </summary>
        Private itemsField() As ReadRequestItem
        
        Private itemPathField As String
        
        Private reqTypeField As System.Xml.XmlQualifiedName
        
        Private maxAgeField As Integer
        
        Private maxAgeFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Items")>  _
        Public Property Items() As ReadRequestItem()
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ItemPath() As String
            Get
                Return Me.itemPathField
            End Get
            Set
                Me.itemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ReqType() As System.Xml.XmlQualifiedName
            Get
                Return Me.reqTypeField
            End Get
            Set
                Me.reqTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property MaxAge() As Integer
            Get
                Return Me.maxAgeField
            End Get
            Set
                Me.maxAgeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MaxAgeSpecified() As Boolean
            Get
                Return Me.maxAgeFieldSpecified
            End Get
            Set
                Me.maxAgeFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class RequestOptions
        
        ''' <summary>
        ''' A Date with a Specified partner, so unlike ReplyBase.RcvTime the deadline can be left
        ''' out. It is written only when RequestDeadlineSpecified is True.
        ''' </summary>
        Private requestDeadlineField As Date
        
        Private requestDeadlineFieldSpecified As Boolean
        
        ''' <summary>
        ''' Starts True and its DefaultValue is True, so the attribute appears only when the flag is
        ''' turned off; ReturnErrorText = False writes ReturnErrorText="false". If the attribute is
        ''' absent on reading, the field stays True.
        ''' </summary>
        Private returnErrorTextField As Boolean = true
        
        ''' <summary>
        ''' This and the next three flags start False with DefaultValue False, so each is written
        ''' only when set True; for example, ReturnItemTime = True writes ReturnItemTime="true".
        ''' </summary>
        Private returnDiagnosticInfoField As Boolean = false
        
        Private returnItemTimeField As Boolean = false
        
        Private returnItemPathField As Boolean = false
        
        Private returnItemNameField As Boolean = false
        
        ''' <summary>
        ''' Shares its name with ReplyBase.ClientRequestHandle. Nothing here copies one into the
        ''' other.
        ''' </summary>
        Private clientRequestHandleField As String
        
        ''' <summary>
        ''' Nothing when unset, in which case the attribute is omitted.
        ''' </summary>
        Private localeIDField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RequestDeadline() As Date
            Get
                Return Me.requestDeadlineField
            End Get
            Set
                Me.requestDeadlineField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property RequestDeadlineSpecified() As Boolean
            Get
                Return Me.requestDeadlineFieldSpecified
            End Get
            Set
                Me.requestDeadlineFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(true)>  _
        Public Property ReturnErrorText() As Boolean
            Get
                Return Me.returnErrorTextField
            End Get
            Set
                Me.returnErrorTextField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(false)>  _
        Public Property ReturnDiagnosticInfo() As Boolean
            Get
                Return Me.returnDiagnosticInfoField
            End Get
            Set
                Me.returnDiagnosticInfoField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(false)>  _
        Public Property ReturnItemTime() As Boolean
            Get
                Return Me.returnItemTimeField
            End Get
            Set
                Me.returnItemTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(false)>  _
        Public Property ReturnItemPath() As Boolean
            Get
                Return Me.returnItemPathField
            End Get
            Set
                Me.returnItemPathField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute(false)>  _
        Public Property ReturnItemName() As Boolean
            Get
                Return Me.returnItemNameField
            End Get
            Set
                Me.returnItemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ClientRequestHandle() As String
            Get
                Return Me.clientRequestHandleField
            End Get
            Set
                Me.clientRequestHandleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property LocaleID() As String
            Get
                Return Me.localeIDField
            End Get
            Set
                Me.localeIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://opcfoundation.org/webservices/XMLDA/1.0/")>  _
    Public Class ServerStatus
        
        ''' <summary>
        ''' StatusInfo and VendorInfo have no XmlAttribute, so they are child elements, while
        ''' StartTime and ProductVersion are attributes of the status element.
        ''' </summary>
        Private statusInfoField As String
        
        Private vendorInfoField As String
        
        ''' <summary>
        ''' Each locale string becomes its own SupportedLocaleIDs element, and a Nothing array
        ''' writes none.
        ''' </summary>
        Private supportedLocaleIDsField() As String
        
        Private supportedInterfaceVersionsField() As interfaceVersion
        
        ''' <summary>
        ''' No Specified flag, so StartTime is always written and falls back to Date.MinValue when
        ''' never set.
        ''' </summary>
        Private startTimeField As Date
        
        Private productVersionField As String
        
        '''<remarks/>
        Public Property StatusInfo() As String
            Get
                Return Me.statusInfoField
            End Get
            Set
                Me.statusInfoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property VendorInfo() As String
            Get
                Return Me.vendorInfoField
            End Get
            Set
                Me.vendorInfoField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("SupportedLocaleIDs")>  _
        Public Property SupportedLocaleIDs() As String()
            Get
                Return Me.supportedLocaleIDsField
            End Get
            Set
                Me.supportedLocaleIDsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Flattened like SupportedLocaleIDs: each interfaceVersion entry becomes a separate
        ''' SupportedInterfaceVersions element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("SupportedInterfaceVersions")>  _
        Public Property SupportedInterfaceVersions() As interfaceVersion()
            Get
                Return Me.supportedInterfaceVersionsField
            End Get
            Set
                Me.supportedInterfaceVersionsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property StartTime() As Date
            Get
                Return Me.startTimeField
            End Get
            Set
                Me.startTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ProductVersion() As String
            Get
                Return Me.productVersionField
            End Get
            Set
                Me.productVersionField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array reference passed to the constructor. Result reads slot 0 and Status
        ''' reads slot 1, so whoever builds these arguments must put the ReplyBase first and the
        ''' ServerStatus second.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in the same assembly can create these. The base
        ''' AsyncCompletedEventArgs keeps the exception, the cancelled flag and the user state that
        ''' the getters below rely on.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ReplyBase
            Get
                ' RaiseExceptionIfNecessary runs before any slot is read. If an exception was
                ' passed in, it throws a TargetInvocationException wrapping it; otherwise, if
                ' cancelled, it throws InvalidOperationException. Only an error-free, uncancelled
                ' call reaches the cast.
                Me.RaiseExceptionIfNecessary
                ' CType narrows the Object slot. Nothing comes back as Nothing, an object of
                ' another type throws InvalidCastException, and an empty results array throws
                ' IndexOutOfRangeException.
                Return CType(Me.results(0),ReplyBase)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property Status() As ServerStatus
            Get
                Me.RaiseExceptionIfNecessary
                ' Same guard as Result, but it needs slot 1 to exist. A one-element array lets
                ' Result work while Status throws IndexOutOfRangeException.
                Return CType(Me.results(1),ServerStatus)
            End Get
        End Property
    End Class
    
End Namespace
