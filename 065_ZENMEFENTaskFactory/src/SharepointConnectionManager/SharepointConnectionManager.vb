' Implements a SQL Server Integration Services connection manager for SharePoint. It holds server,
' credential, timeout, proxy and deployment settings, and turns them into one cached
' SharePointConnection on demand. Settings go through the connection string: the getter serializes
' the object with PropertyPersister, and the setter parses the string back through
' HydrateObjectWithConnectionString. SaveToXML also writes the two passwords as sensitive child
' elements, and LoadFromXML reads them back after restoring the connection string. Once
' AcquireConnection has built the connection, the username, URL, password and timeout setters push
' changes into it, while the proxy and deployment setters only change fields.
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports ZENMEFEN.TaskFactory.Sharepoint

Namespace SharepointConnectionManager
'Additional attributes for the connection manager class. You can configure the display name, collection name of the connection manager here. You can also change the attribute for the default property and default event
<DtsConnection(ConnectionType:="SharePointTF", _
DisplayName:="TF Sharepoint Connection Manager", _
Description:="Connection manager for Sharepoint", _
ConnectionContact:="Example Data Tools, Inc; Task Factory (c) 2009 - 2016 Example Data Tools, Inc; http://www.datatools.example;support@datatools.example", _
LocalizationType:=GetType(SharepointConnectionManager), _
UITypeName:="ZENMEFEN.TaskFactory.SharepointConnectionManager.UI.SharepointConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")> _
<EditorBrowsable(EditorBrowsableState.Never)>
Public Class SharepointConnectionManager
    Inherits ConnectionManagerBase
    Implements IDTSComponentPersist
    ''' <summary>
    ''' Only LoadFromXML sets this, so it stays Nothing until a package load;
    ''' HydrateObjectWithConnectionString then rethrows instead of firing an error.
    ''' </summary>
    Private pInfoEvents As IDTSInfoEvents
    ''' <summary>
    ''' Created lazily by the first AcquireConnection call and reused by every later call.
    ''' </summary>
    Private conn As SharePointConnection

    Private _useProxy As Boolean = False
    Private _proxyHost As String = String.Empty
    Private _proxyPort As Int32 = 0
    Private _proxyUserName As String = String.Empty
    Private _cDTUsername As String = String.Empty
    Private _password As String = String.Empty
    Private _proxyPassWord2 As String = String.Empty
    Private _serverURL As String = String.Empty
    ''' <summary>
    ''' Matches the fallback of 60 that HydrateObjectWithConnectionString uses when the connection
    ''' string has no Timeout key.
    ''' </summary>
    Private _timeOut As Integer = 60
    Private _deploymentType As Enums.SharepointDeploymentType
    Public Sub New()
        MyBase.New()
        ' A connection string without a DeploymentType key leaves this Premise default in place.
        DeploymentType = Enums.SharepointDeploymentType.[Premise]
    End Sub


    Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
        Dim CurrentNodeName As String
        Try
            pInfoEvents = infoEvents
            CurrentNodeName = Me.GetType().Name

            ' SaveToXML names the element after the runtime type, so a derived class writes and
            ' expects its own type name.
            If node.Name <> CurrentNodeName Then
                Throw New Exception("Persisted element is not of type " + CurrentNodeName)
            End If

            ' Setting ConnectionString runs HydrateObjectWithConnectionString, so all settings are
            ' restored before the password loop below; an empty attribute keeps the defaults.
            Dim codeVersion As String = node.GetAttribute("ConnectionString", "")
            If Not String.IsNullOrEmpty(codeVersion) Then
                ConnectionString = codeVersion
            End If

            ' Runs after the connection string is applied, so Password and ProxyPassword elements
            ' override any passwords parsed from the string.
            For Each pNode As XmlNode In node.ChildNodes
                If pNode.Name = "Password" Then
                    _password = pNode.InnerText
                End If

                If pNode.Name = "ProxyPassword" Then
                    _proxyPassWord2 = pNode.InnerText
                End If

            Next

        Catch ex As Exception
            ' A name mismatch or parse failure is reported as an error event rather than thrown to
            ' the caller.
            infoEvents.FireError(0, "LoadFromXML", ex.ToString(), "", 0)
        End Try
    End Sub

    Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML

        Dim CurrentNodeName As String = Me.GetType().Name
        ' The element is appended directly to the document, and its name is the one LoadFromXML
        ' checks.
        Dim dataNode As System.Xml.XmlElement = doc.CreateElement(String.Empty, CurrentNodeName, String.Empty)
        Dim root As XmlNode = doc.AppendChild(dataNode)

        Dim attnode As XmlAttribute = doc.CreateAttribute("ConnectionString")
        ' The getter re-serializes the current property values at save time rather than returning
        ' the string last assigned.
        attnode.Value = ConnectionString

        Dim apNode As XmlAttribute = dataNode.Attributes.Append(attnode)

        'Password
        If Not String.IsNullOrEmpty(_password) Then
            ' An empty password writes no element, and on load a missing element leaves the field
            ' as it was.
            dataNode.AppendChild(SharedMethods.CreateSensitiveElement(doc, "Password", _password))
        End If

        'Proxy password
        If Not String.IsNullOrEmpty(_proxyPassWord2) Then
            Dim paNode As XmlNode = dataNode.AppendChild(SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", _proxyPassWord2))
        End If

    End Sub


    ''' <summary>
    ''' The txn argument is not used. The first call builds the connection from the fields; later
    ''' calls return the same object.
    ''' </summary>
    Public Overrides Function AcquireConnection(txn As Object) As Object
        Try
            If conn Is Nothing Then
                conn = New SharePointConnection()

                With conn
                    .ServerUserName = _cDTUsername
                    .ServerPassword = _password
                    .ServerTimeout = _timeOut
                    .ServerURL = _serverURL
                    .DeploymentType = DeploymentType
                    ' Proxy settings are copied only when UseProxy is True; otherwise the new
                    ' connection keeps its own proxy defaults.
                    If _useProxy = True Then
                        conn.UseProxy = True
                        conn.ProxyServer = _proxyHost
                        conn.ProxyPassword = _proxyPassWord2
                        conn.ProxyPort = _proxyPort
                        conn.ProxyUserName = _proxyUserName
                    End If
                End With
            End If

            Return conn
        Catch ex As Exception
            If pInfoEvents IsNot Nothing Then
                ' Failures are reported as information, not errors, and the caller receives
                ' Nothing.
                pInfoEvents.FireInformation(0, "AcquireConnection", ex.ToString(), "", 0, False)
            End If
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Gets/Sets the connection string.  Store all sensitive information to this string to 
    ''' ensure export capability
    ''' </summary>
    Public Overrides Property ConnectionString() As String
        Get
            Return PropertyPersister.PersistObjectToConnectionString(Me)
        End Get

        Set(ByVal value As String)
            ' The base keeps the raw string, but the getter above never returns it and always
            ' re-serializes the parsed properties.
            MyBase.ConnectionString = value
            HydrateObjectWithConnectionString(value)
        End Set
    End Property


    Private Sub HydrateObjectWithConnectionString(connString As String)
        Try
            If Not String.IsNullOrEmpty(connString) Then

                ' For example, a string with no Timeout key yields 60, and with "Timeout=30" it
                ' yields 30.
                Me.Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Int32)(connString, "Timeout", 60))
                Me.Username = PropertyPersister.GetValueFromConnectionString(connString, "Username", "")
                Me.UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(connString, "UseProxy", False))
                Me.ProxyHost = PropertyPersister.GetValueFromConnectionString(connString, "ProxyHost", "")
                Me.ServerURL = PropertyPersister.GetValueFromConnectionString(connString, "ServerURL", "")

                'Proxy port
                If PropertyPersister.GetValueFromConnectionString(connString, "ProxyPort", "").Trim().Length > 0 Then
                    Me.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connString, "ProxyPort", ""))
                End If

                Me.ProxyUserName = PropertyPersister.GetValueFromConnectionString(connString, "ProxyUserName", "")

                'Password
                If PropertyPersister.GetValueFromConnectionString(connString, "Password", "").Trim.Length > 0 Then
                    _password = PropertyPersister.GetValueFromConnectionString(connString, "Password", "")
                End If

                'Proxy Password
                If PropertyPersister.GetValueFromConnectionString(connString, "ProxyPassword", "").Trim.Length > 0 Then
                    _proxyPassWord2 = PropertyPersister.GetValueFromConnectionString(connString, "ProxyPassword", "")
                End If

                'Deployment type
                If PropertyPersister.GetValueFromConnectionString(connString, "DeploymentType", "").Trim.Length > 0 Then
                    ' The type is stored as its integer value; for example "1" goes through CInt
                    ' and becomes enum member 1.
                    Me.DeploymentType = CType(CInt(PropertyPersister.GetValueFromConnectionString(connString, "DeploymentType", "0")), Enums.SharepointDeploymentType)
                End If

            End If
        Catch ex As Exception
            ' Properties assigned before the failing key keep their new values; only the rest of
            ' the string is skipped.
            If Me.pInfoEvents IsNot Nothing Then
                pInfoEvents.FireError(0, "HydrateObjectWithConnectionString", ex.ToString(), "", 0)
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns at the first failed check. The server URL is checked first, and the proxy host only
    ''' when UseProxy is set; if both pass, the base class decides.
    ''' </summary>
    Public Overrides Function Validate(infoEvents As IDTSInfoEvents) As DTSExecResult

        If _serverURL.Length = 0 Then

            infoEvents.FireError(0, "SharePointConnectionManager", "A sharepoint server has not been entered.", "", 0)
            Return DTSExecResult.Canceled
        End If

        If _useProxy = True Then
            If _proxyHost.Length = 0 Then
                Dim f As Boolean = infoEvents.FireError(0, "SharePointConnectionManager", "A proxy host has not been entered.", "", 0)
                Return DTSExecResult.Canceled
            End If
        End If

        Return MyBase.Validate(infoEvents)

    End Function

    <TaskProperty()>
    Public Property Username() As String
        Get
            Return _cDTUsername
        End Get
        Set(ByVal value As String)
            _cDTUsername = value
            ' Updating the cached connection means later AcquireConnection calls return it with
            ' the new value.
            If conn IsNot Nothing Then
                conn.ServerUserName = value
            End If
        End Set
    End Property

    <TaskProperty()>
    Public Property ServerURL() As String
        Get
            Return _serverURL
        End Get
        Set(ByVal value As String)
            _serverURL = value
            If conn IsNot Nothing Then
                conn.ServerURL = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Write-only, so the designer cannot read it back; code reads the value through GetPassword.
    ''' </summary>
    <PasswordPropertyText(True)>
    Public WriteOnly Property Password() As String
        Set(ByVal value As String)
            _password = value
            If conn IsNot Nothing Then
                conn.ServerPassword = value
            End If
        End Set
    End Property

    Public Function GetPassword() As String
        Return _password
    End Function

    <TaskProperty()>
    Public Property Timeout() As Integer
        Get
            Return _timeOut
        End Get
        Set(ByVal value As Integer)
            _timeOut = value
            If conn IsNot Nothing Then
                conn.ServerTimeout = value
            End If
        End Set
    End Property

    <TaskProperty()>
    Public Property UseProxy() As Boolean
        Get
            Return _useProxy
        End Get
        Set(ByVal value As Boolean)
            _useProxy = value
        End Set
    End Property

    <TaskProperty()>
    Public Property ProxyHost() As String
        Get
            Return _proxyHost
        End Get
        Set(ByVal value As String)
            _proxyHost = value
        End Set
    End Property

    <TaskProperty()>
    Public Property ProxyUserName() As String
        Get
            Return _proxyUserName
        End Get
        Set(ByVal value As String)
            _proxyUserName = value
        End Set
    End Property

    <PasswordPropertyText(True)>
    Public WriteOnly Property ProxyPassword() As String
        Set(ByVal value As String)
            _proxyPassWord2 = value
        End Set
    End Property

    Public Function GetProxyPassword() As String
        Return _proxyPassWord2
    End Function

    <TaskProperty()>
    Public Property ProxyPort() As Integer
        Get
            Return _proxyPort
        End Get
        Set(ByVal value As Integer)
            _proxyPort = value
        End Set
    End Property

    <TaskProperty()>
    Public Property DeploymentType() As Enums.SharepointDeploymentType
        Get
            Return _deploymentType
        End Get
        Set(value As Enums.SharepointDeploymentType)
            ' Not pushed to an existing connection either; it is copied only when the connection
            ' is first built.
            _deploymentType = value
        End Set
    End Property

End Class

End Namespace
