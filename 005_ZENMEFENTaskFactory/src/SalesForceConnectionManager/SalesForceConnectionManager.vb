' Connection manager that stores SalesForce login, timeout and proxy settings and saves them to
' package XML. AcquireConnection hands out SalesForceConnection objects built from those settings.
' PropertyPersister builds and parses the settings as a connection string, while the two passwords
' are saved as separate sensitive child elements. Callers receive a connection that is not yet
' logged in and must call Connect. With reuse on, the same connection is returned every time; the
' user name, server URL, password and timeout setters also update it, while proxy changes affect
' only connections created later.
Imports System.Xml
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Runtime
Imports GarbeNix.Common.Wrappers

Namespace SalesForceConnectionManager

    <Microsoft.SqlServer.Dts.Runtime.DtsConnection(ConnectionType:="SALESFORCE", _
        Description:="Task Factory Connection manager for SalesForce.com [Deprecated]", _
        DisplayName:="Task Factory SalesForce.com Connection Manager", _
        LocalizationType:=GetType(SalesForceConnectionManager), _
        ConnectionContact:="Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.example-software.example;support@example-software.example", _
        UITypeName:="ZENMEFEN.TaskFactory.SalesForceConnectionManager.UI.SalesForceConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class SalesForceConnectionManager
        Inherits ConnectionManagerBase
        Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist, ISalesForceConnectionManager

        ''' <summary>
        ''' Cached connection; replaced on every AcquireConnection call when reuse is off.
        ''' </summary>
        Private mConnection As SalesForceConnection
        Private mUseProxy As Boolean = False
        Private mProxyHost As String = String.Empty
        Private mProxyPort As Integer = 0
        Private mProxyUserName As String = String.Empty
        Private mProxyPassword As String = String.Empty
        Private mProxyDomain As String = String.Empty
        Private mUserName As String = String.Empty
        Private mServerURL As String = String.Empty
        Private mProxyAuthorizationScheme As GarbeNix.Common.Wrappers.AuthorizationScheme = 0
        Private mPassword As String = String.Empty
        Private mTimeout As Integer = 60
        Private mReuseConnectionAcrossAllTasks As Boolean = True

        Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, _
         ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) _
         Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML

            Dim myName As String = Me.GetType().Name

            ' The persisted element must be named after the runtime type, or loading fails.
            If node.Name <> myName Then
                Throw New Exception("Persisted element is not of type " & myName)
            End If
            'read old version    
            Dim connectionString As String = node.GetAttribute("ConnectionString", "")
            ' A non-empty ConnectionString attribute goes through the ConnectionString setter,
            ' which parses it into the properties. Only when it is missing or empty does
            ' PropertyPersister read the properties from the node.
            If Not String.IsNullOrEmpty(connectionString) Then
                ' This is an old package, so pull the connnection string and set thas as the ConnectionString.  This will
                '  cause the property to be loaded from the existing connection string.
                Me.ConnectionString = connectionString
            Else
                ' This is a newer package,
                Call PropertyPersister.LoadFromXML(Me, node, infoEvents)
            End If

            ' Password child elements are read last, so they override any password parsed from the
            ' connection string.
            For Each childNode As XmlNode In node.ChildNodes
                If childNode.Name = "Password" Then
                    mPassword = childNode.InnerText
                End If
                If childNode.Name = "ProxyPassword" Then
                    mProxyPassword = childNode.InnerText
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes one element named after the type, with the connection string as an attribute.
        ''' Passwords are added only when non-empty, as sensitive child elements built by the shared
        ''' helper.
        ''' </summary>
        Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, _
         ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) _
         Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML

            Dim myName As String = Me.GetType().Name
            Dim node As XmlElement = doc.CreateElement(String.Empty, myName, String.Empty)
            doc.AppendChild(node)
            Dim attr As XmlAttribute = doc.CreateAttribute("ConnectionString")
            attr.Value = Me.ConnectionString
            node.Attributes.Append(attr)

            If Not String.IsNullOrEmpty(mPassword) Then
                node.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "Password", mPassword))
            End If
            If Not String.IsNullOrEmpty(mProxyPassword) Then
                node.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", mProxyPassword))
            End If

        End Sub

        Public Overrides Function AcquireConnection(ByVal txn As Object) As Object

            ' A new connection is built when none exists or reuse is off; otherwise the existing
            ' one is returned with its current settings and any live session.
            If mConnection Is Nothing OrElse ReuseConnectionAcrossAllTasks = False Then

                ' IsNet45Installed decides the request path and TLS setting the connection's
                ' service will use.
                mConnection = New SalesForceConnection(ZENMEFEN.TaskFactory.SharedMethods.IsNet45Installed)
                With mConnection
                    .Password = mPassword
                    .Timeout = mTimeout
                    .UserName = mUserName
                    .ServerURL = mServerURL

                    ' Proxy values are copied only when UseProxy is on; otherwise the new
                    ' connection keeps its own empty proxy defaults.
                    If mUseProxy Then
                        mConnection.ProxyAuthorizationScheme = mProxyAuthorizationScheme
                        mConnection.UseProxy = True
                        mConnection.ProxyHost = mProxyHost
                        mConnection.ProxyPassword = mProxyPassword
                        mConnection.ProxyPort = mProxyPort
                        mConnection.ProxyUserName = mProxyUserName
                        mConnection.ProxyDomain = mProxyDomain
                    End If
                End With
            End If

            ' The returned connection is not logged in until the caller runs Connect.
            Return mConnection

        End Function

        ''' <summary>
        ''' The getter builds the string from the current properties; the setter stores it on the
        ''' base and parses it back into the properties.
        ''' </summary>
        Public Overrides Property ConnectionString() As String

            Get
                Return PropertyPersister.PersistObjectToConnectionString(Me)
            End Get
            Set(ByVal value As String)
                MyBase.ConnectionString = value
                Me.HydrateObjectWithConnectionString(value)
            End Set
        End Property

        ''' <summary>
        ''' An empty string changes nothing. Timeout, Username, UseProxy, ProxyHost, ServerURL and
        ''' ProxyUserName are always assigned, falling back to 60, False or an empty string when a
        ''' key is missing. The other keys apply only when present and non-blank, so a string
        ''' without ProxyPort keeps the current port.
        ''' </summary>
        Private Sub HydrateObjectWithConnectionString(ByVal value As String)

            If Not (String.IsNullOrEmpty(value)) Then
                Me.Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "Timeout", 60))
                ' Assigned through the Username setter, so an already cached connection receives
                ' the new user name as well.
                Me.Username = PropertyPersister.GetValueFromConnectionString(value, "Username", "")
                Me.UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(value, "UseProxy", False))
                Me.ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "")
                Me.ServerURL = PropertyPersister.GetValueFromConnectionString(value, "ServerURL", "")

                ' Convert.ToInt32 throws if the stored port text is not numeric.
                If PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", "").Trim().Length > 0 Then
                    Me.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", ""))
                End If

                Me.ProxyUserName = PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName", "")

                If PropertyPersister.GetValueFromConnectionString(value, "ReuseConnectionAcrossAllTasks", "").Trim().Length > 0 Then
                    Me.ReuseConnectionAcrossAllTasks = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "ReuseConnectionAcrossAllTasks", ""))
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "ProxyDomain", "").Trim().Length > 0 Then
                    Me.ProxyDomain = PropertyPersister.GetValueFromConnectionString(value, "ProxyDomain", "")
                End If

                ' Passwords go straight to the fields, bypassing the setters, so an already cached
                ' connection keeps the password it had.
                If PropertyPersister.GetValueFromConnectionString(value, "Password", "").Trim().Length > 0 Then
                    Me.mPassword = PropertyPersister.GetValueFromConnectionString(value, "Password", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "").Trim().Length > 0 Then
                    Me.mProxyPassword = PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "ProxyAuthorizationScheme", "").Trim().Length > 0 Then
                    Me.ProxyAuthorizationScheme = CType(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "ProxyAuthorizationScheme", 0), GarbeNix.Common.Wrappers.AuthorizationScheme)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Checks the username, then the password, then the proxy host when UseProxy is on. The
        ''' first missing value fires an error and returns Canceled; otherwise the base result is
        ''' returned.
        ''' </summary>
        Public Overrides Function Validate(ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult

            If mUserName.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager", "A username has not been entered.", "", 0)
                Return DTSExecResult.Canceled
            End If

            If mPassword.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager", "A password has not been entered.", "", 0)
                Return DTSExecResult.Canceled
            End If

            If mUseProxy Then
                If mProxyHost.Length = 0 Then
                    infoEvents.FireError(0, "SalesForceConnectionManager", "A proxy host has not been entered.", "", 0)
                    Return DTSExecResult.Canceled
                End If
            End If

            Return MyBase.Validate(infoEvents)

        End Function

        <TaskProperty()> _
        Public Property ProxyAuthorizationScheme() As GarbeNix.Common.Wrappers.AuthorizationScheme
            Get
                Return mProxyAuthorizationScheme
            End Get
            Set(value As GarbeNix.Common.Wrappers.AuthorizationScheme)
                mProxyAuthorizationScheme = value
            End Set
        End Property

        ''' <summary>
        ''' The setter mirrors the value onto the cached connection so its next login uses it.
        ''' </summary>
        <TaskProperty()> _
        Public Property Username() As String
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                mUserName = value
                If mConnection IsNot Nothing Then
                    mConnection.UserName = value
                End If
            End Set
        End Property

        <TaskProperty()> _
        Public Property ServerURL() As String
            Get
                Return mServerURL
            End Get
            Set(ByVal value As String)
                mServerURL = value
                If mConnection IsNot Nothing Then
                    mConnection.ServerURL = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' No getter exists; GetPassword returns the value through ISalesForceConnectionManager.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)> _
        Public WriteOnly Property Password() As String
            Set(ByVal value As String)
                mPassword = value
                If mConnection IsNot Nothing Then
                    mConnection.Password = value
                End If
            End Set
        End Property

        Public Function GetPassword() As String Implements ISalesForceConnectionManager.GetPassword
            Return mPassword
        End Function

        ''' <summary>
        ''' In seconds, and mirrored onto the cached connection like Username.
        ''' </summary>
        <TaskProperty()> _
        Public Property Timeout() As Integer
            Get
                Return mTimeout
            End Get
            Set(ByVal value As Integer)
                mTimeout = value
                If mConnection IsNot Nothing Then
                    mConnection.Timeout = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' This and the other proxy setters update only this manager; a cached connection keeps its
        ''' proxy values until AcquireConnection builds a new one.
        ''' </summary>
        <TaskProperty()> _
        Public Property UseProxy() As Boolean
            Get
                Return mUseProxy
            End Get
            Set(ByVal value As Boolean)
                mUseProxy = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property ProxyHost() As String
            Get
                Return mProxyHost
            End Get
            Set(ByVal value As String)
                mProxyHost = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property ProxyUserName() As String
            Get
                Return mProxyUserName
            End Get
            Set(ByVal value As String)
                mProxyUserName = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property ProxyDomain() As String
            Get
                Return mProxyDomain
            End Get
            Set(value As String)
                mProxyDomain = value
            End Set
        End Property

        ''' <summary>
        ''' Write-only like Password; GetProxyPassword is the read path.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)> _
        Public WriteOnly Property ProxyPassword() As String
            Set(ByVal value As String)
                mProxyPassword = value
            End Set
        End Property

        Public Function GetProxyPassword() As String Implements ISalesForceConnectionManager.GetProxyPassword
            Return mProxyPassword
        End Function

        <TaskProperty()> _
        Public Property ProxyPort() As Integer
            Get
                Return mProxyPort
            End Get
            Set(ByVal value As Integer)
                mProxyPort = value
            End Set
        End Property

        ''' <summary>
        ''' Read on every AcquireConnection call; turning it off makes each later call build a new
        ''' connection.
        ''' </summary>
        <TaskProperty()> _
        Public Property ReuseConnectionAcrossAllTasks() As Boolean
            Get
                Return mReuseConnectionAcrossAllTasks
            End Get
            Set(ByVal value As Boolean)
                mReuseConnectionAcrossAllTasks = value
            End Set
        End Property

    End Class
End Namespace
