' Declares the callback delegates and XML-serializable enums used by a SOAP client for the partner
' namespace, plus, in a second namespace, an interface that supplies passwords. Each delegate has
' the standard sender-and-arguments shape, so a caller can subscribe to the completion event of an
' asynchronous operation and read that operation's own event-argument type. The enums map .NET
' member names to the exact text that appears in the SOAP XML, so messages can be read and written
' through XmlSerializer.
Namespace SalesForce.Service

    ''' <summary>
    ''' The signature pairs an Object sender with a type-specific argument class, so each handler is
    ''' tied to exactly one operation's completion arguments.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub renderEmailTemplateCompletedEventHandler(ByVal sender As Object, ByVal e As renderEmailTemplateCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub resetPasswordCompletedEventHandler(ByVal sender As Object, ByVal e As resetPasswordCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub retrieveCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub retrieveQuickActionTemplatesCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveQuickActionTemplatesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub searchCompletedEventHandler(ByVal sender As Object, ByVal e As searchCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub sendEmailCompletedEventHandler(ByVal sender As Object, ByVal e As sendEmailCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub sendEmailMessageCompletedEventHandler(ByVal sender As Object, ByVal e As sendEmailMessageCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub setPasswordCompletedEventHandler(ByVal sender As Object, ByVal e As setPasswordCompletedEventArgs)

    ''' <summary>
    ''' XmlSerializer writes and reads members of this enum by the XmlEnum text, not by the integer
    ''' value, so renaming a member is harmless but changing an XmlEnum string breaks matching with
    ''' incoming XML.
    ''' </summary>
    <System.Serializable(),
     System.Xml.Serialization.XmlType([Namespace]:="urn:partner.soap.sforce.com"),
     System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Enum soapType As Integer
        ''' <summary>
        ''' The prefixed form such as "tns:ID" must match the incoming text character for character;
        ''' for example, an unprefixed "ID" would not parse to tnsID.
        ''' </summary>
        <System.Xml.Serialization.XmlEnum("tns:ID")>
        tnsID = 0
        <System.Xml.Serialization.XmlEnum("xsd:base64Binary")>
        xsdbase64Binary = 1
        <System.Xml.Serialization.XmlEnum("xsd:boolean")>
        xsdboolean = 2
        <System.Xml.Serialization.XmlEnum("xsd:double")>
        xsddouble = 3
        <System.Xml.Serialization.XmlEnum("xsd:int")>
        xsdint = 4
        <System.Xml.Serialization.XmlEnum("xsd:string")>
        xsdstring = 5
        <System.Xml.Serialization.XmlEnum("xsd:date")>
        xsddate = 6
        <System.Xml.Serialization.XmlEnum("xsd:dateTime")>
        xsddateTime = 7
        <System.Xml.Serialization.XmlEnum("xsd:time")>
        xsdtime = 8
        <System.Xml.Serialization.XmlEnum("tns:location")>
        tnslocation = 9
        ''' <summary>
        ''' "tns:address" and "urn:address" are different strings, so they need separate members;
        ''' text with either prefix then deserializes to a distinct value.
        ''' </summary>
        <System.Xml.Serialization.XmlEnum("tns:address")>
        tnsaddress = 10
        <System.Xml.Serialization.XmlEnum("urn:address")>
        urnaddress = 11
        <System.Xml.Serialization.XmlEnum("xsd:anyType")>
        xsdanyType = 12
        <System.Xml.Serialization.XmlEnum("urn:RelationshipReferenceTo")>
        urnRelationshipReferenceTo = 13
        <System.Xml.Serialization.XmlEnum("urn:SearchLayoutFieldsDisplayed")>
        urnSearchLayoutFieldsDisplayed = 14
        <System.Xml.Serialization.XmlEnum("urn:SearchLayoutField")>
        urnSearchLayoutField = 15
        <System.Xml.Serialization.XmlEnum("urn:SearchLayoutButtonsDisplayed")>
        urnSearchLayoutButtonsDisplayed = 16
        <System.Xml.Serialization.XmlEnum("urn:SearchLayoutButton")>
        urnSearchLayoutButton = 17
        <System.Xml.Serialization.XmlEnum("urn:RecordTypesSupported")>
        urnRecordTypesSupported = 18
    End Enum

    ''' <summary>
    ''' Without XmlEnum attributes, these members serialize by their own names, so the XML text is
    ''' "and" or "or".
    ''' </summary>
    <System.Serializable(),
     System.Xml.Serialization.XmlType([Namespace]:="urn:partner.soap.sforce.com"),
     System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Enum soqlConjunction As Integer
        ''' <summary>
        ''' Square brackets escape VB keywords, so the member is named And, and its serialized name
        ''' stays lowercase "and".
        ''' </summary>
        [and] = 0
        [or] = 1
    End Enum

    ''' <summary>
    ''' As in soqlConjunction, the XML text is each member name exactly as written, so a case change
    ''' here changes the wire value.
    ''' </summary>
    <System.Serializable(),
     System.Xml.Serialization.XmlType([Namespace]:="urn:partner.soap.sforce.com"),
     System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Enum soqlOperator As Integer
        equals = 0
        excludes = 1
        greaterThan = 2
        greaterThanOrEqualTo = 3
        ''' <summary>
        ''' "in" and "like" are VB keywords and are bracketed for the same reason as the conjunction
        ''' members.
        ''' </summary>
        [in] = 4
        includes = 5
        lessThan = 6
        lessThanOrEqualTo = 7
        [like] = 8
        notEquals = 9
        notIn = 10
        within = 11
    End Enum

    ''' <summary>
    ''' These three handlers follow the same sender-plus-typed-arguments pattern as the delegates
    ''' above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub undeleteCompletedEventHandler(ByVal sender As Object, ByVal e As undeleteCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub updateCompletedEventHandler(ByVal sender As Object, ByVal e As updateCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("wsdl", "2.0.50727.3038")>
    Public Delegate Sub upsertCompletedEventHandler(ByVal sender As Object, ByVal e As upsertCompletedEventArgs)

End Namespace


Namespace SalesForceConnectionManager
    ''' <summary>
    ''' Implementers return the account password and the proxy password as plain strings when asked.
    ''' </summary>
    Public Interface ISalesForceConnectionManager
        Function GetPassword() As String
        Function GetProxyPassword() As String

    End Interface
End Namespace
