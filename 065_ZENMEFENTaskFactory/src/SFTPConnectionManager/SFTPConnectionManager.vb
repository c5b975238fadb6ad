' Holds SFTP settings as a SQL Server Integration Services connection manager and hands out
' configured SFTPConnection objects. Setting ConnectionString parses its keys into the typed
' properties. Reading ConnectionString rebuilds the string from those properties through
' PropertyPersister. LoadFromXML and SaveToXML store the password, proxy password and key file
' passphrase as separate sensitive elements beside a ConnectionString attribute. AcquireConnection
' builds a connection from the current fields under a lock and caches it for reuse when
' ReuseConnection is set. ReleaseConnection disconnects either that cached object or one passed
' in.
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Globalization
Imports System.Xml
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities.Enums

Namespace SFTPConnectionManager

    ''' <summary>
    ''' Registers the class with the runtime under the connection type SFTPConnection and names the
    ''' separate UI type the designer loads to edit it. EditorBrowsable Never hides the class from
    ''' code completion.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    <DtsConnection(
    ConnectionType:="SFTPConnection",
    DisplayName:="TF SFTP Connection Manager",
    Description:="Connection manager for SFTP tasks",
    LocalizationType:=GetType(SFTPConnectionManager),
    UITypeName:="ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
    ConnectionContact:="Contoso Ltd; Task Factory (c) 2009 - 2016 Contoso Ltd; http://www.contoso.example;support@contoso.example")>
    Public Class SFTPConnectionManager
        Inherits ConnectionManagerBase
        Implements IDTSComponentPersist

        ''' <summary>
        ''' Serialises the check-and-create step in AcquireConnection, so two callers cannot both
        ''' see an empty cache and each build a connection.
        ''' </summary>
        Private ReadOnly m_lockObject As Object = New Object
        ''' <summary>
        ''' Holds the most recent connection built by AcquireConnection. When ReuseConnection is
        ''' False it is replaced on every call, so ReleaseConnection(Nothing) only reaches the
        ''' latest one.
        ''' </summary>
        Private m_connection As SFTPConnection
        ''' <summary>
        ''' None means unconfigured: AcquireConnection returns Nothing and Validate fails.
        ''' </summary>
        Private m_connectionType As ConnectionTypeEnum = ConnectionTypeEnum.None
        Private m_host As String = String.Empty
        ''' <summary>
        ''' Starts at 0, but SetConnectionString sets 22 when a connection string has no Port key.
        ''' </summary>
        Private m_port As Int32 = 0
        Private m_username As String = String.Empty
        ''' <summary>
        ''' This secret, m_proxyPassword and m_keyFilePassphrase each have a write-only property and
        ''' a Get function. SaveToXML writes each one as its own sensitive element when it is
        ''' non-empty.
        ''' </summary>
        Private m_password As String = String.Empty
        ''' <summary>
        ''' 60 is both the field default and the value SetConnectionString uses when a connection
        ''' string omits Timeout.
        ''' </summary>
        Private m_timeout As Int32 = 60
        Private m_proxyHost As String = String.Empty
        Private m_defaultRemoteDir As String = String.Empty
        Private m_useProxy As Boolean = False
        Private m_reuseConnection As Boolean = False
        Private m_proxyType As ProxyTypeEnum = ProxyTypeEnum.None
        Private m_proxyUsername As String = String.Empty
        Private m_proxyPassword As String = String.Empty
        Private m_proxyPort As Int32 = 0
        Private m_useBinaryTransfer As Boolean = True
        Private m_usePassiveMode As Boolean = True
        Private m_ignoreServerIP As Boolean = True
        Private m_transferBufferSize As Int32 = 0
        Private m_sslVersion As SFTPSSLVersion = SFTPSSLVersion.AutoDetect
        Private m_maxSSLVersion As SFTPSSLVersion = SFTPSSLVersion.AutoDetect
        Private m_authenticationMode As SFTPAuthenticationMode = SFTPAuthenticationMode.ByPassword
        Private m_keyFile As String = String.Empty
        Private m_keyFilePassphrase As String = String.Empty

#Region "Methods"

        ''' <summary>
        ''' Restores state from the element SaveToXML writes. When the ConnectionString attribute is
        ''' present, its value goes through the ConnectionString setter so every key is parsed. A
        ''' node without that attribute falls back to PropertyPersister reading the node.
        ''' </summary>
        Public Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML

            Dim xmlAttribute = node.Attributes.GetNamedItem("ConnectionString")

            If xmlAttribute IsNot Nothing Then
                Me.ConnectionString = xmlAttribute.Value
            Else
                PropertyPersister.LoadFromXML(Me, node, infoEvents)
            End If

            ' Runs after the connection string is applied, so a secret in a child element
            ' overrides one parsed from the string. Element names are compared case-sensitively
            ' and must match those SaveToXML writes. A missing element leaves its field unchanged.
            For Each cNode As XmlNode In node.ChildNodes
                If cNode.Name = "Password" Then
                    Me.m_password = cNode.InnerText
                End If
                If cNode.Name = "ProxyPassword" Then
                    Me.m_proxyPassword = cNode.InnerText
                End If
                If cNode.Name = "KeyFilePassPhrase" Then
                    Me.m_keyFilePassphrase = cNode.InnerText
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes one element named after the runtime type, with the rebuilt connection string as
        ''' an attribute and optional secret child elements.
        ''' </summary>
        Public Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML

            Dim connectionManagerElement As XmlElement
            Dim connectionManagerAttribute As XmlAttribute
            Dim iNode As XmlNode
            Dim nametext As String = Me.[GetType]().Name
            connectionManagerElement = doc.CreateElement(String.Empty, nametext, String.Empty)

            ' Appending to the document itself makes this element the document root. The document
            ' passed in must therefore have no root element yet, or XmlDocument throws.
            iNode = doc.AppendChild(connectionManagerElement)
            connectionManagerAttribute = doc.CreateAttribute("ConnectionString")
            connectionManagerAttribute.Value = Me.ConnectionString
            Dim attr As XmlAttribute = connectionManagerElement.Attributes.Append(connectionManagerAttribute)

            ' An empty secret gets no element. On load, that field then keeps whatever the
            ' connection string or earlier state supplied.
            If Not String.IsNullOrEmpty(m_password) Then
                Dim xPassword As XmlNode = connectionManagerElement.AppendChild(SharedMethods.CreateSensitiveElement(doc, "Password", m_password))
            End If

            If Not String.IsNullOrEmpty(m_proxyPassword) Then
                Dim xProxyPassword As XmlNode = connectionManagerElement.AppendChild(SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", m_proxyPassword))
            End If


            If Not String.IsNullOrEmpty(m_keyFilePassphrase) Then
                Dim xKeyFilePassPhrase As XmlNode = connectionManagerElement.AppendChild(SharedMethods.CreateSensitiveElement(doc, "KeyFilePassPhrase", m_keyFilePassphrase))
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing while no connection type is chosen. Otherwise it returns either a newly
        ''' built and configured SFTPConnection or the cached one, when ReuseConnection is True and
        ''' a cached one exists.
        ''' </summary>
        Public Overrides Function AcquireConnection(txn As Object) As Object
            If Me.m_connectionType = ConnectionTypeEnum.None Then
                Return Nothing
            End If

            SyncLock m_lockObject
                ' With ReuseConnection False this condition is always true, so every call builds a
                ' new object and overwrites the cache. Example: two calls with reuse off yield two
                ' distinct connections, and m_connection holds the second.
                If Me.m_connection Is Nothing OrElse Me.ReuseConnection = False Then
                    Me.m_connection = New SFTPConnection(Me.m_connectionType)
                    ' Must follow the assignment, because ConfigureConnection writes onto
                    ' m_connection.
                    ConfigureConnection()
                    Return Me.m_connection
                End If

                Return Me.m_connection
            End SyncLock
        End Function

        ''' <summary>
        ''' Copies the current settings onto m_connection, which must already be set. Property
        ''' changes made later reach only connections built afterwards, not one already handed out.
        ''' </summary>
        Private Sub ConfigureConnection()
            With Me.m_connection
                .DefaultDirectory = Me.m_defaultRemoteDir
                .Host = Me.m_host
                .Password = Me.m_password
                .Port = Me.m_port
                .ProxyHost = Me.m_proxyHost
                .ProxyType = Me.m_proxyType
                .ProxyPassword = Me.m_proxyPassword
                .ProxyPort = Me.m_proxyPort
                .ProxyUsername = Me.m_proxyUsername
                .Timeout = Me.m_timeout
                .UseProxy = Me.m_useProxy
                .Username = Me.m_username
                .TransferBufferSize = Me.m_transferBufferSize
                .UseBinaryTransfer = Me.m_useBinaryTransfer
                .UsePassiveMode = Me.m_usePassiveMode
                .ReuseConnection = Me.m_reuseConnection
                .SSLVersion = Me.m_sslVersion
                .MaxSSLVersion = Me.m_maxSSLVersion
                .AuthenticationMode = Me.AuthenticationMode
                .KeyFile = Me.KeyFile
                .KeyFilePassPhrase = Me.m_keyFilePassphrase
            End With
        End Sub

        ''' <summary>
        ''' Reading rebuilds the string from the current property values rather than returning the
        ''' last assigned string, so values set through properties show up in it.
        ''' </summary>
        Public Overrides Property ConnectionString() As String
            Get
                Return PropertyPersister.PersistObjectToConnectionString(Me)
            End Get

            Set
                ' The base keeps the raw string, and SetConnectionString then updates the fields
                ' from it.
                MyBase.ConnectionString = Value
                SetConnectionString(Value)
            End Set
        End Property

        ''' <summary>
        ''' Nothing means the manager's own cached connection, which is disconnected only when
        ''' IsConnected. Any other argument is cast to SFTPConnection and disconnected directly; an
        ''' object of another type raises InvalidCastException.
        ''' </summary>
        Public Overrides Sub ReleaseConnection(connection As Object)
            If connection Is Nothing Then
                If Me.m_connection IsNot Nothing Then
                    If Me.m_connection.IsConnected Then
                        ' ReuseConnection is switched off while Disconnect runs. The Finally puts
                        ' the saved value back even if Disconnect throws, unless Disconnect
                        ' dropped the backend (IsNull).
                        Dim reuseConnection As Boolean = Me.m_connection.ReuseConnection
                        Me.m_connection.ReuseConnection = False
                        Try
                            m_connection.Disconnect()
                        Finally
                            If Not Me.m_connection.IsNull Then
                                Me.m_connection.ReuseConnection = reuseConnection
                            End If
                        End Try
                    End If
                End If
            Else
                CType(connection, SFTPConnection).Disconnect()
            End If
        End Sub

        ''' <summary>
        ''' A null or empty string changes nothing. The first group of keys is always assigned and
        ''' takes a default when absent (Port 22, Timeout 60, ProxyType 0, UseProxy False, strings
        ''' empty), so a string without Host clears it. The later keys are applied only when present
        ''' and non-blank, otherwise the current value stays. Example: Host set but Port and
        ''' ProxyPort absent gives Port 22 and leaves ProxyPort unchanged.
        ''' </summary>
        Private Sub SetConnectionString(connectionString As String)
            If Not String.IsNullOrEmpty(connectionString) Then
                ' Read as Int32 with None as default, so an absent key resets the manager to
                ' unconfigured and Validate then fails.
                ConnectionType = CType(PropertyPersister.GetValueFromConnectionString(Of Int32)(connectionString, "ConnectionType", Enums.ConnectionTypeEnum.None), Enums.ConnectionTypeEnum)
                DefaultRemoteDirectory = PropertyPersister.GetValueFromConnectionString(connectionString, "DefaultRemoteDirectory", "")
                Host = PropertyPersister.GetValueFromConnectionString(connectionString, "Host", "")
                Port = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Int32)(connectionString, "Port", 22), CultureInfo.InvariantCulture)
                ProxyType = CType(PropertyPersister.GetValueFromConnectionString(Of Int32)(connectionString, "ProxyType", 0), Enums.ProxyTypeEnum)
                Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Int32)(connectionString, "Timeout", 60), CultureInfo.InvariantCulture)
                UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(connectionString, "UseProxy", False), CultureInfo.InvariantCulture)
                Username = PropertyPersister.GetValueFromConnectionString(connectionString, "Username", "")
                ProxyHost = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyHost", "")
                ProxyUsername = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyUsername", "")
                ' Each guard reads the key once to test for a non-blank value and again to convert
                ' it. A value that is not numeric or boolean makes Convert throw FormatException.
                If PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPort", "").Trim().Length > 0 Then
                    ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPort", ""), CultureInfo.InvariantCulture)
                End If
                If PropertyPersister.GetValueFromConnectionString(connectionString, "UseBinaryTransfer", "").Trim().Length > 0 Then
                    UseBinaryTransfer = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connectionString, "UseBinaryTransfer", "True"), CultureInfo.InvariantCulture)
                End If
                If PropertyPersister.GetValueFromConnectionString(connectionString, "TransferBufferSize", "").Trim().Length > 0 Then
                    TransferBufferSize = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connectionString, "TransferBufferSize", "0"), CultureInfo.InvariantCulture)
                End If
                If PropertyPersister.GetValueFromConnectionString(connectionString, "UsePassiveMode", "").Trim().Length > 0 Then
                    UsePassiveMode = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connectionString, "UsePassiveMode", "True"), CultureInfo.InvariantCulture)
                End If
                If PropertyPersister.GetValueFromConnectionString(connectionString, "IgnoreServerIP", "").Trim().Length > 0 Then
                    IgnoreServerIP = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connectionString, "IgnoreServerIP", "True"), CultureInfo.InvariantCulture)
                End If
                ' Secrets are written to the fields directly. A blank or absent value keeps the
                ' current secret rather than clearing it.
                If PropertyPersister.GetValueFromConnectionString(connectionString, "Password", "").Trim().Length > 0 Then
                    m_password = PropertyPersister.GetValueFromConnectionString(connectionString, "Password", "")
                End If
                If PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPassword", "").Trim().Length > 0 Then
                    m_proxyPassword = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPassword", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(connectionString, "ReuseConnection", "").Trim().Length > 0 Then
                    ReuseConnection = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connectionString, "ReuseConnection", ""), CultureInfo.InvariantCulture)
                End If

                If PropertyPersister.GetValueFromConnectionString(connectionString, "SSLVersion", "").Trim().Length > 0 Then
                    ' The value comes back as a string and CType converts it to the enum. When the
                    ' key is missing, the guard keeps the current setting.
                    SSLVersion = CType(PropertyPersister.GetValueFromConnectionString(connectionString, "SSLVersion", ""), Enums.SFTPSSLVersion)
                End If

                If PropertyPersister.GetValueFromConnectionString(connectionString, "MaxSSLVersion", "").Trim().Length > 0 Then
                    MaxSSLVersion = CType(PropertyPersister.GetValueFromConnectionString(connectionString, "MaxSSLVersion", ""), Enums.SFTPSSLVersion)
                End If

                If PropertyPersister.GetValueFromConnectionString(connectionString, "AuthenticationMode", "").Trim().Length > 0 Then
                    AuthenticationMode = CType(PropertyPersister.GetValueFromConnectionString(connectionString, "AuthenticationMode", ""), Enums.SFTPAuthenticationMode)
                End If

                If PropertyPersister.GetValueFromConnectionString(connectionString, "KeyFile", "").Trim().Length > 0 Then
                    KeyFile = PropertyPersister.GetValueFromConnectionString(connectionString, "KeyFile", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(connectionString, "KeyFilePassPhrase", "").Trim().Length > 0 Then
                    KeyFilePassPhrase = PropertyPersister.GetValueFromConnectionString(connectionString, "KeyFilePassPhrase", "")
                End If

            End If
        End Sub

        ''' <summary>
        ''' Returns Failure after firing the error, and the base validation is skipped in that
        ''' case.
        ''' </summary>
        Public Overrides Function Validate(infoEvents As IDTSInfoEvents) As DTSExecResult
            ' This is the same unconfigured check that makes AcquireConnection return Nothing.
            If Me.m_connectionType = ConnectionTypeEnum.None Then
                infoEvents.FireError(0, "SFTPConnectionManager", "A connection type has not been selected.", "", 0)
                Return DTSExecResult.Failure
            End If
            Return MyBase.Validate(infoEvents)
        End Function

#End Region

#Region "Properties"

        <TaskProperty()>
        Public Property ConnectionType() As ConnectionTypeEnum
            Get
                Return Me.m_connectionType
            End Get
            Set
                Me.m_connectionType = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property Host() As String
            Get
                Return Me.m_host
            End Get

            Set
                Me.m_host = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property Port() As Int32
            Get
                Return Me.m_port
            End Get

            Set
                Me.m_port = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property Username() As String
            Get
                Return Me.m_username
            End Get

            Set
                Me.m_username = Value
            End Set
        End Property

        ''' <summary>
        ''' Write-only, and PasswordPropertyText marks it for masked entry. The value is read back
        ''' only through GetPassword.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)>
        WriteOnly Property Password() As String

            Set
                Me.m_password = Value
            End Set

        End Property

        ''' <summary>
        ''' Returns the password to use for authentication
        ''' </summary>
        ''' <returns>Password to use for authentication</returns>
        Public Function GetPassword() As String
            Return Me.m_password
        End Function

        <TaskProperty()>
        Public Property Timeout() As Int32
            Get
                Return Me.m_timeout
            End Get
            Set
                Me.m_timeout = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property DefaultRemoteDirectory() As String
            Get
                Return Me.m_defaultRemoteDir
            End Get
            Set
                Me.m_defaultRemoteDir = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property UseProxy() As Boolean
            Get
                Return Me.m_useProxy
            End Get

            Set
                Me.m_useProxy = Value
            End Set
        End Property

        ''' <summary>
        ''' In AcquireConnection this decides whether the cached connection is handed out again.
        ''' ConfigureConnection also copies it onto every connection it builds.
        ''' </summary>
        <TaskProperty()>
        Public Property ReuseConnection() As Boolean
            Get
                Return Me.m_reuseConnection
            End Get

            Set
                Me.m_reuseConnection = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property ProxyType() As Enums.ProxyTypeEnum
            Get
                Return Me.m_proxyType
            End Get

            Set
                Me.m_proxyType = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property ProxyHost() As String
            Get
                Return Me.m_proxyHost
            End Get
            Set
                Me.m_proxyHost = Value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same write-only pattern as Password and is read through GetProxyPassword.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)>
        WriteOnly Property ProxyPassword() As String

            Set
                Me.m_proxyPassword = Value
            End Set

        End Property


        ''' <summary>
        ''' Returns the password used to authenticate with the proxy host.
        ''' </summary>
        ''' <returns>Proxy password</returns>
        Public Function GetProxyPassword() As String
            Return Me.m_proxyPassword
        End Function

        <TaskProperty()>
        Public Property ProxyPort() As Int32
            Get
                Return Me.m_proxyPort
            End Get
            Set
                Me.m_proxyPort = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property ProxyUsername() As String
            Get
                Return Me.m_proxyUsername
            End Get
            Set
                Me.m_proxyUsername = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property UseBinaryTransfer() As Boolean
            Get
                Return Me.m_useBinaryTransfer
            End Get
            Set
                Me.m_useBinaryTransfer = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property UsePassiveMode() As Boolean
            Get
                Return Me.m_usePassiveMode
            End Get
            Set
                Me.m_usePassiveMode = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property IgnoreServerIP() As Boolean
            Get
                Return Me.m_ignoreServerIP
            End Get
            Set
                Me.m_ignoreServerIP = Value
            End Set
        End Property

        ''' <summary>
        ''' Stays 0 unless a connection string supplies TransferBufferSize, and is passed unchanged
        ''' to each new connection.
        ''' </summary>
        <TaskProperty()>
        Public Property TransferBufferSize() As Int32
            Get
                Return Me.m_transferBufferSize
            End Get
            Set
                Me.m_transferBufferSize = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property SSLVersion() As Enums.SFTPSSLVersion
            Get
                Return Me.m_sslVersion
            End Get
            Set
                Me.m_sslVersion = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property MaxSSLVersion() As Enums.SFTPSSLVersion
            Get
                Return Me.m_maxSSLVersion
            End Get
            Set
                Me.m_maxSSLVersion = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property AuthenticationMode() As Enums.SFTPAuthenticationMode
            Get
                Return Me.m_authenticationMode
            End Get
            Set
                Me.m_authenticationMode = Value
            End Set
        End Property

        <TaskProperty()>
        Public Property KeyFile() As String
            Get
                Return Me.m_keyFile
            End Get
            Set
                Me.m_keyFile = Value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same write-only pattern, is read through GetKeyFilePassPhrase and is saved
        ''' as the KeyFilePassPhrase element.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)>
        WriteOnly Property KeyFilePassPhrase() As String

            Set
                Me.m_keyFilePassphrase = Value
            End Set

        End Property
        ''' <summary>
        ''' Returns the passphrase of the key file.
        ''' </summary>
        ''' <returns>Key file passphrase</returns>
        Public Function GetKeyFilePassPhrase() As String
            Return Me.m_keyFilePassphrase
        End Function

#End Region

    End Class

End Namespace
