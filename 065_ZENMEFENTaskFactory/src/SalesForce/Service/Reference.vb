' Declares the data and header types exchanged with a SOAP service in the
' urn:partner.soap.sforce.com namespace, shaped so that XmlSerializer maps each public property to
' an XML element of the same name. Reply types such as LoginResult, which nests a whole
' GetUserInfoResult, are filled when a response body is read, while the SoapHeader subclasses
' travel in the SOAP header instead of the body. Each ...CompletedEventArgs class wraps the object
' array produced by an asynchronous call and hands out its first element as a typed Result, but
' only after checking for an error or a cancellation. Every property is a bare pass-through to its
' backing field with no checks, so what is written to or read from the XML is governed entirely by
' the serialization attributes: IsNullable, XmlIgnore on the ...Specified flags, and XmlElement
' names on arrays. Option Strict Off allows implicit narrowing conversions and late binding in
' this file, and Option Explicit On still requires every variable to be declared.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SalesForce.Service
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>  _
    Public Class GetUserInfoResult
        
        ''' <summary>
        ''' GetUserInfoResult holds user and organization details from a reply, and its class
        ''' attributes place its elements in the partner namespace. Fields start as False, 0 or
        ''' Nothing and keep that value unless the serializer reads a matching element, so a value
        ''' missing from a response looks the same as an explicit false or zero. DebuggerStepThrough
        ''' makes the debugger step over all of these one-line accessors.
        ''' </summary>
        Private accessibilityModeField As Boolean
        
        ''' <summary>
        ''' This string carries IsNullable on its property, so an xsi:nil element maps to Nothing
        ''' here, and when written, Nothing becomes a nil element instead of being left out.
        ''' </summary>
        Private currencySymbolField As String
        
        ''' <summary>
        ''' Plain Integer with no Specified companion, so the serializer always writes it, as 0 if
        ''' it was never set; no range check is made on the value read back.
        ''' </summary>
        Private orgAttachmentFileSizeLimitField As Integer
        
        Private orgDefaultCurrencyIsoCodeField As String
        
        Private orgDisallowHtmlAttachmentsField As Boolean
        
        Private orgHasPersonAccountsField As Boolean
        
        ''' <summary>
        ''' organizationId has no IsNullable, so when it is Nothing the serializer writes no element
        ''' at all, unlike currencySymbol, roleId and the two currency-code strings in this class.
        ''' </summary>
        Private organizationIdField As String
        
        Private organizationMultiCurrencyField As Boolean
        
        Private organizationNameField As String
        
        Private profileIdField As String
        
        Private roleIdField As String
        
        ''' <summary>
        ''' Kept exactly as received as an Integer; nothing here checks or adjusts it, so zero or a
        ''' negative number passes through unchanged.
        ''' </summary>
        Private sessionSecondsValidField As Integer
        
        Private userDefaultCurrencyIsoCodeField As String
        
        Private userEmailField As String
        
        Private userFullNameField As String
        
        Private userIdField As String
        
        Private userLanguageField As String
        
        Private userLocaleField As String
        
        Private userNameField As String
        
        Private userTimeZoneField As String
        
        Private userTypeField As String
        
        Private userUiSkinField As String
        
        '''<remarks/>
        Public Property accessibilityMode() As Boolean
            Get
                ' Getters and setters throughout this file only read or write the backing field,
                ' so setting a property never triggers serialization, validation or any change
                ' notification.
                Return Me.accessibilityModeField
            End Get
            Set
                Me.accessibilityModeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property currencySymbol() As String
            Get
                Return Me.currencySymbolField
            End Get
            Set
                Me.currencySymbolField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property orgAttachmentFileSizeLimit() As Integer
            Get
                Return Me.orgAttachmentFileSizeLimitField
            End Get
            Set
                Me.orgAttachmentFileSizeLimitField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property orgDefaultCurrencyIsoCode() As String
            Get
                Return Me.orgDefaultCurrencyIsoCodeField
            End Get
            Set
                Me.orgDefaultCurrencyIsoCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property orgDisallowHtmlAttachments() As Boolean
            Get
                Return Me.orgDisallowHtmlAttachmentsField
            End Get
            Set
                Me.orgDisallowHtmlAttachmentsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property orgHasPersonAccounts() As Boolean
            Get
                Return Me.orgHasPersonAccountsField
            End Get
            Set
                Me.orgHasPersonAccountsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property organizationId() As String
            Get
                Return Me.organizationIdField
            End Get
            Set
                Me.organizationIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property organizationMultiCurrency() As Boolean
            Get
                Return Me.organizationMultiCurrencyField
            End Get
            Set
                Me.organizationMultiCurrencyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property organizationName() As String
            Get
                Return Me.organizationNameField
            End Get
            Set
                Me.organizationNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property profileId() As String
            Get
                Return Me.profileIdField
            End Get
            Set
                Me.profileIdField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property roleId() As String
            Get
                Return Me.roleIdField
            End Get
            Set
                Me.roleIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property sessionSecondsValid() As Integer
            Get
                Return Me.sessionSecondsValidField
            End Get
            Set
                Me.sessionSecondsValidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property userDefaultCurrencyIsoCode() As String
            Get
                Return Me.userDefaultCurrencyIsoCodeField
            End Get
            Set
                Me.userDefaultCurrencyIsoCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userEmail() As String
            Get
                Return Me.userEmailField
            End Get
            Set
                Me.userEmailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userFullName() As String
            Get
                Return Me.userFullNameField
            End Get
            Set
                Me.userFullNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userId() As String
            Get
                Return Me.userIdField
            End Get
            Set
                Me.userIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userLanguage() As String
            Get
                Return Me.userLanguageField
            End Get
            Set
                Me.userLanguageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userLocale() As String
            Get
                Return Me.userLocaleField
            End Get
            Set
                Me.userLocaleField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userName() As String
            Get
                Return Me.userNameField
            End Get
            Set
                Me.userNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userTimeZone() As String
            Get
                Return Me.userTimeZoneField
            End Get
            Set
                Me.userTimeZoneField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userType() As String
            Get
                Return Me.userTypeField
            End Get
            Set
                Me.userTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userUiSkin() As String
            Get
                Return Me.userUiSkinField
            End Get
            Set
                Me.userUiSkinField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>  _
    Public Class LoginResult
        
        ''' <summary>
        ''' LoginResult is the reply type that loginCompletedEventArgs.Result casts to; reading one
        ''' response fills this object and, through userInfo, a nested GetUserInfoResult.
        ''' </summary>
        Private metadataServerUrlField As String
        
        ''' <summary>
        ''' Plain Boolean, so a response without this element leaves it False; the code cannot tell
        ''' "absent" from "false".
        ''' </summary>
        Private passwordExpiredField As Boolean
        
        Private sandboxField As Boolean
        
        Private serverUrlField As String
        
        ''' <summary>
        ''' IsNullable lets a nil sessionId in the reply come through as Nothing. Code that reads it
        ''' should allow for that case.
        ''' </summary>
        Private sessionIdField As String
        
        Private userIdField As String
        
        ''' <summary>
        ''' Reference to the nested user-information object. It is Nothing when the reply has no
        ''' userInfo element, and since the property has no IsNullable, a Nothing value is omitted
        ''' when written.
        ''' </summary>
        Private userInfoField As GetUserInfoResult
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property metadataServerUrl() As String
            Get
                Return Me.metadataServerUrlField
            End Get
            Set
                Me.metadataServerUrlField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property passwordExpired() As Boolean
            Get
                Return Me.passwordExpiredField
            End Get
            Set
                Me.passwordExpiredField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property sandbox() As Boolean
            Get
                Return Me.sandboxField
            End Get
            Set
                Me.sandboxField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property serverUrl() As String
            Get
                Return Me.serverUrlField
            End Get
            Set
                Me.serverUrlField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sessionId() As String
            Get
                Return Me.sessionIdField
            End Get
            Set
                Me.sessionIdField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property userId() As String
            Get
                Return Me.userIdField
            End Get
            Set
                Me.userIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userInfo() As GetUserInfoResult
            Get
                ' Returns the stored instance itself, not a copy, so changes made through the
                ' returned object alter the data held by this LoginResult.
                Return Me.userInfoField
            End Get
            Set
                Me.userInfoField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class CallOptions
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' CallOptions inherits SoapHeader, so besides these three properties it also carries
        ''' SoapHeader's MustUnderstand, Actor and DidUnderstand members. XmlRoot without an element
        ''' name writes the header as a CallOptions element in the partner namespace, and
        ''' IsNullable:=false there means a Nothing instance is not written as a nil root.
        ''' </summary>
        Private clientField As String
        
        Private defaultNamespaceField As String
        
        ''' <summary>
        ''' Nullable(Of Boolean) together with IsNullable gives three states that a plain Boolean
        ''' cannot express: Nothing is written as a nil element, while True and False are written as
        ''' their values.
        ''' </summary>
        Private returnFieldDataTypesField As System.Nullable(Of Boolean)
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property client() As String
            Get
                ' Like defaultNamespace below, this string is IsNullable, so leaving it Nothing
                ' still produces an element, marked nil, rather than dropping it.
                Return Me.clientField
            End Get
            Set
                Me.clientField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property defaultNamespace() As String
            Get
                Return Me.defaultNamespaceField
            End Get
            Set
                Me.defaultNamespaceField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property returnFieldDataTypes() As System.Nullable(Of Boolean)
            Get
                Return Me.returnFieldDataTypesField
            End Get
            Set
                Me.returnFieldDataTypesField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class AllowFieldTruncationHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' A single plain Boolean without a Specified flag, so attaching a new instance always
        ''' sends allowFieldTruncation with a value of false unless it is set first.
        ''' </summary>
        Private allowFieldTruncationField As Boolean
        
        '''<remarks/>
        Public Property allowFieldTruncation() As Boolean
            Get
                Return Me.allowFieldTruncationField
            End Get
            Set
                Me.allowFieldTruncationField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class PackageVersionHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' XmlElement("packageVersions") on an array flattens it: each entry becomes its own
        ''' sibling packageVersions element with no wrapper. For example, an array of three entries
        ''' yields three elements, while Nothing or an empty array yields none.
        ''' </summary>
        Private packageVersionsField() As PackageVersion
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("packageVersions")>  _
        Public Property packageVersions() As PackageVersion()
            Get
                Return Me.packageVersionsField
            End Get
            Set
                Me.packageVersionsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class DisableFeedTrackingHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Always written, defaulting to false, because there is no Specified flag to suppress it.
        ''' </summary>
        Private disableFeedTrackingField As Boolean
        
        '''<remarks/>
        Public Property disableFeedTracking() As Boolean
            Get
                Return Me.disableFeedTrackingField
            End Get
            Set
                Me.disableFeedTrackingField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class QueryOptions
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' batchSize pairs with batchSizeFieldSpecified. XmlSerializer writes batchSize only when
        ''' batchSizeSpecified is True, so setting batchSize to 500 alone sends nothing, and setting
        ''' both sends the element with 500.
        ''' </summary>
        Private batchSizeField As Integer
        
        ''' <summary>
        ''' Setting batchSize does not raise this flag; both must be set. When reading, the
        ''' serializer sets it to True if the element was present, so False after deserialization
        ''' means "absent" rather than zero.
        ''' </summary>
        Private batchSizeFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property batchSize() As Integer
            Get
                Return Me.batchSizeField
            End Get
            Set
                Me.batchSizeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property batchSizeSpecified() As Boolean
            Get
                ' XmlIgnore keeps the flag itself out of the XML. The serializer finds it only by
                ' the name pattern property name plus "Specified", so renaming either property
                ' breaks the pairing.
                Return Me.batchSizeFieldSpecified
            End Get
            Set
                Me.batchSizeFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class StreamingEnabledHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Plain Boolean with no Specified flag, so every serialized instance carries
        ''' streamingEnabled, false by default.
        ''' </summary>
        Private streamingEnabledField As Boolean
        
        '''<remarks/>
        Public Property streamingEnabled() As Boolean
            Get
                Return Me.streamingEnabledField
            End Get
            Set
                Me.streamingEnabledField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class DuplicateRuleHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' DuplicateRuleHeader has three independent Booleans, all written every time. A freshly
        ''' created instance therefore sends allowSave, includeRecordDetails and runAsCurrentUser as
        ''' three false values.
        ''' </summary>
        Private allowSaveField As Boolean
        
        Private includeRecordDetailsField As Boolean
        
        Private runAsCurrentUserField As Boolean
        
        '''<remarks/>
        Public Property allowSave() As Boolean
            Get
                Return Me.allowSaveField
            End Get
            Set
                Me.allowSaveField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property includeRecordDetails() As Boolean
            Get
                Return Me.includeRecordDetailsField
            End Get
            Set
                Me.includeRecordDetailsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property runAsCurrentUser() As Boolean
            Get
                Return Me.runAsCurrentUserField
            End Get
            Set
                Me.runAsCurrentUserField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class SessionHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' The only member is sessionId, and it has no IsNullable. If it is Nothing, the header
        ''' element is still written but has no sessionId child.
        ''' </summary>
        Private sessionIdField As String
        
        '''<remarks/>
        Public Property sessionId() As String
            Get
                ' Returns the field unchanged; no trimming or format check is made on the
                ' identifier string.
                Return Me.sessionIdField
            End Get
            Set
                Me.sessionIdField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class EmailHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' EmailHeader has three flags that all default to False and are always serialized, so a
        ''' caller wanting only one of them true must still send the other two as false.
        ''' </summary>
        Private triggerAutoResponseEmailField As Boolean
        
        Private triggerOtherEmailField As Boolean
        
        Private triggerUserEmailField As Boolean
        
        '''<remarks/>
        Public Property triggerAutoResponseEmail() As Boolean
            Get
                Return Me.triggerAutoResponseEmailField
            End Get
            Set
                Me.triggerAutoResponseEmailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property triggerOtherEmail() As Boolean
            Get
                Return Me.triggerOtherEmailField
            End Get
            Set
                Me.triggerOtherEmailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property triggerUserEmail() As Boolean
            Get
                Return Me.triggerUserEmailField
            End Get
            Set
                Me.triggerUserEmailField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class OwnerChangeOptions
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' The array is flattened into repeated options elements. IsNullable on the XmlElement lets
        ''' a Nothing entry inside the array be written as a nil options element instead of being
        ''' skipped.
        ''' </summary>
        Private optionsField() As OwnerChangeOption
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("options", IsNullable:=true)>  _
        Public Property options() As OwnerChangeOption()
            Get
                Return Me.optionsField
            End Get
            Set
                Me.optionsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class LimitInfoHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Each LimitInfo entry gets its own limitInfo element, with no wrapper. When read, all
        ''' such elements are collected into this array in document order.
        ''' </summary>
        Private limitInfoField() As LimitInfo
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("limitInfo")>  _
        Public Property limitInfo() As LimitInfo()
            Get
                Return Me.limitInfoField
            End Get
            Set
                Me.limitInfoField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class DebuggingHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Holds a DebugLevel value behind a pass-through property with no IsNullable and no
        ''' Specified companion, so this class adds no control over whether it is written.
        ''' </summary>
        Private debugLevelField As DebugLevel
        
        '''<remarks/>
        Public Property debugLevel() As DebugLevel
            Get
                Return Me.debugLevelField
            End Get
            Set
                Me.debugLevelField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class DebuggingInfo
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' DebuggingInfo carries a single debugLog string without IsNullable, so a Nothing log
        ''' produces an empty header element with no debugLog child.
        ''' </summary>
        Private debugLogField As String
        
        '''<remarks/>
        Public Property debugLog() As String
            Get
                Return Me.debugLogField
            End Get
            Set
                Me.debugLogField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class LoginScopeHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' LoginScopeHeader has two strings, neither of them IsNullable, so each is omitted while
        ''' Nothing. Setting only organizationId sends a header containing just that one child.
        ''' </summary>
        Private organizationIdField As String
        
        Private portalIdField As String
        
        '''<remarks/>
        Public Property organizationId() As String
            Get
                Return Me.organizationIdField
            End Get
            Set
                Me.organizationIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property portalId() As String
            Get
                Return Me.portalIdField
            End Get
            Set
                Me.portalIdField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class MruHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Plain Boolean, always written, false unless set.
        ''' </summary>
        Private updateMruField As Boolean
        
        '''<remarks/>
        Public Property updateMru() As Boolean
            Get
                Return Me.updateMruField
            End Get
            Set
                Me.updateMruField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class AssignmentRuleHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Both members of AssignmentRuleHeader are IsNullable. For example, setting only
        ''' useDefaultRule to True writes a nil assignmentRuleId element followed by useDefaultRule
        ''' with a value of true.
        ''' </summary>
        Private assignmentRuleIdField As String
        
        ''' <summary>
        ''' Nullable(Of Boolean), so Nothing here is written as nil rather than as false, which
        ''' keeps "no preference" distinct from an explicit false.
        ''' </summary>
        Private useDefaultRuleField As System.Nullable(Of Boolean)
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property assignmentRuleId() As String
            Get
                Return Me.assignmentRuleIdField
            End Get
            Set
                Me.assignmentRuleIdField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property useDefaultRule() As System.Nullable(Of Boolean)
            Get
                Return Me.useDefaultRuleField
            End Get
            Set
                Me.useDefaultRuleField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class LocaleOptions
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' language has no IsNullable, so it is written only when not Nothing. localizeErrors, by
        ''' contrast, is governed by its Specified flag.
        ''' </summary>
        Private languageField As String
        
        ''' <summary>
        ''' Sent only while localizeErrorsSpecified is True. Setting this to True without the flag
        ''' leaves it out of the XML entirely.
        ''' </summary>
        Private localizeErrorsField As Boolean
        
        ''' <summary>
        ''' The companion flag for localizeErrors. After reading, True means the element appeared in
        ''' the XML; its value is held separately in localizeErrorsField.
        ''' </summary>
        Private localizeErrorsFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property language() As String
            Get
                Return Me.languageField
            End Get
            Set
                Me.languageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property localizeErrors() As Boolean
            Get
                Return Me.localizeErrorsField
            End Get
            Set
                Me.localizeErrorsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property localizeErrorsSpecified() As Boolean
            Get
                ' XmlIgnore keeps this flag out of the XML; the serializer links it to
                ' localizeErrors purely by the "Specified" name suffix.
                Return Me.localizeErrorsFieldSpecified
            End Get
            Set
                Me.localizeErrorsFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com", AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:partner.soap.sforce.com", IsNullable:=false)>  _
    Public Class AllOrNoneHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Plain Boolean, always serialized, so a new instance sends allOrNone as false.
        ''' </summary>
        Private allOrNoneField As Boolean
        
        '''<remarks/>
        Public Property allOrNone() As Boolean
            Get
                Return Me.allOrNoneField
            End Get
            Set
                Me.allOrNoneField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class loginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw object array handed over when the asynchronous login finishes; Result
        ''' reads only index 0.
        ''' </summary>
        Private resultsField() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly can create the event arguments. Exception,
        ''' cancelled and userState go to AsyncCompletedEventArgs, which exposes them as Error,
        ''' Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor must receive the exception and cancel state, because
            ' RaiseExceptionIfNecessary in Result relies on them.
            MyBase.New(exception, cancelled, userState)
            Me.resultsField = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As LoginResult
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled. This means Result never returns
                ' data from a failed call, and handlers should test Error and Cancelled first to
                ' avoid the throw.
                Me.RaiseExceptionIfNecessary
                ' Casts element 0, so results must hold at least one element. For example, results
                ' = {lr} returns lr, whereas an element of another type throws
                ' InvalidCastException even with Option Strict Off.
                Return CType(Me.resultsField(0),LoginResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class describeSObjectCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as in loginCompletedEventArgs; the raw array's first element is the reply
        ''' for describeSObject.
        ''' </summary>
        Private resultsField() As Object
        
        ''' <summary>
        ''' The constructor stores the caller's array reference as given. Error, cancel state and
        ''' user state go to the base class for Result's check.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.resultsField = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DescribeSObjectResult
            Get
                ' Throws before any cast if the call failed or was cancelled, so a handler never
                ' sees a half-filled result.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element 0 casts to Nothing without error, so a successful call can
                ' still yield a Nothing Result.
                Return CType(Me.resultsField(0),DescribeSObjectResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class describeSObjectsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Here element 0 is itself an array, one entry per described object.
        ''' </summary>
        Private resultsField() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the array passed in, so Result later hands back exactly what the completed
            ' call produced.
            Me.resultsField = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DescribeSObjectResult()
            Get
                ' Same failure and cancel check as the other completed-event classes; it runs on
                ' every read of Result, not just the first.
                Me.RaiseExceptionIfNecessary
                ' Casts element 0 to a DescribeSObjectResult array and returns that array itself.
                ' For example, results = {arr}, where arr has two entries, gives a Result whose
                ' Length is 2, and edits to it change the stored data.
                Return CType(Me.resultsField(0),DescribeSObjectResult())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class describeGlobalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Single reply object at index 0, typed as DescribeGlobalResult by Result.
        ''' </summary>
        Private resultsField() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the results array; this class neither copies nor checks it.
            Me.resultsField = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DescribeGlobalResult
            Get
                ' Throws the wrapped error or the cancel exception before touching resultsField.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.resultsField(0),DescribeGlobalResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class describeDataCategoryGroupsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 holds an array of DescribeDataCategoryGroupResult.
        ''' </summary>
        Private resultsField() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.resultsField = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DescribeDataCategoryGroupResult()
            Get
                ' Any failure of the call surfaces here as an exception when Result is read, not
                ' when the event is raised.
                Me.RaiseExceptionIfNecessary
                ' Returns the stored array instance, not a copy; it is Nothing if the call
                ' produced Nothing at index 0.
                Return CType(Me.resultsField(0),DescribeDataCategoryGroupResult())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class describeDataCategoryGroupStructuresCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 holds an array of DescribeDataCategoryGroupStructureResult.
        ''' </summary>
        Private resultsField() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.resultsField = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DescribeDataCategoryGroupStructureResult()
            Get
                ' Checks Error and Cancelled from the base class before the cast.
                Me.RaiseExceptionIfNecessary
                ' The cast fails with InvalidCastException if element 0 is not this array type.
                Return CType(Me.resultsField(0),DescribeDataCategoryGroupStructureResult())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class describeKnowledgeSettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 0 holds a single KnowledgeSettings object.
        ''' </summary>
        Private resultsField() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.resultsField = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As KnowledgeSettings
            Get
                ' Guard shared by every completed-event class in this file: an error or
                ' cancellation turns reading Result into an exception.
                Me.RaiseExceptionIfNecessary
                ' Casts and returns element 0. As elsewhere, results must contain at least one
                ' element, or the index throws before the cast.
                Return CType(Me.resultsField(0),KnowledgeSettings)
            End Get
        End Property
    End Class
    
End Namespace
