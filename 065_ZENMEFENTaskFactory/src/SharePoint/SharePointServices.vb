Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

' The SharePoint web service references (Authentication.asmx, Lists.asmx, Views.asmx, Copy.asmx)
' that SharePointConnection derives its clients from. Only the operations it calls are declared;
' each is a plain SOAP call to Url. No SharePoint server is reachable from this machine.
Namespace SharePoint

    Public Enum LoginErrorCode
        NoError
        NotInFormsAuthenticationMode
        PasswordNotMatch
    End Enum

    <Serializable(), XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>
    Public Class LoginResult
        Public Property CookieName As String
        Public Property ErrorCode As LoginErrorCode
        Public Property TimeoutSeconds As Integer
    End Class

    <System.Diagnostics.DebuggerStepThrough(),
     System.ComponentModel.DesignerCategory("code"),
     WebServiceBinding(Name:="AuthenticationSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>
    Public Class Authentication
        Inherits SoapHttpClientProtocol

        <SoapDocumentMethod("http://schemas.microsoft.com/sharepoint/soap/Login", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function Login(ByVal username As String, ByVal password As String) As LoginResult
            Dim results() As Object = Me.Invoke("Login", New Object() {username, password})
            Return CType(results(0), LoginResult)
        End Function
    End Class

    Namespace Lists
        <System.Diagnostics.DebuggerStepThrough(),
         System.ComponentModel.DesignerCategory("code"),
         WebServiceBinding(Name:="ListsSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>
        Public Class Lists
            Inherits SoapHttpClientProtocol

            <SoapDocumentMethod("http://schemas.microsoft.com/sharepoint/soap/GetListCollection", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
            Public Function GetListCollection() As XmlNode
                Dim results() As Object = Me.Invoke("GetListCollection", New Object(-1) {})
                Return CType(results(0), XmlNode)
            End Function

            <SoapDocumentMethod("http://schemas.microsoft.com/sharepoint/soap/GetListAndView", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
            Public Function GetListAndView(ByVal listName As String, ByVal viewName As String) As XmlNode
                Dim results() As Object = Me.Invoke("GetListAndView", New Object() {listName, viewName})
                Return CType(results(0), XmlNode)
            End Function

            <SoapDocumentMethod("http://schemas.microsoft.com/sharepoint/soap/GetListItems", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
            Public Function GetListItems(ByVal listName As String, ByVal viewName As String, ByVal query As XmlNode, ByVal viewFields As XmlNode, ByVal rowLimit As String, ByVal queryOptions As XmlNode, ByVal webID As String) As XmlNode
                Dim results() As Object = Me.Invoke("GetListItems", New Object() {listName, viewName, query, viewFields, rowLimit, queryOptions, webID})
                Return CType(results(0), XmlNode)
            End Function

            <SoapDocumentMethod("http://schemas.microsoft.com/sharepoint/soap/UpdateListItems", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
            Public Function UpdateListItems(ByVal listName As String, ByVal updates As XmlNode) As XmlNode
                Dim results() As Object = Me.Invoke("UpdateListItems", New Object() {listName, updates})
                Return CType(results(0), XmlNode)
            End Function

            <SoapDocumentMethod("http://schemas.microsoft.com/sharepoint/soap/GetAttachmentCollection", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
            Public Function GetAttachmentCollection(ByVal listName As String, ByVal listItemID As String) As XmlNode
                Dim results() As Object = Me.Invoke("GetAttachmentCollection", New Object() {listName, listItemID})
                Return CType(results(0), XmlNode)
            End Function
        End Class
    End Namespace

    Namespace Views
        <System.Diagnostics.DebuggerStepThrough(),
         System.ComponentModel.DesignerCategory("code"),
         WebServiceBinding(Name:="ViewsSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>
        Public Class Views
            Inherits SoapHttpClientProtocol

            <SoapDocumentMethod("http://schemas.microsoft.com/sharepoint/soap/GetViewCollection", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
            Public Function GetViewCollection(ByVal listName As String) As XmlNode
                Dim results() As Object = Me.Invoke("GetViewCollection", New Object() {listName})
                Return CType(results(0), XmlNode)
            End Function
        End Class
    End Namespace

    Namespace CopyService
        ''' <summary>
        ''' Copy.asmx. SharePointConnection downloads files with a plain HTTP client instead, so no
        ''' operation of it is called.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough(),
         System.ComponentModel.DesignerCategory("code"),
         WebServiceBinding(Name:="CopySoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>
        Public Class Copy
            Inherits SoapHttpClientProtocol
        End Class
    End Namespace

End Namespace
