Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

' The client class and the data types of the Salesforce partner SOAP service reference that the
' rest of this folder (headers, enums, event arguments) belongs to. Only the operations and the
' members that the connection manager, source, destination and editors use are declared. Each
' operation is a plain SOAP call to Url; no such service is reachable from this machine.
Namespace SalesForce.Service

    <System.Diagnostics.DebuggerStepThrough(),
     System.ComponentModel.DesignerCategory("code"),
     WebServiceBinding(Name:="SoapBinding", [Namespace]:="urn:partner.soap.sforce.com")>
    Partial Public Class SforceService
        Inherits SoapHttpClientProtocol

        Public SessionHeaderValue As SessionHeader
        Public QueryOptionsValue As QueryOptions
        Public AllOrNoneHeaderValue As AllOrNoneHeader
        Public AssignmentRuleHeaderValue As AssignmentRuleHeader

        Public Sub New()
            MyBase.New()
            Me.Url = "https://login.salesforce.com/services/Soap/u/37.0"
        End Sub

        <SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function login(ByVal username As String, ByVal password As String) As <XmlElement("result")> LoginResult
            Dim results() As Object = Me.Invoke("login", New Object() {username, password})
            Return CType(results(0), LoginResult)
        End Function

        <SoapHeader("SessionHeaderValue"), SoapHeader("QueryOptionsValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function query(ByVal queryString As String) As <XmlElement("result")> QueryResult
            Dim results() As Object = Me.Invoke("query", New Object() {queryString})
            Return CType(results(0), QueryResult)
        End Function

        <SoapHeader("SessionHeaderValue"), SoapHeader("QueryOptionsValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function queryAll(ByVal queryString As String) As <XmlElement("result")> QueryResult
            Dim results() As Object = Me.Invoke("queryAll", New Object() {queryString})
            Return CType(results(0), QueryResult)
        End Function

        <SoapHeader("SessionHeaderValue"), SoapHeader("QueryOptionsValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function queryMore(ByVal queryLocator As String) As <XmlElement("result")> QueryResult
            Dim results() As Object = Me.Invoke("queryMore", New Object() {queryLocator})
            Return CType(results(0), QueryResult)
        End Function

        <SoapHeader("SessionHeaderValue"), SoapHeader("AllOrNoneHeaderValue"), SoapHeader("AssignmentRuleHeaderValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function create(<XmlElement("sObjects")> ByVal sObjects() As sObject) As <XmlElement("result")> SaveResult()
            Dim results() As Object = Me.Invoke("create", New Object() {sObjects})
            Return CType(results(0), SaveResult())
        End Function

        <SoapHeader("SessionHeaderValue"), SoapHeader("AllOrNoneHeaderValue"), SoapHeader("AssignmentRuleHeaderValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function update(<XmlElement("sObjects")> ByVal sObjects() As sObject) As <XmlElement("result")> SaveResult()
            Dim results() As Object = Me.Invoke("update", New Object() {sObjects})
            Return CType(results(0), SaveResult())
        End Function

        <SoapHeader("SessionHeaderValue"), SoapHeader("AllOrNoneHeaderValue"), SoapHeader("AssignmentRuleHeaderValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function upsert(ByVal externalIDFieldName As String, <XmlElement("sObjects")> ByVal sObjects() As sObject) As <XmlElement("result")> UpsertResult()
            Dim results() As Object = Me.Invoke("upsert", New Object() {externalIDFieldName, sObjects})
            Return CType(results(0), UpsertResult())
        End Function

        <SoapHeader("SessionHeaderValue"), SoapHeader("AllOrNoneHeaderValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function delete(<XmlElement("ids")> ByVal ids() As String) As <XmlElement("result")> DeleteResult()
            Dim results() As Object = Me.Invoke("delete", New Object() {ids})
            Return CType(results(0), DeleteResult())
        End Function

        <SoapHeader("SessionHeaderValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function describeSObject(ByVal sObjectType As String) As <XmlElement("result")> DescribeSObjectResult
            Dim results() As Object = Me.Invoke("describeSObject", New Object() {sObjectType})
            Return CType(results(0), DescribeSObjectResult)
        End Function

        <SoapHeader("SessionHeaderValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function describeGlobal() As <XmlElement("result")> DescribeGlobalResult
            Dim results() As Object = Me.Invoke("describeGlobal", New Object(-1) {})
            Return CType(results(0), DescribeGlobalResult)
        End Function

        <SoapHeader("SessionHeaderValue"),
         SoapDocumentMethod("", RequestNamespace:="urn:partner.soap.sforce.com", ResponseNamespace:="urn:partner.soap.sforce.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function getUserInfo() As <XmlElement("result")> GetUserInfoResult
            Dim results() As Object = Me.Invoke("getUserInfo", New Object(-1) {})
            Return CType(results(0), GetUserInfoResult)
        End Function
    End Class

    ''' <summary>
    ''' One record. Field values travel as the XML elements in Any; type names the object.
    ''' </summary>
    <Serializable(), XmlType([Namespace]:="urn:sobject.partner.soap.sforce.com")>
    Public Class sObject
        Public Property type As String
        <XmlElement("fieldsToNull", IsNullable:=True)>
        Public Property fieldsToNull As String()
        <XmlElement(IsNullable:=True)>
        Public Property Id As String
        <XmlAnyElement()>
        Public Property Any As XmlElement()
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class QueryResult
        Public Property done As Boolean
        <XmlElement(IsNullable:=True)>
        Public Property queryLocator As String
        <XmlElement("records", IsNullable:=True)>
        Public Property records As sObject()
        Public Property size As Integer
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class [Error]
        <XmlElement("fields")>
        Public Property fields As String()
        Public Property message As String
        Public Property statusCode As String
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class SaveResult
        <XmlElement("errors")>
        Public Property errors As [Error]()
        <XmlElement(IsNullable:=True)>
        Public Property id As String
        Public Property success As Boolean
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class UpsertResult
        Public Property created As Boolean
        <XmlElement("errors")>
        Public Property errors As [Error]()
        <XmlElement(IsNullable:=True)>
        Public Property id As String
        Public Property success As Boolean
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class DeleteResult
        <XmlElement("errors", IsNullable:=True)>
        Public Property errors As [Error]()
        <XmlElement(IsNullable:=True)>
        Public Property id As String
        Public Property success As Boolean
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class UndeleteResult
        <XmlElement("errors")>
        Public Property errors As [Error]()
        <XmlElement(IsNullable:=True)>
        Public Property id As String
        Public Property success As Boolean
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum fieldType
        [string]
        picklist
        multipicklist
        combobox
        reference
        base64
        [boolean]
        currency
        textarea
        int
        [double]
        percent
        phone
        id
        [date]
        datetime
        time
        url
        email
        encryptedstring
        datacategorygroupreference
        location
        address
        anyType
        complexvalue
        [long]
    End Enum

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class PicklistEntry
        Public Property active As Boolean
        Public Property defaultValue As Boolean
        <XmlElement(IsNullable:=True)>
        Public Property label As String
        Public Property value As String
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class Field
        Public Property byteLength As Integer
        Public Property createable As Boolean
        Public Property custom As Boolean
        Public Property digits As Integer
        Public Property externalId As Boolean
        Public Property filterable As Boolean
        Public Property label As String
        Public Property length As Integer
        Public Property name As String
        Public Property nameField As Boolean
        Public Property nillable As Boolean
        <XmlElement("picklistValues")>
        Public Property picklistValues As PicklistEntry()
        Public Property precision As Integer
        <XmlElement("referenceTo", IsNullable:=True)>
        Public Property referenceTo As String()
        Public Property relationshipName As String
        Public Property restrictedPicklist As Boolean
        Public Property scale As Integer
        Public Property soapType As soapType
        Public Property type As fieldType
        Public Property updateable As Boolean
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class DescribeSObjectResult
        Public Property activateable As Boolean
        Public Property createable As Boolean
        Public Property custom As Boolean
        Public Property deletable As Boolean
        <XmlElement("fields", IsNullable:=True)>
        Public Property fields As Field()
        Public Property label As String
        Public Property name As String
        Public Property queryable As Boolean
        Public Property replicateable As Boolean
        Public Property retrieveable As Boolean
        Public Property searchable As Boolean
        Public Property undeletable As Boolean
        Public Property updateable As Boolean
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class DescribeGlobalSObjectResult
        Public Property createable As Boolean
        Public Property custom As Boolean
        Public Property label As String
        Public Property name As String
        Public Property queryable As Boolean
        Public Property updateable As Boolean
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class DescribeGlobalResult
        Public Property encoding As String
        Public Property maxBatchSize As Integer
        <XmlElement("sobjects")>
        Public Property sobjects As DescribeGlobalSObjectResult()
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class LimitInfo
        Public Property current As Integer
        Public Property limit As Integer
        Public Property type As String
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class PackageVersion
        Public Property majorNumber As Integer
        Public Property minorNumber As Integer
        Public Property [namespace] As String
    End Class

    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")>
    Public Class OwnerChangeOption
        Public Property type As ownerChangeOptionType
        Public Property execute As Boolean
    End Class

    ' Result types of operations that this code does not call. They are named by the generated
    ' event arguments and carry no members here.
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class GetDeletedResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class GetUpdatedResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class SearchResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class GetServerTimestampResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class SetPasswordResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class ResetPasswordResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class ProcessResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class SendEmailResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class RenderEmailTemplateResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class PerformQuickActionResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class DescribeQuickActionResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class DescribeAvailableQuickActionResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class QuickActionTemplateResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class DescribeNounResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class LeadConvertResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class InvalidateSessionsResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class DescribeDataCategoryGroupResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class DescribeDataCategoryGroupStructureResult : End Class
    <Serializable(), XmlType([Namespace]:="urn:partner.soap.sforce.com")> Public Class KnowledgeSettings : End Class

    Public Class retrieveCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As sObject()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), sObject())
            End Get
        End Property
    End Class

    Public Class undeleteCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As UndeleteResult()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), UndeleteResult())
            End Get
        End Property
    End Class

    Public Class updateCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As SaveResult()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), SaveResult())
            End Get
        End Property
    End Class

    Public Class upsertCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As UpsertResult()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), UpsertResult())
            End Get
        End Property
    End Class

End Namespace
