' Implements an SSIS connection manager that stores the settings of one mail account and hands out
' a mail connection object built from them. Settings travel in the connection string: the
' ConnectionString setter parses every known key into the properties, and the getter rebuilds the
' string from the current properties. XML persistence writes that string as an attribute and the
' two passwords as separate sensitive child elements. Loading applies the string first and the
' child elements second, so the elements win. AcquireConnection and ReleaseConnection share the
' cached _connection, which GetConnection fills with a POP3, IMAP or SMTP implementation chosen by
' MailAccountType.
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.EmailConnectionManager.Enums

Namespace EmailConnectionManager

    ''' <summary>
    ''' Email connection manager for sending & receiving emails.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <DtsConnection(ConnectionType:="EmailConnectionManager",
    DisplayName:="TF Email Connection Manager",
    Description:="Connection manager for Task Factory Email related tasks",
    UITypeName:=ZENMEFEN.TaskFactory.EmailConnectionManager.Constants.PropertyFileUiDescription,
    LocalizationType:=GetType(EmailConnectionManager),
    ConnectionContact:="Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example")>
    Public Class EmailConnectionManager

        Inherits ConnectionManagerBase
        Implements IDTSComponentPersist

#Region "Variable definitions"

        ''' <summary>
        ''' Caches the last object GetConnection produced. AcquireConnection replaces it unless
        ''' reuse is on, and ReleaseConnection with no argument acts on it.
        ''' </summary>
        Private _connection As BaseMailConnection = Nothing
        Private _outGoingRequiresAuth As Boolean = False

        Private _smtpConnectionSetting As String = String.Empty
        Private _smptConnectionUsername As String = String.Empty
        Private _smtpConnectionPassword As String = String.Empty
        Private _connectionRequiresSPA As Boolean = False
        Private _mailAccountType As MailAccountTypeEnum
        Private _serverAddress As String = String.Empty
        Private _userName As String = String.Empty
        Private _password As String = String.Empty
        Private _serverPort As Integer = 0
        Private _requiresSSLConnection As Boolean = False
        Private _encryptedConnectionType As MailEncryptionTypeEnum
        ''' <summary>
        ''' The timeout starts at 60, the same default SetProperyFileConnectionString uses when the
        ''' key is missing.
        ''' </summary>
        Private _serverTimeout As Integer = 60
        Private _rootFolder As String = String.Empty
        ''' <summary>
        ''' Decides whether AcquireConnection hands back the cached connection instead of building a
        ''' new one.
        ''' </summary>
        Private _reuseConnection As Boolean = False

#End Region


#Region "Properties"

        ''' <summary>
        ''' Load the properties from a saved state
        ''' </summary>
        ''' <param name="node">xml node</param>
        ''' <param name="infoEvents">Message interface</param>
        Public Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML

            ' The single ConnectionString attribute is preferred; PropertyPersister.LoadFromXML is
            ' used only when that attribute is absent.
            Dim connectionString As XmlNode = node.Attributes.GetNamedItem("ConnectionString")

            If (connectionString Is Nothing = False) Then
                '' connection string was there, let parse - yeah!
                Me.ConnectionString = connectionString.Value
            Else
                '' crud, didn't find the connection string , 
                '' we will look for all the attributes
                PropertyPersister.LoadFromXML(Me, node, infoEvents)

            End If

            ' SaveToXML stores the passwords as separate child elements, so they are read after
            ' the string and override any password it set. Nodes with other names are ignored.
            For Each childNode As XmlNode In node.ChildNodes
                If childNode.Name = "Password" Then
                    _password = childNode.InnerText
                End If

                If childNode.Name = "SMTPConnectionPassword" Then
                    _smtpConnectionPassword = childNode.InnerText
                End If
            Next

        End Sub

        ''' <summary>
        ''' Save properties for a given state.
        ''' </summary>
        ''' <param name="doc">Xml Document</param>
        ''' <param name="infoEvents">Message interface</param>
        Public Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
            ' The root element is named after the runtime type and appended directly to doc, so
            ' doc must not already have a document element.
            Dim element As String = Me.GetType.Name
            Dim mainNode As XmlElement = doc.CreateElement(String.Empty, element, String.Empty)
            Dim parentNode As XmlNode = doc.AppendChild(mainNode)

            'Save the ConnectionString
            Dim connAttribute As XmlAttribute = doc.CreateAttribute("ConnectionString")
            ' The value comes from the ConnectionString getter, so it reflects the current
            ' properties.
            connAttribute.Value = Me.ConnectionString
            Dim added As XmlAttribute = mainNode.Attributes.Append(connAttribute)

            ' An empty password produces no element, so a later load keeps whatever password the
            ' connection string or earlier state supplied.
            If Not String.IsNullOrEmpty(_password) Then
                Dim passwordNode As XmlNode = mainNode.AppendChild(SharedMethods.CreateSensitiveElement(doc, "Password", _password))
            End If

            If Not String.IsNullOrEmpty(_smtpConnectionPassword) Then
                Dim smtpPasswordNode As XmlNode = mainNode.AppendChild(SharedMethods.CreateSensitiveElement(doc, "SMTPConnectionPassword", _smtpConnectionPassword))
            End If
        End Sub

        Public Overrides Property ConnectionString() As String
            Get
                ' The string is built fresh on every read from the current property values, so it
                ' always reflects the latest property changes.
                Return PropertyPersister.PersistObjectToConnectionString(Me)
            End Get
            Set(value As String)
                ' The base copy is stored first, and then every known key is pushed into the
                ' properties.
                MyBase.ConnectionString = value

                SetProperyFileConnectionString(value)

            End Set
        End Property

        Private Sub SetProperyFileConnectionString(connectionString As String)
            ' A null or empty string changes nothing. Otherwise, each key missing from the string
            ' resets its property to the default given here; for example, a string without
            ' ServerTimeout sets the timeout to 60, and one without ServerPort sets the port to 0.
            If Not (String.IsNullOrEmpty(connectionString)) Then
                Me.ConnectionRequiresSPA = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(connectionString, "ConnectionRequiresSPA", False))
                ' Enum values travel as integers and are cast back, with 0 as the fallback for
                ' both.
                Me.EncryptedConnectionType = CType(PropertyPersister.GetValueFromConnectionString(Of Integer)(connectionString, "EncryptedConnectionType", 0), MailEncryptionTypeEnum)
                Me.MailAccountType = CType(PropertyPersister.GetValueFromConnectionString(Of Integer)(connectionString, "MailAccountType", 0), MailAccountTypeEnum)
                Me.OutgoingRequiresAuth = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(connectionString, "OutgoingRequiresAuth", False))
                Me.RequiresSSLConnection = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(connectionString, "RequiresSSLConnection", False))
                Me.RootFolder = PropertyPersister.GetValueFromConnectionString(connectionString, "RootFolder", String.Empty)
                Me.ServerAddress = PropertyPersister.GetValueFromConnectionString(connectionString, "ServerAddress", String.Empty)
                Me.ServerPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(connectionString, "ServerPort", 0))
                Me.ServerTimeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(connectionString, "ServerTimeout", 60))
                Me.SMTPConnectionSetting = PropertyPersister.GetValueFromConnectionString(connectionString, "SMTPConnectionSetting", String.Empty)
                Me.SMTPConnectionUsername = PropertyPersister.GetValueFromConnectionString(connectionString, "SMTPConnectionUsername", String.Empty)
                Me.UserName = PropertyPersister.GetValueFromConnectionString(connectionString, "UserName", "")
                ' Unlike the keys above, the passwords and ReuseConnection are applied only when
                ' present and non-blank, so a string without them keeps the values already held.
                If PropertyPersister.GetValueFromConnectionString(connectionString, "Password", "").Trim.Length > 0 Then
                    _password = PropertyPersister.GetValueFromConnectionString(connectionString, "Password", "")
                End If
                If PropertyPersister.GetValueFromConnectionString(connectionString, "SMTPConnectionPassword", "").Trim.Length > 0 Then
                    Me.SMTPConnectionPassword = PropertyPersister.GetValueFromConnectionString(connectionString, "SMTPConnectionPassword", "")
                End If
                If PropertyPersister.GetValueFromConnectionString(connectionString, "ReuseConnection", "").Trim.Length > 0 Then
                    Me.ReuseConnection = PropertyPersister.GetValueFromConnectionString(Of Boolean)(connectionString, "ReuseConnection", False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing for an undefined account type. Otherwise it builds a new connection on
        ''' every call unless ReuseConnection is on and one is cached; with reuse on, the first call
        ''' builds the connection and later calls return that same object.
        ''' </summary>
        Public Overrides Function AcquireConnection(ByVal txn As Object) As Object

            If MailAccountType = MailAccountTypeEnum.Undefined Then
                Return Nothing
            End If

            If _connection Is Nothing OrElse _reuseConnection = False Then
                _connection = GetConnection()
            End If

            Return _connection

        End Function

        ''' <summary>
        ''' With no argument, only the cached connection is released, and only if it reports
        ''' IsConnected; a never-acquired or already-closed cache is left alone.
        ''' </summary>
        Public Overrides Sub ReleaseConnection(ByVal connection As Object)

            If (connection Is Nothing = True) Then

                ' If no connection specified, releas our own connection...
                If (_connection Is Nothing = False) Then

                    If (_connection.IsConnected = True) Then

                        ' ReuseConnection is switched off just for the release call and restored
                        ' in Finally, even when the release throws, so the object's own reuse
                        ' setting survives.
                        Dim reuseCurrentSetting As Boolean = _connection.ReuseConnection

                        ' We must release the connection even if the value is to be reused...
                        _connection.ReuseConnection = False

                        Try
                            _connection.ReleaseConnection()
                        Finally
                            ' Set the value to whatever it used to be...
                            _connection.ReuseConnection = reuseCurrentSetting
                        End Try

                    End If

                End If

            Else

                ' If a certain connection is specified, release that...
                Dim intConnection As BaseMailConnection = TryCast(connection, BaseMailConnection)

                ' An argument that is not a BaseMailConnection is ignored without error.
                If (intConnection Is Nothing = False) Then
                    intConnection.ReleaseConnection()
                End If

            End If

        End Sub


        ''' <summary>
        ''' Builds a new object on each call. The type-specific settings are applied first through
        ''' the interface each class exposes: POP3 gets the SSL and SPA flags, IMAP gets the
        ''' encryption type and root folder, and SMTP gets only the encryption type. MailAccountType
        ''' must be one of these three before calling; AcquireConnection screens out Undefined.
        ''' </summary>
        Public Function GetConnection() As BaseMailConnection

            Dim connection As BaseMailConnection = Nothing
            Select Case MailAccountType

                Case MailAccountTypeEnum.Pop3__For_Reading_Emails

                    connection = New Pop3ConnectionManager

                    With CType(connection, IPop3Connection)
                        .UsesSSLConnection = _requiresSSLConnection
                        .ConnectionRequiresSPA = _connectionRequiresSPA
                    End With

                Case MailAccountTypeEnum.IMAP__For_Reading_Emails

                    connection = New IMapConnectionManager

                    With CType(connection, IMapConnection)
                        .EncryptionType = _encryptedConnectionType
                        .RootFolder = _rootFolder
                    End With

                Case MailAccountTypeEnum.SMTP__For_Sending_Emails

                    connection = New SMTPConnectionManager

                    With CType(connection, IOutgoingMailConnection)
                        .EncryptionType = _encryptedConnectionType
                    End With

            End Select


            ' These are applied after the Select so every account type gets the same server, port,
            ' timeout and credentials.
            connection.ServerPort = _serverPort
            connection.ServerTimeout = _serverTimeout
            connection.Password = _password
            connection.ServerAddress = _serverAddress
            connection.UserName = _userName

            Return connection

        End Function


        ''' <summary>
        ''' Gives read access to the password, which the write-only Password property does not
        ''' allow.
        ''' </summary>
        Public Function GetPassword() As String

            Return _password

        End Function


        Public Function GetProxyPassword() As String

            Return _password

        End Function


        ''' <summary>
        ''' Validates the component.
        ''' </summary>
        ''' <param name="infoEvents">The events 
        ''' used for logging.</param>
        ''' <returns>The validation result of the component.</returns>
        Public Overrides Function Validate(ByVal infoEvents As IDTSInfoEvents) As DTSExecResult

            ' Perform the base validation...
            Return MyBase.Validate(infoEvents)

        End Function

#End Region

        ''' <summary>
        ''' Enable the use of e-mail authorization
        ''' </summary>
        <TaskProperty()>
        Public Property OutgoingRequiresAuth As Boolean
            Get
                Return _outGoingRequiresAuth
            End Get
            Set(value As Boolean)
                _outGoingRequiresAuth = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the SMTP connection setting.
        ''' </summary>
        <TaskProperty()>
        Public Property SMTPConnectionSetting As String
            Get
                Return _smtpConnectionSetting
            End Get
            Set(value As String)
                _smtpConnectionSetting = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the user name for authorization
        ''' </summary>
        ''' <value>User name</value>
        ''' <returns>The user name</returns>
        <TaskProperty()>
        Public Property SMTPConnectionUsername As String
            Get
                Return _smptConnectionUsername
            End Get
            Set(value As String)
                _smptConnectionUsername = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the password for SMTP authorization
        ''' </summary>
        <PasswordPropertyText(True)>
        Public WriteOnly Property SMTPConnectionPassword As String
            Set(value As String)
                ' Write-only, so the value can be set from outside but is read back only inside
                ' this class, for example by SaveToXML.
                _smtpConnectionPassword = value
            End Set
        End Property

        ''' <summary>
        ''' Enable the use of SPA authorization
        ''' </summary>
        <TaskProperty()>
        Public Property ConnectionRequiresSPA As Boolean
            Get
                Return _connectionRequiresSPA
            End Get
            Set(value As Boolean)
                _connectionRequiresSPA = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the account type. All account types are POP3, IMAP or SMTP.
        ''' </summary>
        <TaskProperty()>
        Public Property MailAccountType() As MailAccountTypeEnum
            Get
                Return _mailAccountType
            End Get

            Set(value As MailAccountTypeEnum)
                _mailAccountType = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the server to connect to.
        ''' </summary>
        <TaskProperty()>
        Public Property ServerAddress() As String
            Get
                Return _serverAddress
            End Get

            Set(value As String)
                _serverAddress = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the username used to authenticate with the server.
        ''' </summary>
        <TaskProperty()>
        Public Property UserName() As String
            Get
                Return _userName
            End Get

            Set(value As String)
                _userName = value
            End Set

        End Property

        ''' <summary>
        ''' Sets the password used to authenticate with the server.
        ''' </summary>
        <PasswordPropertyText(True)>
        Public WriteOnly Property Password() As String
            Set(value As String)
                ' Write-only; GetPassword reads it, and SaveToXML writes it as a sensitive
                ' element.
                _password = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the port to connect.
        ''' </summary>
        <TaskProperty()>
        Public Property ServerPort() As Integer
            Get
                Return _serverPort
            End Get

            Set(value As Integer)
                _serverPort = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or sets if the use of SSL is required.
        ''' </summary>
        <TaskProperty()>
        Public Property RequiresSSLConnection() As Boolean
            Get
                Return _requiresSSLConnection
            End Get

            Set(value As Boolean)
                _requiresSSLConnection = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the type of encryption needed. This property is applicable for IMAP and STMP connections.
        ''' </summary>
        <TaskProperty()>
        Public Property EncryptedConnectionType() As MailEncryptionTypeEnum
            Get
                Return _encryptedConnectionType
            End Get

            Set(value As MailEncryptionTypeEnum)
                _encryptedConnectionType = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the server timeout.
        ''' </summary>
        <TaskProperty()>
        Public Property ServerTimeout() As Integer
            Get
                Return _serverTimeout
            End Get

            Set(value As Integer)
                _serverTimeout = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or sets the root folder for IMAP connections.
        ''' </summary>
        <TaskProperty()>
        Public Property RootFolder() As String
            Get
                Return _rootFolder
            End Get

            Set(value As String)
                _rootFolder = value
            End Set

        End Property

        ''' <summary>
        ''' Gets or sets whether the connection has to be reused between validation and actual operation.
        ''' </summary>
        <TaskProperty()>
        Public Property ReuseConnection() As Boolean
            Get
                Return _reuseConnection
            End Get

            Set(value As Boolean)
                _reuseConnection = value
            End Set

        End Property

    End Class

End Namespace
