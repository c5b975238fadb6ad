' Keeps the settings for a Salesforce connection in an Integration Services package and hands out
' a SalesForceConnection built from them. Most settings round-trip through a connection string
' that PropertyPersister produces and parses. SaveToXML also writes the password and proxy
' password as child elements, and LoadFromXML reads them after the connection string, so those
' elements take precedence. AcquireConnection builds the connection from the private fields and
' caches it. Some setters also push their value into the cached connection; the rest take effect
' only when a new connection is built.
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Runtime

Namespace SalesForceConnectionManager

    ''' <summary>
    ''' The SALESFORCE connection type is the key packages use to pick this manager, and the
    ''' designer loads the editor from the assembly-qualified UI type name given here.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Never)>
    <DtsConnection(DisplayName:="Task Factory SalesForce.com Connection Manager",
        ConnectionType:="SALESFORCE", LocalizationType:=GetType(SalesForceConnectionManager),
        ConnectionContact:="GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.tfvendor.example;support@tfvendor.example",
        Description:="Task Factory Connection manager for SalesForce.com [Deprecated]",
        UITypeName:="ZENMEFEN.TaskFactory.SalesForceConnectionManager.UI.SalesForceConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")>
    Public Class SalesForceConnectionManager
        Inherits ConnectionManagerBase
        Implements IDTSComponentPersist
        Implements ISalesForceConnectionManager


        ''' <summary>
        ''' Holds the connection cached by AcquireConnection and stays Nothing until the first call.
        ''' The Username, ServerURL, Password and Timeout setters also update it in place.
        ''' </summary>
        Private _sfconnection As SalesForceConnection

        Private _useproxy As Boolean = False
        Private _proxyhost As String = String.Empty
        Private _proxyport As Integer = 0
        Private _proxyusername As String = String.Empty
        Private _proxypassword As String = String.Empty
        Private _proxydomain As String = String.Empty
        Private _username As String = String.Empty
        Private _serverurl As String = String.Empty
        Private _password As String = String.Empty
        ''' <summary>
        ''' Holds the proxy authorization scheme behind ProxyAuthorizationScheme; it is copied to a
        ''' new connection only when proxy use is on.
        ''' </summary>
        Private _protocol As GarbeNix.Common.Wrappers.AuthorizationScheme
        Private _proxyauth As String = String.Empty
        ''' <summary>
        ''' This 60 matches the fallback that SetPropertiesFromConnectionString uses when the
        ''' Timeout key is missing.
        ''' </summary>
        Private _timeout As Integer = 60
        ''' <summary>
        ''' Defaults to True, so every AcquireConnection call after the first returns the same
        ''' instance.
        ''' </summary>
        Private _reuseConnectionAcrossAllTasks As Boolean = True

        ''' <summary>
        ''' Restores state from an element that SaveToXML wrote. It prefers the ConnectionString
        ''' attribute and falls back to PropertyPersister when that attribute is empty.
        ''' </summary>
        Public Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            Dim dtsTypeName As String = [GetType]().Name

            'validate task element
            If (Not node.Name.Equals(dtsTypeName)) Then
                ' The name check throws before any field changes, so a mismatched element leaves
                ' the manager untouched.
                Throw New Exception(String.Concat("Persisted element is not of type ", dtsTypeName))
            End If

            Dim connectionString As String = node.GetAttribute("ConnectionString", "")
            ' An empty attribute means the element was written without a connection string, so
            ' PropertyPersister reads the properties from the element itself.
            If Not String.IsNullOrEmpty(connectionString) Then
                Me.ConnectionString = connectionString
            Else
                'For backwards compatibility
                PropertyPersister.LoadFromXML(Me, node, infoEvents)
            End If

            ' This loop runs after the connection string is applied, so a Password or
            ' ProxyPassword child overrides any value taken from it. An absent child leaves the
            ' field as it was.
            For Each xmlNode As System.Xml.XmlNode In node.ChildNodes
                If xmlNode.Name = "Password" Then
                    _password = xmlNode.InnerText
                End If
                If xmlNode.Name = "ProxyPassword" Then
                    _proxypassword = xmlNode.InnerText
                End If
            Next

        End Sub

        Public Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
            Dim dtsTypeName As String = [GetType]().Name

            ' The element is named after the runtime type so the name check in LoadFromXML accepts
            ' it on reload.
            Dim mainElement As XmlElement = doc.CreateElement(String.Empty, dtsTypeName, String.Empty)
            Dim newNode As XmlNode = doc.AppendChild(mainElement)

            Dim connectionString As XmlAttribute = doc.CreateAttribute("ConnectionString")
            connectionString.Value = Me.ConnectionString
            Dim connectionStringNode As XmlAttribute = mainElement.Attributes.Append(connectionString)

            ' An empty password writes no element, so on reload the field keeps whatever the
            ' connection string or an earlier value supplied.
            If Not String.IsNullOrEmpty(_password) Then
                Dim passNode As XmlNode = mainElement.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "Password", _password))
            End If
            If Not String.IsNullOrEmpty(_proxypassword) Then
                Dim proxyPassNode As XmlNode = mainElement.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", _proxypassword))
            End If


        End Sub

        Public Overrides Function AcquireConnection(txn As Object) As Object

            ' A new connection is built when none is cached or when reuse is off. For example,
            ' with reuse True the first call builds the connection and later calls return it
            ' unchanged, even if proxy settings changed meanwhile.
            If _sfconnection Is Nothing OrElse Not Me.ReuseConnectionAcrossAllTasks Then

                _sfconnection = New SalesForceConnection(ZENMEFEN.TaskFactory.SharedMethods.IsNet45Installed())

                With _sfconnection
                    .Password = _password
                    .Timeout = _timeout
                    .UserName = _username
                    .ServerURL = _serverurl
                End With

                ' Proxy values are copied only when UseProxy is on. A later change to any proxy
                ' setter reaches the connection only when a new one is built here.
                If Me._useproxy = True Then
                    _sfconnection.ProxyAuthorizationScheme = _protocol
                    _sfconnection.UseProxy = True
                    _sfconnection.ProxyHost = _proxyhost
                    _sfconnection.ProxyPassword = _proxypassword
                    _sfconnection.ProxyPort = _proxyport
                    _sfconnection.ProxyUserName = _proxyusername
                    _sfconnection.ProxyDomain = _proxydomain
                End If


            End If


            Return _sfconnection

        End Function

        Public Overrides Property ConnectionString As String
            Get
                ' The getter rebuilds the string from the current properties each time, so it
                ' reflects setter changes rather than the last value assigned.
                Return PropertyPersister.PersistObjectToConnectionString(Me)
            End Get
            Set(value As String)
                ' The base value is stored first, then the string is parsed into the individual
                ' properties.
                MyBase.ConnectionString = value
                SetPropertiesFromConnectionString(value)
            End Set
        End Property

        ''' <summary>
        ''' An empty string changes nothing. Timeout, Username, UseProxy, ProxyHost, ServerURL and
        ''' ProxyUserName fall back to defaults when their key is missing. The remaining keys are
        ''' applied only when present and non-blank, so earlier values survive.
        ''' </summary>
        Private Sub SetPropertiesFromConnectionString(connStr As String)
            If Not String.IsNullOrEmpty(connStr) Then
                Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(connStr, "Timeout", 60))
                Username = PropertyPersister.GetValueFromConnectionString(connStr, "Username", "")
                UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(connStr, "UseProxy", False))
                ProxyHost = PropertyPersister.GetValueFromConnectionString(connStr, "ProxyHost", "")
                ServerURL = PropertyPersister.GetValueFromConnectionString(connStr, "ServerURL", "")
                ' For example, "ProxyPort=8080" sets the port to 8080, while a missing or blank
                ' key keeps the previous port. A non-numeric value makes Convert.ToInt32 throw.
                If (PropertyPersister.GetValueFromConnectionString(connStr, "ProxyPort", "").Trim().Length > 0) Then
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connStr, "ProxyPort", ""))
                End If
                ProxyUserName = PropertyPersister.GetValueFromConnectionString(connStr, "ProxyUserName", "")
                If (PropertyPersister.GetValueFromConnectionString(connStr, "ReuseConnectionAcrossAllTasks", "").Trim().Length > 0) Then
                    ReuseConnectionAcrossAllTasks = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connStr, "ReuseConnectionAcrossAllTasks", ""))
                End If
                If (PropertyPersister.GetValueFromConnectionString(connStr, "ProxyDomain", "").Trim().Length > 0) Then
                    ProxyDomain = PropertyPersister.GetValueFromConnectionString(connStr, "ProxyDomain", "")
                End If
                ' This writes the field directly rather than through the Password setter, so an
                ' already cached connection keeps its old password.
                If (PropertyPersister.GetValueFromConnectionString(connStr, "Password", "").Trim().Length > 0) Then
                    _password = PropertyPersister.GetValueFromConnectionString(connStr, "Password", "")
                End If
                If (PropertyPersister.GetValueFromConnectionString(connStr, "ProxyPassword", "").Trim().Length > 0) Then
                    _proxypassword = PropertyPersister.GetValueFromConnectionString(connStr, "ProxyPassword", "")
                End If
                If (PropertyPersister.GetValueFromConnectionString(connStr, "ProxyAuthorizationScheme", "").Trim().Length > 0) Then
                    ' The stored integer is cast to the enum without a range check.
                    ProxyAuthorizationScheme = CType(PropertyPersister.GetValueFromConnectionString(Of Integer)(connStr, "ProxyAuthorizationScheme", 0), GarbeNix.Common.Wrappers.AuthorizationScheme)
                End If
            End If
        End Sub

        Public Overrides Function Validate(infoEvents As IDTSInfoEvents) As DTSExecResult

            ' The checks run in order, and only the first failure is reported: username, then
            ' password, then proxy host, which is required only when UseProxy is on. Each failure
            ' returns Canceled; otherwise the base validation decides.
            If _username.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager", "A username has not been entered.", "", Nothing)
                Return DTSExecResult.Canceled
            ElseIf _password.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager", "A password has not been entered.", "", Nothing)
                Return DTSExecResult.Canceled
            ElseIf _useproxy AndAlso _proxyhost.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager", "A proxy host has not been entered.", "", Nothing)
                Return DTSExecResult.Canceled
            End If

            Return MyBase.Validate(infoEvents)
        End Function

        <TaskProperty>
        Public Property ProxyAuthorizationScheme As GarbeNix.Common.Wrappers.AuthorizationScheme
            Get
                Return _protocol
            End Get
            Set(value As GarbeNix.Common.Wrappers.AuthorizationScheme)
                _protocol = value
            End Set
        End Property

        <TaskProperty>
        Public Property Username As String
            Get
                Return _username
            End Get
            Set(value As String)
                _username = value

                If _sfconnection IsNot Nothing Then
                    _sfconnection.UserName = value
                End If
            End Set
        End Property

        <TaskProperty>
        Public Property ServerURL As String
            Get
                Return _serverurl

            End Get
            Set(value As String)
                _serverurl = value

                If _sfconnection IsNot Nothing Then
                    _sfconnection.ServerURL = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The property is write-only so the designer never displays the value; callers read it
        ''' through GetPassword.
        ''' </summary>
        <PasswordPropertyText(True)>
        Public WriteOnly Property Password As String
            Set(value As String)
                _password = value

                If _sfconnection IsNot Nothing Then
                    _sfconnection.Password = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored password for consumers of ISalesForceConnectionManager, which cannot
        ''' read the write-only property.
        ''' </summary>
        Public Function GetPassword() As String Implements ISalesForceConnectionManager.GetPassword
            Return _password
        End Function

        <TaskProperty>
        Public Property Timeout As Integer
            Get
                Return _timeout
            End Get
            Set(value As Integer)
                _timeout = value

                If _sfconnection IsNot Nothing Then
                    _sfconnection.Timeout = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' Changing this flag does not affect a cached connection; it is read only when
        ''' AcquireConnection builds a new one.
        ''' </summary>
        <TaskProperty>
        Public Property UseProxy As Boolean
            Get
                Return _useproxy
            End Get
            Set(value As Boolean)
                _useproxy = value
            End Set
        End Property

        <TaskProperty>
        Public Property ProxyHost As String
            Get
                Return _proxyhost
            End Get
            Set(value As String)
                _proxyhost = value
            End Set
        End Property

        <TaskProperty>
        Public Property ProxyUserName As String
            Get
                Return _proxyusername
            End Get
            Set(value As String)
                _proxyusername = value
            End Set
        End Property

        <TaskProperty>
        Public Property ProxyDomain As String
            Get
                Return _proxydomain
            End Get
            Set(value As String)
                _proxydomain = value
            End Set
        End Property

        ''' <summary>
        ''' Like Password, the value is write-only, and GetProxyPassword exposes it. Unlike
        ''' Password, the setter does not update a cached connection.
        ''' </summary>
        <PasswordPropertyText(True)>
        Public WriteOnly Property ProxyPassword As String
            Set(value As String)
                _proxypassword = value
            End Set
        End Property

        Public Function GetProxyPassword() As String Implements ISalesForceConnectionManager.GetProxyPassword
            Return _proxypassword
        End Function

        ''' <summary>
        ''' A port of 0 is the default and is passed to the connection unchanged when the proxy is
        ''' on.
        ''' </summary>
        <TaskProperty>
        Public Property ProxyPort As Integer
            Set(value As Integer)
                Me._proxyport = value
            End Set
            Get
                Return Me._proxyport
            End Get
        End Property

        ''' <summary>
        ''' Setting this to False makes each AcquireConnection call replace the cached instance with
        ''' a new connection.
        ''' </summary>
        <TaskProperty>
        Public Property ReuseConnectionAcrossAllTasks As Boolean
            Get
                Return Me._reuseConnectionAcrossAllTasks
            End Get
            Set(value As Boolean)
                Me._reuseConnectionAcrossAllTasks = value
            End Set
        End Property

    End Class

End Namespace
