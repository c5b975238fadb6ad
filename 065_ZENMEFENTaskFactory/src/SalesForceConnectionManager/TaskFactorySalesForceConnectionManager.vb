' Holds the SalesForce login, server URL, timeout and proxy settings for an SSIS connection
' manager, saves them to package XML and gives tasks a configured SalesForceConnection. Each
' setting lives in a private field. Property setters copy the new value onto any live connection
' and raise a reset flag, and AcquireConnection closes and rebuilds the connection when that flag
' is set or no connection exists. SharedMethods lets data-flow components look up this manager by
' runtime connection name and acquire its connection. GzipWebRequest wraps a WebRequest so that
' the request body it hands out is gzip-compressed.
Imports ZENMEFEN.TaskFactory
Imports System.ComponentModel

Imports System.Xml
Imports System.Net
Imports System.Runtime.InteropServices

Imports Microsoft.SqlServer.Dts.Runtime
Imports System.IO.Compression
Imports System.IO

Namespace SalesForceConnectionManager
    ''' <summary>
    ''' Registers the class with SSIS as connection type "SALESFORCE TF" and names the UI type that
    ''' the designer opens to edit it.
    ''' </summary>
    <DtsConnection(ConnectionContact:="GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example", ConnectionType:="SALESFORCE TF", DisplayName:="Task Factory SalesForce.com Connection Manager", LocalizationType:=GetType(TaskFactorySalesForceConnectionManager), Description:="Task Factory Connection Manager for SalesForce.com", UITypeName:="ZENMEFEN.TaskFactory.SalesForceConnectionManager.UI.SalesForceConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")> _
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class TaskFactorySalesForceConnectionManager
        Inherits ConnectionManagerBase
        Implements IDTSComponentPersist, ISalesForceConnectionManager

        ''' <summary>
        ''' The cached connection returned by AcquireConnection; it stays Nothing until the first
        ''' acquire, and the ConnectionString setter sets it back to Nothing.
        ''' </summary>
        Private m_InnerConnection As SalesForceConnection
        ''' <summary>
        ''' Set by every setting's setter except ReuseConnectionAcrossAllTasks, and cleared by
        ''' AcquireConnection; while True, the next acquire closes the cached connection and builds
        ''' a new one.
        ''' </summary>
        Private m_ResetConnection As Boolean = False
        Private m_UseProxy As Boolean = False
        Private m_ProxyHost As String = String.Empty
        Private m_ProxyPort As Integer = 0
        Private m_ProxyUsername As String = String.Empty
        Private m_ProxyDomain As String = String.Empty
        Private m_ProxyPassword As String = String.Empty
        Private m_SalesForceUsername As String = String.Empty
        Private m_SalesForcePassword As String = String.Empty
        Private m_SalesForseServerURL As String = String.Empty
        Private m_ProxyAuthorizationScheme As GarbeNix.Common.Wrappers.AuthorizationScheme
        ''' <summary>
        ''' Matches the 60 that CreateInnerConnectionFromConnectionString uses when the connection
        ''' string has no Timeout value.
        ''' </summary>
        Private m_Timeout As Integer = 60
        ''' <summary>
        ''' Only stored and read back here; this class itself never checks it when acquiring a
        ''' connection.
        ''' </summary>
        Private m_reuseConnectionAcrossAllTasks As Boolean = True


#Region " Save and Load from XML "

        'Load and save values from XML document
        Public Overloads Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            ' The element name is the runtime class name, the same name SaveToXML gives the
            ' element it creates, so a saved element loads back only into this class.
            Dim nodeName As String = Me.[GetType]().Name

            Dim elementNode As XmlNode
            Dim elementAttribute As String

            ' Check that this is the right node.
            If node.Name <> nodeName Then
                ' A generic Exception is thrown, so loading stops and no partly read state is
                ' merged.
                Throw New Exception("Persisted element is not of type " + nodeName)
            End If

            ' Load values from XML
            elementAttribute = node.GetAttribute("ConnectionString", "") 'Load attributes
            ' A non-empty attribute goes through the ConnectionString setter, which parses every
            ' setting and drops any cached connection; otherwise PropertyPersister reads the
            ' properties from the element.
            If (Not (String.IsNullOrEmpty(elementAttribute))) Then
                ConnectionString = elementAttribute
            Else

                PropertyPersister.LoadFromXML(Me, node, infoEvents)
            End If

            ' Child elements are read after the connection string, so a Password or ProxyPassword
            ' element overrides any password taken from the string. A password with no element
            ' keeps its current value rather than being cleared.
            For Each elementNode In node.ChildNodes 'Load elements
                If elementNode.Name = "Password" Then
                    m_SalesForcePassword = elementNode.InnerText
                End If

                If elementNode.Name = "ProxyPassword" Then
                    m_ProxyPassword = elementNode.InnerText
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes one element named after the class, with the full connection string as an
        ''' attribute and each non-empty password as its own child element, so LoadFromXML can read
        ''' all of it back.
        ''' </summary>
        Public Overloads Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
            Dim nodeName As [String] = Me.[GetType]().Name
            Dim dataNode As XmlElement = doc.CreateElement([String].Empty, nodeName, [String].Empty)
            ' The element is appended to the document itself and so becomes its root; this needs
            ' doc to have no root element yet.
            Dim connectionStringNode As XmlNode = doc.AppendChild(dataNode)
            Dim connectionStringAttribute As XmlAttribute = doc.CreateAttribute("ConnectionString")
            connectionStringAttribute.Value = Me.ConnectionString
            Dim passwordAttribute As XmlAttribute = dataNode.Attributes.Append(connectionStringAttribute)

            ' Empty passwords produce no element, and on load the field then keeps whatever the
            ' connection string supplied.
            If (Not String.IsNullOrEmpty(m_SalesForcePassword)) Then
                Dim passwordNode As XmlNode = dataNode.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "Password", m_SalesForcePassword))
            End If

            If (Not String.IsNullOrEmpty(m_ProxyPassword)) Then
                Dim proxyPasswordNode As XmlNode = dataNode.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", m_ProxyPassword))
            End If
        End Sub

#End Region

        'Create and return supporting class
        Public Overrides Function AcquireConnection(txn As [Object]) As [Object]
            ' Rebuilds only when no connection is cached or a setting changed since the last
            ' build; otherwise every caller gets the same cached instance back.
            If m_InnerConnection Is Nothing OrElse m_ResetConnection Then
                m_ResetConnection = False

                ' The old instance is closed before it is replaced, so callers still holding it
                ' should not keep using it after a setting changes.
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.Close()
                End If

                ' The flag from IsNet45Installed is passed to the SalesForceConnection
                ' constructor, and the login, timeout and server URL are copied from the fields.
                m_InnerConnection = New SalesForceConnection(ZENMEFEN.TaskFactory.SharedMethods.IsNet45Installed()) With {
                    .Password = m_SalesForcePassword,
                    .Timeout = m_Timeout,
                    .UserName = m_SalesForceUsername,
                    .ServerURL = m_SalesForseServerURL
                }

                ' Proxy settings are copied only when UseProxy is True. Without a proxy, a new
                ' connection gets none of the proxy fields, even if they hold values.
                If (m_UseProxy) Then
                    m_InnerConnection.ProxyAuthorizationScheme = m_ProxyAuthorizationScheme
                    m_InnerConnection.UseProxy = True
                    m_InnerConnection.ProxyHost = m_ProxyHost
                    m_InnerConnection.ProxyPassword = m_ProxyPassword
                    m_InnerConnection.ProxyPort = m_ProxyPort
                    m_InnerConnection.ProxyUserName = m_ProxyUsername
                    m_InnerConnection.ProxyDomain = m_ProxyDomain
                End If
            End If

            Return m_InnerConnection
        End Function

        Public Overrides Property ConnectionString As String
            Get
                ' Built by PropertyPersister from this object's properties, so the string always
                ' reflects the current field values rather than the last string that was assigned.
                Return PropertyPersister.PersistObjectToConnectionString(Me)
            End Get
            Set(value As String)
                ' The base value is stored first, and then each setting is parsed out of the
                ' string into the matching property.
                MyBase.ConnectionString = value
                CreateInnerConnectionFromConnectionString(value)

                ' The parse calls property setters that only patch a live connection, so the
                ' connection is closed and discarded here to force a full rebuild on the next
                ' AcquireConnection.
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.Close()
                    m_InnerConnection = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' An empty or Nothing string changes nothing. Keys read without a length check fall back
        ''' to their defaults when missing, for example Timeout becomes 60 and Username becomes "".
        ''' Keys read behind a Trim().Length check leave the property unchanged when missing or
        ''' blank.
        ''' </summary>
        Private Sub CreateInnerConnectionFromConnectionString(connectionString As String)
            If (Not String.IsNullOrEmpty(connectionString)) Then
                ' Timeout, Username, UseProxy, ProxyHost, ServerURL and ProxyUserName are always
                ' overwritten. For example, a string without UseProxy turns the proxy off.
                Me.Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(connectionString, "Timeout", 60))
                Me.Username = PropertyPersister.GetValueFromConnectionString(connectionString, "Username", "")
                Me.UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(connectionString, "UseProxy", False))
                Me.ProxyHost = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyHost", "")
                Me.ServerURL = PropertyPersister.GetValueFromConnectionString(connectionString, "ServerURL", "")

                ' ProxyPort is converted with Convert.ToInt32 only when the value is non-blank. A
                ' blank or missing port keeps the previous number, for example 8080 stays 8080,
                ' and a non-numeric value throws a FormatException.
                If (PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPort", "").Trim().Length > 0) Then
                    Me.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPort", ""))
                End If

                Me.ProxyUserName = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyUserName", "")

                ' Convert.ToBoolean accepts only "True" or "False" in any letter case; other text
                ' throws a FormatException.
                If (PropertyPersister.GetValueFromConnectionString(connectionString, "ReuseConnectionAcrossAllTasks", "").Trim().Length > 0) Then
                    Me.ReuseConnectionAcrossAllTasks = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(connectionString, "ReuseConnectionAcrossAllTasks", ""))
                End If

                If (PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyDomain", "").Trim().Length > 0) Then
                    Me.ProxyDomain = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyDomain", "")
                End If

                ' Passwords are written straight to the fields instead of through the setters, and
                ' a blank value keeps the existing password.
                If (PropertyPersister.GetValueFromConnectionString(connectionString, "Password", "").Trim().Length > 0) Then
                    m_SalesForcePassword = PropertyPersister.GetValueFromConnectionString(connectionString, "Password", "")
                End If

                If (PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPassword", "").Trim().Length > 0) Then
                    m_ProxyPassword = PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyPassword", "")
                End If

                ' The scheme is read as an Integer (0 if the parse finds nothing) and assigned to
                ' the enum-typed property.
                If (PropertyPersister.GetValueFromConnectionString(connectionString, "ProxyAuthorizationScheme", "").Trim().Length > 0) Then
                    Me.ProxyAuthorizationScheme = PropertyPersister.GetValueFromConnectionString(Of Integer)(connectionString, "ProxyAuthorizationScheme", 0)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Checks run in order and stop at the first failure, so only one error is raised per call,
        ''' and each failure returns Canceled. The proxy host is required only when UseProxy is
        ''' True, and the base class validates only when all three checks pass.
        ''' </summary>
        Public Overrides Function Validate(infoEvents As IDTSInfoEvents) As DTSExecResult
            Dim result As DTSExecResult

            ' Length is read directly, so these checks expect the fields to be non-Nothing; the
            ' fields start as String.Empty.
            If m_SalesForceUsername.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager2", "A username has not been entered.", "", 0)
                result = DTSExecResult.Canceled
            ElseIf m_SalesForcePassword.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager2", "A password has not been entered.", "", 0)
                result = DTSExecResult.Canceled
            ElseIf (m_UseProxy AndAlso m_ProxyHost.Length = 0) Then
                infoEvents.FireError(0, "SalesForceConnectionManager2", "A proxy host has not been entered.", "", 0)
                result = DTSExecResult.Canceled
            Else
                result = MyBase.Validate(infoEvents)
            End If

            Return result
        End Function


        ''' <summary>
        ''' Gets or sets the <see cref="GarbeNix.Common.Wrappers.AuthorizationScheme"> scheme </see> used to authorize the proxy connection
        ''' </summary>
        <TaskProperty>
        Public Property ProxyAuthorizationScheme As GarbeNix.Common.Wrappers.AuthorizationScheme
            Get
                Return m_ProxyAuthorizationScheme
            End Get
            Set(value As GarbeNix.Common.Wrappers.AuthorizationScheme)
                ' Every setting setter follows this pattern: store the field, patch the live
                ' connection if one exists, and raise the reset flag so the next AcquireConnection
                ' builds a fresh connection.
                m_ProxyAuthorizationScheme = value
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.ProxyAuthorizationScheme = value
                End If
                m_ResetConnection = True
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the user name for salesforce.com account
        ''' </summary>
        <TaskProperty>
        Public Property Username As String
            Get
                Return m_SalesForceUsername
            End Get
            Set(value As String)
                m_SalesForceUsername = value
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.UserName = value
                End If

                m_ResetConnection = True
            End Set
        End Property

        <TaskProperty>
        Public Property ServerURL As String
            Get
                Return m_SalesForseServerURL
            End Get
            Set(value As String)
                m_SalesForseServerURL = value
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.ServerURL = value
                End If
                m_ResetConnection = True
            End Set
        End Property

        ''' <summary>
        ''' Sets the password to access to the salesforce.com. use it if the connection string was saved to a file in unencrypted form
        ''' </summary>
        <PasswordPropertyText(True)>
        Public WriteOnly Property Password As String
            Set(passwordValue As String)
                m_SalesForcePassword = passwordValue
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.Password = passwordValue
                End If
                m_ResetConnection = True
            End Set
        End Property

        ''' <summary>
        ''' Retrieve the password to access to the salesforce.com
        ''' </summary>
        Public Function GetPassword() As String Implements ISalesForceConnectionManager.GetPassword
            Return m_SalesForcePassword
        End Function

        ''' <summary>
        ''' Gets or sets the timeout to send  to SalesForce.com for answer
        ''' </summary>
        <TaskProperty>
        Public Property Timeout As Integer
            Get
                Return m_Timeout
            End Get
            Set(value As Integer)
                m_Timeout = value
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.Timeout = value
                End If
                m_ResetConnection = True
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value to use proxy or not
        ''' </summary>
        <TaskProperty>
        Public Property UseProxy As Boolean
            Get
                Return m_UseProxy
            End Get
            Set(value As Boolean)
                m_UseProxy = value
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.UseProxy = value
                End If
                m_ResetConnection = True
            End Set
        End Property

        <TaskProperty>
        Public Property ProxyHost As String
            Get
                Return m_ProxyHost
            End Get
            Set(value As String)
                ' Patches the live connection before storing the field, the reverse of most
                ' setters; the result is the same because both run before the flag is set.
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.ProxyHost = value
                End If
                m_ProxyHost = value
                m_ResetConnection = True
            End Set
        End Property

        <TaskProperty>
        Public Property ProxyUserName As String
            Get
                Return m_ProxyUsername
            End Get
            Set(value As String)
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.ProxyUserName = value
                End If
                m_ProxyUsername = value
                m_ResetConnection = True
            End Set
        End Property

        <TaskProperty>
        Public Property ProxyDomain As String
            Get
                Return m_ProxyDomain
            End Get
            Set(value As String)
                m_ProxyDomain = value
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.ProxyDomain = value
                End If

                m_ResetConnection = True
            End Set
        End Property

        ''' <summary>
        ''' Write-only, so the proxy password can be read back only through GetProxyPassword.
        ''' </summary>
        <PasswordPropertyText(True)>
        Public WriteOnly Property ProxyPassword As String
            Set(passwordValue As String)
                m_ProxyPassword = passwordValue
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.ProxyPassword = passwordValue
                End If
                m_ResetConnection = True
            End Set
        End Property
        ''' <summary>
        ''' Gets the proxy password that is stored separately from the connection string
        ''' </summary>
        Public Function GetProxyPassword() As String Implements ISalesForceConnectionManager.GetProxyPassword
            Return m_ProxyPassword
        End Function

        ''' <summary>
        ''' Zero is the initial value, and the connection string parse leaves it unchanged when no
        ''' port is given.
        ''' </summary>
        <TaskProperty>
        Public Property ProxyPort As Integer
            Get
                Return m_ProxyPort
            End Get
            Set(value As Integer)

                m_ProxyPort = value
                If (Not m_InnerConnection Is Nothing) Then
                    m_InnerConnection.ProxyPort = value
                End If

                m_ResetConnection = True
            End Set


        End Property
        ''' <summary>
        ''' Unlike the other settings, this setter neither touches the live connection nor sets the
        ''' reset flag, so changing it never causes a rebuild.
        ''' </summary>
        <TaskProperty()> _
        Public Property ReuseConnectionAcrossAllTasks As Boolean
            Get
                Return m_reuseConnectionAcrossAllTasks
            End Get
            Set(ByVal value As Boolean)
                m_reuseConnectionAcrossAllTasks = value
            End Set
        End Property

    End Class


End Namespace

Namespace SalesForceConnectionManager
    Public Class SharedMethods
        ''' <summary>
        ''' Throws on a Nothing name or metadata, or a missing collection. Otherwise it returns the
        ''' managed wrapper for the named runtime connection, or Nothing when reading the wrapper's
        ''' InnerObject throws a NullReferenceException.
        ''' </summary>
        Public Overloads Shared Function GetConnectionManagerFromRuntimeCollection(runtimeConnectionName As String, metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As ConnectionManager
            If runtimeConnectionName Is Nothing Then
                Throw New ArgumentNullException("runtimeConnectionName")
            End If
            If metaData Is Nothing Then
                Throw New ArgumentNullException("metaData")
            End If
            If metaData.RuntimeConnectionCollection Is Nothing Then
                Throw New Exception("Runtime connection collection is null")
            End If

            Dim runtimeConnection As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSRuntimeConnection100

            ' The lookup is by runtime connection name, not by the connection manager's own name.
            runtimeConnection = metaData.RuntimeConnectionCollection(runtimeConnectionName)
            If runtimeConnection Is Nothing Then
                Throw New Exception("Unable to find runtime connection with name """ + runtimeConnectionName + """.")
            End If

            ' DtsConvert.GetWrapper turns the runtime's native connection manager interface into a
            ' managed ConnectionManager so that callers can call AcquireConnection on it.
            Dim wrapper As ConnectionManager = Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetWrapper(runtimeConnection.ConnectionManager)

            ' Reading InnerObject is only a probe: the value is discarded, and a
            ' NullReferenceException here makes the method return Nothing instead of a wrapper
            ' with no inner object.
            Try
                Dim Test As Object = wrapper.InnerObject
            Catch ex As NullReferenceException
                Return Nothing
            End Try

            Return wrapper
        End Function

        ''' <summary>
        ''' Throws on a Nothing manager; otherwise it acquires with no transaction and returns the
        ''' result as a SalesForceConnection.
        ''' </summary>
        Public Overloads Shared Function GetConnectionFromConnectionManager(connectionManager As ConnectionManager) As SalesForceConnection
            If connectionManager Is Nothing Then
                Throw New ArgumentNullException("connectionManager")
            End If

            Dim sfconnectionManager As SalesForceConnection = Nothing

            ' With TaskFactorySalesForceConnectionManager behind the wrapper, this returns its
            ' cached connection or builds a new one. The result is converted on assignment, so a
            ' manager that returns another type fails at this line.
            sfconnectionManager = connectionManager.AcquireConnection(Nothing)


            Return sfconnectionManager
        End Function


    End Class
End Namespace

Namespace SalesForceConnectionManager
    ''' <summary>
    ''' A pass-through WebRequest that forwards every call and property to the inner request, except
    ''' that request body streams are wrapped in a GZipStream. Responses are returned from the inner
    ''' request unchanged.
    ''' </summary>
    Class GzipWebRequest
        Inherits WebRequest
        Private innerRequest As WebRequest
        Private myCompressionStream As Stream

        Public Sub New(ByVal innerRequest As WebRequest)
            Me.innerRequest = innerRequest
            ' The header is set once, on construction, through the inner request's Headers, so
            ' every body written through this wrapper is marked as gzip.
            Me.innerRequest.Headers("Content-Encoding") = "gzip"
        End Sub

        Public Overrides Function BeginGetRequestStream(ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
            Return innerRequest.BeginGetRequestStream(callback, state)
        End Function

        Public Overrides Function BeginGetResponse(ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
            Return innerRequest.BeginGetResponse(callback, state)
        End Function
        ''' <summary>
        ''' Both the synchronous and the asynchronous paths go through the same helper, so either
        ''' way the caller writes into the compressing stream.
        ''' </summary>
        Public Overrides Function EndGetRequestStream(ByVal asyncResult As IAsyncResult) As Stream
            Return GetCompressionStreamAndModifyHeaders(innerRequest.EndGetRequestStream(asyncResult))
        End Function
        Public Overrides Function EndGetResponse(ByVal asyncResult As IAsyncResult) As WebResponse
            Return innerRequest.EndGetResponse(asyncResult)
        End Function
        Public Overrides Function GetRequestStream() As Stream
            Return GetCompressionStreamAndModifyHeaders(innerRequest.GetRequestStream())
        End Function
        Public Overrides Function GetResponse() As WebResponse
            Return innerRequest.GetResponse()
        End Function
        ''' <summary>
        ''' The GZipStream is created on the first call and cached, so later calls return that same
        ''' stream and ignore the stream passed in. The caller must close it so that the last
        ''' compressed block and the gzip trailer are written to the inner stream.
        ''' </summary>
        Private Function GetCompressionStreamAndModifyHeaders(ByVal resultStream As Stream) As Stream
            If myCompressionStream Is Nothing Then
                myCompressionStream = New GZipStream(resultStream, CompressionMode.Compress)
            End If
            Return myCompressionStream
        End Function


        ''' <summary>
        ''' ContentLength is forwarded as set; the wrapper does not change it to match the smaller
        ''' compressed body.
        ''' </summary>
        Public Overrides Property ContentLength() As Long
            Get
                Return Me.innerRequest.ContentLength
            End Get
            Set(ByVal value As Long)
                Me.innerRequest.ContentLength = value
            End Set
        End Property

        Public Overrides Property ContentType() As String
            Get
                Return Me.innerRequest.ContentType
            End Get
            Set(ByVal value As String)
                Me.innerRequest.ContentType = value
            End Set
        End Property

        Public Overrides Property Credentials() As ICredentials
            Get
                Return Me.innerRequest.Credentials
            End Get
            Set(ByVal value As ICredentials)
                Me.innerRequest.Credentials = value
            End Set
        End Property

        Public Overrides Property Headers() As WebHeaderCollection
            Get
                Return Me.innerRequest.Headers
            End Get
            Set(ByVal value As WebHeaderCollection)
                Me.innerRequest.Headers = value
            End Set
        End Property

        Public Overrides Property Method() As String
            Get
                Return Me.innerRequest.Method
            End Get
            Set(ByVal value As String)
                Me.innerRequest.Method = value
            End Set
        End Property

        Public Overrides Property PreAuthenticate() As Boolean
            Get
                Return Me.innerRequest.PreAuthenticate
            End Get
            Set(ByVal value As Boolean)
                Me.innerRequest.PreAuthenticate = value
            End Set
        End Property

        Public Overrides ReadOnly Property RequestUri() As Uri
            Get
                Return Me.innerRequest.RequestUri
            End Get
        End Property
    End Class
End Namespace
