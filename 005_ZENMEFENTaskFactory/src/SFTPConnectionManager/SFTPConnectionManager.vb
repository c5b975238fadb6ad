' Holds the settings for an SFTP connection in the Integration Services (DTS) runtime, saves them
' into a package and builds SFTPConnection objects from them. Settings travel as a connection
' string. The ConnectionString getter serialises the manager through PropertyPersister, and the
' setter parses a string back in HydrateObjectWithConnectionString. The password, proxy password
' and key file pass phrase have write-only properties and are also saved as separate sensitive XML
' elements. LoadFromXML applies those elements after the connection string, so they take
' precedence. AcquireConnection copies the stored settings onto a new SFTPConnection through
' ConfigureConnection, or hands back the existing one when reuse is on, and ReleaseConnection
' disconnects it.
Imports ChilkatX = Chilkat

Namespace SFTPConnectionManager

	''' <summary>
	''' Registers the class with the DTS runtime under connection type SFTPConnection. The designer
	''' finds its editor through the assembly-qualified UITypeName string, so that string must match
	''' the UI assembly exactly.
	''' </summary>
	<Microsoft.SqlServer.Dts.Runtime.DtsConnection(ConnectionType:="SFTPConnection", _
			   DisplayName:="TF SFTP Connection Manager", _
			   Description:="Connection manager for SFTP tasks", _
			   LocalizationType:=GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager), _
			   ConnectionContact:="Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example", _
			   UITypeName:="ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")> _
	<ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> Public Class SFTPConnectionManager
		Inherits Microsoft.SqlServer.Dts.Runtime.ConnectionManagerBase

		Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist

		''' <summary>
		''' Guards the create-or-reuse decision in AcquireConnection, so that callers on different
		''' threads do not each replace mConnection at once.
		''' </summary>
		Private _connectionLock As New Object
		''' <summary>
		''' The last connection built by AcquireConnection. With reuse on, it is handed back to
		''' every later caller, and ReleaseConnection(Nothing) acts on it.
		''' </summary>
		Private mConnection As SFTPConnection
		''' <summary>
		''' None means unconfigured. While it stays None, AcquireConnection returns Nothing and
		''' Validate reports Failure.
		''' </summary>
		Private mConnectionType As Enums.ConnectionTypeEnum = Enums.ConnectionTypeEnum.None

		Private mHost As String = String.Empty
		''' <summary>
		''' Stays 0 only until a non-empty connection string is parsed. Parsing assigns 22 when the
		''' string has no Port key.
		''' </summary>
		Private mPort As Integer = 0
		Private mUserName As String = String.Empty
		Private mPassword As String = String.Empty
		Private mTimeout As Integer = 60
		Private mDefaultRemoteDirectory As String = String.Empty
        Private mUseProxy As Boolean = False
        ''' <summary>
        ''' When True, AcquireConnection keeps returning the same SFTPConnection instead of building
        ''' one per call.
        ''' </summary>
        Private mReuseConnection As Boolean = False

		Private mProxyType As Enums.ProxyTypeEnum = Enums.ProxyTypeEnum.None
		Private mProxyHost As String = String.Empty
		Private mProxyPassword As String = String.Empty
		Private mProxyPort As Integer = 0
		Private mProxyUsername As String = String.Empty

		Private mUseBinaryTransfer As Boolean = True
		Private mUsePassiveMode As Boolean = True
		''' <summary>
		''' Persisted and parsed like the other settings, but ConfigureConnection does not copy it
		''' onto the connection.
		''' </summary>
		Private mIgnoreServerIP As Boolean = True
        Private mTransferBufferSize As Integer = 0
        Private mSSLVersion As Enums.SFTPSSLVersion = Enums.SFTPSSLVersion.AutoDetect
		Private mMaxSSLVersion As Enums.SFTPSSLVersion = Enums.SFTPSSLVersion.AutoDetect
        Private _AuthenticationMode As Enums.SFTPAuthenticationMode = Enums.SFTPAuthenticationMode.ByPassword
        Private _KeyFile As String = String.Empty
        Private mKeyFilePassPhrase As String = String.Empty

		''' <summary>
		''' Restores state from the element written by SaveToXML. It uses the ConnectionString
		''' attribute when present and otherwise falls back to a property-by-property load; the
		''' sensitive child elements are read last in both cases.
		''' </summary>
		Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
			Dim connStringAttribute = node.Attributes.GetNamedItem("ConnectionString")
			If connStringAttribute IsNot Nothing Then
				' Goes through the property setter, so the string is stored in the base class and
				' also parsed into the fields.
				Me.ConnectionString = connStringAttribute.Value
			Else
				'If connection is empty XmlPersist everything from persistable properties
				PropertyPersister.LoadFromXML(Me, node, infoEvents)
			End If

			'BIDS tends to jime with the _encrypted properties a bit so we check the base properties too
			For Each childNode As System.Xml.XmlNode In node.ChildNodes
				' Runs after the connection string, so a child element wins. For example, a string
				' holding Password=a plus a Password element holding b leaves mPassword as b.
				If childNode.Name = "Password" Then Me.mPassword = childNode.InnerText
				If childNode.Name = "ProxyPassword" Then Me.mProxyPassword = childNode.InnerText
				If childNode.Name = "KeyFilePassPhrase" Then Me.mKeyFilePassPhrase = childNode.InnerText
			Next
		End Sub

		Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
			' The element is named after the runtime type, and LoadFromXML later receives that
			' same element as its node.
			Dim name As String = Me.GetType.Name

			Dim el As Xml.XmlElement = doc.CreateElement(String.Empty, name, String.Empty)
			doc.AppendChild(el)

			'Persist-a-connection-string!
			Dim connAttribute As System.Xml.XmlAttribute = doc.CreateAttribute("ConnectionString")
			' The getter rebuilds the string from the current properties rather than returning the
			' last string assigned.
			connAttribute.Value = Me.ConnectionString
			el.Attributes.Append(connAttribute)

			' Null or empty secrets produce no element. On reload, those fields therefore keep
			' whatever the connection string gave them.
			If mPassword IsNot Nothing AndAlso mPassword.Length > 0 Then
				el.AppendChild(SharedMethods.CreateSensitiveElement(doc, "Password", mPassword))
			End If
			If mProxyPassword IsNot Nothing AndAlso mProxyPassword.Length > 0 Then
				el.AppendChild(SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", mProxyPassword))
			End If
			If mKeyFilePassPhrase IsNot Nothing AndAlso mKeyFilePassPhrase.Length > 0 Then
				el.AppendChild(SharedMethods.CreateSensitiveElement(doc, "KeyFilePassPhrase", mKeyFilePassPhrase))
			End If
		End Sub

		''' <summary>
		''' Returns Nothing while no connection type is chosen. With reuse off, every call builds
		''' and configures a new SFTPConnection. With reuse on, only the first call does; later
		''' calls return the stored instance without reapplying settings, so property changes made
		''' after that first acquire never reach it.
		''' </summary>
		Public Overrides Function AcquireConnection(ByVal txn As Object) As Object

			If mConnectionType = Enums.ConnectionTypeEnum.None Then
				Return Nothing
			End If
			SyncLock _connectionLock
				' Example: with ReuseConnection False, two calls yield two distinct objects. With
				' True, the second call skips this block and returns the first object.
				If mConnection Is Nothing OrElse Me.ReuseConnection = False Then
					mConnection = New SFTPConnection(Me.mConnectionType)
                    ' Settings are copied once, here, so the connection holds a snapshot of the
                    ' manager's fields as they were at acquire time.
                    ConfigureConnection()
                    Return mConnection
				End If
			End SyncLock
			' Reached only when reuse is on and a connection already exists.
			Return mConnection
        End Function

        ''' <summary>
        ''' Requires mConnection to be assigned already. AuthenticationMode and KeyFile are read
        ''' through their properties; the other settings are read straight from the fields.
        ''' </summary>
        Private Sub ConfigureConnection()
            With mConnection
                .DefaultDirectory = Me.mDefaultRemoteDirectory
                .Host = Me.mHost
                .Password = Me.mPassword
                .Port = mPort
                .ProxyHost = mProxyHost
                .ProxyType = Me.mProxyType
                .ProxyPassword = Me.mProxyPassword
                .ProxyPort = Me.mProxyPort
                .ProxyUsername = Me.mProxyUsername
                .Timeout = Me.mTimeout
                .UseProxy = Me.mUseProxy
                .Username = Me.mUserName
                .TransferBufferSize = Me.mTransferBufferSize
                .UseBinaryTransfer = Me.mUseBinaryTransfer
                .UsePassiveMode = Me.mUsePassiveMode
                ' The connection gets its own copy of the reuse flag, which ReleaseConnection
                ' switches off around Disconnect.
                .ReuseConnection = Me.mReuseConnection
                .SSLVersion = Me.mSSLVersion
                .MaxSSLVersion = Me.mMaxSSLVersion
                .AuthenticationMode = Me.AuthenticationMode
                .KeyFile = Me.KeyFile
                .KeyFilePassPhrase = Me.mKeyFilePassPhrase
            End With
        End Sub

		Public Overrides Property ConnectionString() As String
			Get
				' Built fresh on each read, so it reflects setter calls made after a string was
				' assigned.
				Return PropertyPersister.PersistObjectToConnectionString(Me)
			End Get
			Set(ByVal value As String)
				' The value is stored in the base class before parsing. Keys that are absent
				' either reset to defaults or keep their prior values, as described at
				' HydrateObjectWithConnectionString.
				MyBase.ConnectionString = value
				HydrateObjectWithConnectionString(value)
			End Set
		End Property

		''' <summary>
		''' Given Nothing, it disconnects the stored connection only if that connection is
		''' connected. Given an object, it disconnects that object, which must be an SFTPConnection
		''' or DirectCast throws InvalidCastException.
		''' </summary>
		Public Overrides Sub ReleaseConnection(ByVal connection As Object)

			If connection Is Nothing Then
				If mConnection IsNot Nothing AndAlso mConnection.IsConnected = True Then
					Dim reuseConnection As Boolean = Me.mConnection.ReuseConnection
					' Reuse is switched off only for this Disconnect call and set back in the
					' Finally block, so the connection keeps its reuse setting for later
					' acquisitions.
					mConnection.ReuseConnection = False
					Try
						Me.mConnection.Disconnect()
					Finally
						' The saved flag is written back only if the underlying connection object
						' still exists. The Finally block runs even when Disconnect throws.
						If Me.mConnection.IsConnectionObjectNull = False Then
							mConnection.ReuseConnection = reuseConnection
						End If
					End Try
				End If
			Else
				DirectCast(connection, SFTPConnection).Disconnect()
			End If
		End Sub

		''' <summary>
		''' Does nothing for a null or empty string. Otherwise, ten settings are always assigned,
		''' taking defaults when their key is missing: ConnectionType None, Port 22, Timeout 60,
		''' UseProxy False and empty strings. Every other setting changes only when its key has a
		''' non-blank value. For example, a string without TransferBufferSize leaves the current
		''' buffer size untouched.
		''' </summary>
		Private Sub HydrateObjectWithConnectionString(ByVal value As String)
			If String.IsNullOrEmpty(value) = False Then
				' The generic overload returns an Integer, which is assigned to the enum property
				' by implicit conversion.
				Me.ConnectionType = PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "ConnectionType", Enums.ConnectionTypeEnum.None)
				Me.DefaultRemoteDirectory = PropertyPersister.GetValueFromConnectionString(value, "DefaultRemoteDirectory", "")
				Me.Host = PropertyPersister.GetValueFromConnectionString(value, "Host", "")
				' Port=2222 gives 2222; a string with no Port key gives 22.
				Me.Port = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "Port", 22), Globalization.CultureInfo.InvariantCulture)
				Me.ProxyType = PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "ProxyType", Enums.ProxyTypeEnum.None)
				Me.Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "Timeout", 60), Globalization.CultureInfo.InvariantCulture)
				Me.UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(value, "UseProxy", False), Globalization.CultureInfo.InvariantCulture)
				Me.Username = PropertyPersister.GetValueFromConnectionString(value, "Username", "")
				Me.ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "")
				Me.ProxyUsername = PropertyPersister.GetValueFromConnectionString(value, "ProxyUsername", "")
				' The value is read as text first, so a blank value leaves ProxyPort unchanged.
				' Non-numeric text makes Convert.ToInt32 throw FormatException, and that exception
				' escapes the ConnectionString setter.
				If PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", "").Trim.Length > 0 Then
					Me.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", ""), Globalization.CultureInfo.InvariantCulture)
				End If

				If PropertyPersister.GetValueFromConnectionString(value, "UseBinaryTransfer", "").Trim.Length > 0 Then
					' The True fallback is not reached here, because the key has just been found
					' non-blank. Text other than True or False makes Convert.ToBoolean throw.
					Me.UseBinaryTransfer = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "UseBinaryTransfer", "True"), Globalization.CultureInfo.InvariantCulture)
				End If
				If PropertyPersister.GetValueFromConnectionString(value, "TransferBufferSize", "").Trim.Length > 0 Then
					Me.TransferBufferSize = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "TransferBufferSize", "0"), Globalization.CultureInfo.InvariantCulture)
				End If
				If PropertyPersister.GetValueFromConnectionString(value, "UsePassiveMode", "").Trim.Length > 0 Then
					Me.UsePassiveMode = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "UsePassiveMode", "True"), Globalization.CultureInfo.InvariantCulture)
				End If
				If PropertyPersister.GetValueFromConnectionString(value, "IgnoreServerIP", "").Trim.Length > 0 Then
					Me.IgnoreServerIP = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "IgnoreServerIP", "True"), Globalization.CultureInfo.InvariantCulture)
				End If
				' Secrets go straight into the fields, and a blank value keeps the previous secret
				' instead of clearing it.
				If PropertyPersister.GetValueFromConnectionString(value, "Password", "").Trim.Length > 0 Then
					mPassword = PropertyPersister.GetValueFromConnectionString(value, "Password", "")
				End If
				If PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "").Trim.Length > 0 Then
					mProxyPassword = PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "")
				End If
				If PropertyPersister.GetValueFromConnectionString(value, "ReuseConnection", "").Trim.Length > 0 Then
					Me.ReuseConnection = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "ReuseConnection", ""), Globalization.CultureInfo.InvariantCulture)
				End If

				If PropertyPersister.GetValueFromConnectionString(value, "SSLVersion", "").Trim.Length > 0 Then
					' The text is converted to the enum implicitly, so it is expected to hold the
					' enum's numeric value.
					Me.SSLVersion = PropertyPersister.GetValueFromConnectionString(value, "SSLVersion", "")
				End If
				If PropertyPersister.GetValueFromConnectionString(value, "MaxSSLVersion", "").Trim.Length > 0 Then
					Me.MaxSSLVersion = PropertyPersister.GetValueFromConnectionString(value, "MaxSSLVersion", "")
				End If

                If PropertyPersister.GetValueFromConnectionString(value, "AuthenticationMode", "").Trim.Length > 0 Then
                    ' Same numeric-text conversion as SSLVersion, here into
                    ' SFTPAuthenticationMode.
                    Me.AuthenticationMode = PropertyPersister.GetValueFromConnectionString(value, "AuthenticationMode", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "KeyFile", "").Trim.Length > 0 Then
                    Me.KeyFile = PropertyPersister.GetValueFromConnectionString(value, "KeyFile", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "KeyFilePassPhrase", "").Trim.Length > 0 Then
                    Me.KeyFilePassPhrase = PropertyPersister.GetValueFromConnectionString(value, "KeyFilePassPhrase", "")
                End If

            End If
		End Sub

		''' <summary>
		''' Checks only that a connection type is chosen. It reports Failure along
		''' with the error event.
		''' </summary>
		Public Overrides Function Validate(ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
			If (Me.mConnectionType = Enums.ConnectionTypeEnum.None) Then
				infoEvents.FireError(0, "SFTPConnectionManager", "A connection type has not been selected.", "", 0)
				Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Failure
			End If
			' Once a connection type is set, the base class decides the result.
			Return MyBase.Validate(infoEvents)
		End Function


		<TaskProperty()> _
		Public Property ConnectionType() As Enums.ConnectionTypeEnum
			Get
				Return mConnectionType
			End Get
			Set(ByVal value As Enums.ConnectionTypeEnum)
				mConnectionType = value
			End Set
		End Property

		<TaskProperty()> _
		Public Property Host() As String
			Get
				Return mHost
			End Get
			Set(ByVal value As String)
				mHost = value
			End Set
		End Property

		<TaskProperty()> _
		Public Property Port() As Integer
			Get
				Return mPort
			End Get
			Set(ByVal value As Integer)
				mPort = value
			End Set
		End Property

		<TaskProperty()> _
		Public Property Username() As String
			Get
				Return mUserName
			End Get
			Set(ByVal value As String)
				mUserName = value
			End Set
		End Property

		''' <summary>
		''' Has no getter, so the value can only be read back through GetPassword.
		''' </summary>
		<System.ComponentModel.PasswordPropertyText(True)> _
		Public WriteOnly Property Password() As String
			Set(ByVal value As String)
				mPassword = value
			End Set
		End Property

		Public Function GetPassword() As String
			Return mPassword
		End Function

		<TaskProperty()> _
		Public Property Timeout() As Integer
			Get
				Return mTimeout
			End Get
			Set(ByVal value As Integer)
				mTimeout = value
			End Set
		End Property


		<TaskProperty()> _
		Public Property DefaultRemoteDirectory() As String
			Get
				Return mDefaultRemoteDirectory
			End Get
			Set(ByVal value As String)
				mDefaultRemoteDirectory = value
			End Set
		End Property

		<TaskProperty()> _
		Public Property UseProxy() As Boolean
			Get
				Return mUseProxy
			End Get
			Set(ByVal value As Boolean)
				mUseProxy = value
			End Set
		End Property

        ''' <summary>
        ''' AcquireConnection reads this on every call, so a change takes effect on the next
        ''' acquire.
        ''' </summary>
        <TaskProperty()> _
        Public Property ReuseConnection() As Boolean
            Get
                Return mReuseConnection
            End Get
            Set(ByVal value As Boolean)
                mReuseConnection = value
            End Set
        End Property

        <TaskProperty()> _
		Public Property ProxyType() As Enums.ProxyTypeEnum
			Get
				Return mProxyType
			End Get
			Set(ByVal value As Enums.ProxyTypeEnum)
				mProxyType = value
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

		''' <summary>
		''' Write-only like Password; read it back with GetProxyPassword.
		''' </summary>
		<System.ComponentModel.PasswordPropertyText(True)> _
		Public WriteOnly Property ProxyPassword() As String
			Set(ByVal value As String)
				mProxyPassword = value
			End Set
		End Property

		Public Function GetProxyPassword() As String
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

		<TaskProperty()> _
		Public Property ProxyUsername() As String
			Get
				Return mProxyUsername
			End Get
			Set(ByVal value As String)
				mProxyUsername = value
			End Set
		End Property

		<TaskProperty()> _
		Public Property UseBinaryTransfer() As Boolean
			Get
				Return mUseBinaryTransfer
			End Get
			Set(ByVal value As Boolean)
				mUseBinaryTransfer = value
			End Set
		End Property
		<TaskProperty()> _
		Public Property UsePassiveMode() As Boolean
			Get
				Return mUsePassiveMode
			End Get
			Set(ByVal value As Boolean)
				mUsePassiveMode = value
			End Set
		End Property

		<TaskProperty()> _
		Public Property IgnoreServerIP() As Boolean
			Get
				Return mIgnoreServerIP
			End Get
			Set(ByVal value As Boolean)
				mIgnoreServerIP = value
			End Set
		End Property

		''' <summary>
		''' Passed to the connection unchanged; 0 is both the field default and the parse fallback.
		''' </summary>
		<TaskProperty()> _
		Public Property TransferBufferSize() As Integer
			Get
				Return mTransferBufferSize
			End Get
			Set(ByVal value As Integer)
				mTransferBufferSize = value
			End Set
		End Property

		<TaskProperty()> _
		Public Property SSLVersion() As Enums.SFTPSSLVersion
			Get
				Return mSSLVersion
			End Get
			Set(ByVal value As Enums.SFTPSSLVersion)
				mSSLVersion = value
			End Set
		End Property
		<TaskProperty()> _
		Public Property MaxSSLVersion() As Enums.SFTPSSLVersion
			Get
				Return mMaxSSLVersion
			End Get
			Set(ByVal value As Enums.SFTPSSLVersion)
				mMaxSSLVersion = value
			End Set
		End Property

        ''' <summary>
        ''' Defaults to ByPassword. ConfigureConnection passes KeyFile and the pass phrase whatever
        ''' the mode is.
        ''' </summary>
        <TaskProperty()> _
        Public Property AuthenticationMode() As Enums.SFTPAuthenticationMode
            Get
                Return _AuthenticationMode
            End Get
            Set(ByVal value As Enums.SFTPAuthenticationMode)
                _AuthenticationMode = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property KeyFile() As String
            Get
                Return _KeyFile
            End Get
            Set(ByVal value As String)
                _KeyFile = value
            End Set
        End Property

        ''' <summary>
        ''' Write-only; read back through GetKeyFilePassPhrase. It is saved as a sensitive element
        ''' whenever it is non-empty.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)> _
        Public WriteOnly Property KeyFilePassPhrase() As String
            Set(ByVal value As String)
                mKeyFilePassPhrase = value
            End Set
        End Property

        Public Function GetKeyFilePassPhrase() As String
            Return mKeyFilePassPhrase
        End Function
    End Class
End Namespace
