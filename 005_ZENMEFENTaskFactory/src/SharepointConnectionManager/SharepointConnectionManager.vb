' Stores SharePoint connection settings for the DTS runtime, saves them in a package and hands out
' a single cached SharePointConnection. Settings round-trip through a connection string built and
' parsed by PropertyPersister, like the SFTP manager. The two passwords are also saved as
' sensitive child elements, which LoadFromXML applies after the string. AcquireConnection builds
' the connection on first use. Afterwards, only the user name, server URL, password and timeout
' setters push changes onto it.
Namespace SharepointConnectionManager

	''' <summary>
	''' Holds the type name and editor name as constants because the DtsConnection attribute below
	''' accepts only compile-time constants.
	''' </summary>
	Public Class Constants
		Public Const SharepointConnectionType As String = "SharePointTF"
		''' <summary>
		''' Assembly-qualified name the designer uses to find the editor; it must match the UI
		''' assembly exactly.
		''' </summary>
		Public Const PropertyFileUiDescription As String = "ZENMEFEN.TaskFactory.SharepointConnectionManager.UI.SharepointConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
	End Class

	''' <summary>
	''' Registered under SharepointConnectionType. Unlike the SFTP manager, acquisition errors, and
	''' hydration errors once events are available, are caught and reported as events instead of thrown.
	''' </summary>
	<Microsoft.SqlServer.Dts.Runtime.DtsConnection(ConnectionType:=Constants.SharepointConnectionType, _
			   DisplayName:="TF Sharepoint Connection Manager", _
			   Description:="Connection manager for Sharepoint", _
			   LocalizationType:=GetType(ZENMEFEN.TaskFactory.SharepointConnectionManager.SharepointConnectionManager), _
			   ConnectionContact:="Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example", _
			   UITypeName:=Constants.PropertyFileUiDescription)> _
	<ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> Public Class SharepointConnectionManager
		Inherits Microsoft.SqlServer.Dts.Runtime.ConnectionManagerBase
		Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist

		''' <summary>
		''' Set only in LoadFromXML. Until then, errors caught in AcquireConnection are dropped
		''' without any event, and hydration errors are thrown.
		''' </summary>
		Private mEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents
		''' <summary>
		''' Created on the first AcquireConnection and kept for the manager's lifetime. This class
		''' does not override ReleaseConnection.
		''' </summary>
		Private mConnection As SharePointConnection

		Private mUseProxy As Boolean = False
		Private mProxyHost As String = String.Empty
		Private mProxyPort As Integer = 0
		Private mProxyUserName As String = String.Empty
		Private mProxyPassword As String = String.Empty
        Private mUserName As String = String.Empty
		Private mServerURL As String = String.Empty
		Private mPassword As String = String.Empty
		Private mTimeout As Integer = 60
        ''' <summary>
        ''' Copied onto the connection only when it is first built.
        ''' </summary>
        Private _DeploymentType As Enums.SharepointDeploymentType = Enums.SharepointDeploymentType.Premise

		''' <summary>
		''' Stores the events sink first, so hydration errors raised while assigning
		''' ConnectionString are fired as events rather than thrown. Any failure, including a wrong
		''' element name, ends as a single FireError.
		''' </summary>
		Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
			Try
				mEvents = infoEvents
				Dim name As String = Me.GetType.Name
				' Rejects an element written by another type, since SaveToXML names the element
				' after this type.
				If node.Name <> name Then Throw New Exception("Persisted element is not of type " & name)
				Dim connectionstringValue As String = node.GetAttribute("ConnectionString", "")
				' A missing or empty attribute skips parsing and leaves the current settings
				' untouched.
				If String.IsNullOrEmpty(connectionstringValue) = False Then
					Me.ConnectionString = connectionstringValue
				End If
				'Handle Sensitive Properties
				For Each childNode As System.Xml.XmlNode In node.ChildNodes
					' Applied after the string, so saved sensitive elements override passwords
					' parsed from it.
					If childNode.Name = "Password" Then mPassword = childNode.InnerText
					If childNode.Name = "ProxyPassword" Then mProxyPassword = childNode.InnerText
				Next
			Catch ex As Exception
				infoEvents.FireError(0, "LoadFromXML", ex.ToString, "", 0)
			End Try
		End Sub

		Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
			Dim name As String = Me.GetType.Name
			Dim el As Xml.XmlElement = doc.CreateElement(String.Empty, name, String.Empty)
			doc.AppendChild(el)
            'Persist-a-connection-string!
			Dim connAttribute As System.Xml.XmlAttribute = doc.CreateAttribute("ConnectionString")
			connAttribute.Value = Me.ConnectionString
			el.Attributes.Append(connAttribute)
            'Persist the sensitive and transient properties.
			If Not String.IsNullOrEmpty(mPassword) Then el.AppendChild(SharedMethods.CreateSensitiveElement(doc, "Password", mPassword))
			If Not String.IsNullOrEmpty(mProxyPassword) Then el.AppendChild(SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", mProxyPassword))
		End Sub

        ''' <summary>
        ''' Builds the connection only on the first call and returns the cached object afterwards.
        ''' Proxy values are copied only at that first call, so later proxy changes do not reach the
        ''' connection.
        ''' </summary>
        Public Overrides Function AcquireConnection(ByVal txn As Object) As Object
			Try
				If mConnection Is Nothing Then
					mConnection = New SharePointConnection()
                    With mConnection
                        .ServerUserName = mUserName
                        .ServerPassword = mPassword
                        .ServerTimeout = mTimeout
                        .ServerURL = mServerURL
                        .DeploymentType = Me.DeploymentType
                    End With

                    ' Proxy fields are copied only when UseProxy is on; otherwise the connection's
                    ' own proxy settings are left as they are.
                    If mUseProxy = True Then
                        mConnection.UseProxy = True
                        mConnection.ProxyServer = mProxyHost
                        mConnection.ProxyPassword = mProxyPassword
                        mConnection.ProxyPort = mProxyPort
                        mConnection.ProxyUserName = mProxyUserName
                    End If
                End If
                Return mConnection
			Catch ex As Exception
				' Reported as an information event, not an error, after which the method returns
				' Nothing.
				If mEvents IsNot Nothing Then mEvents.FireInformation(0, "AcquireConnection", ex.ToString, "", 0, False)
			End Try
			Return Nothing
		End Function

		Public Overrides Property ConnectionString() As String
			Get
				Return PropertyPersister.PersistObjectToConnectionString(Me)
			End Get
			Set(ByVal value As String)
				MyBase.ConnectionString = value
				HydrateObjectWithConnectionString(value)
			End Set
		End Property

		''' <summary>
		''' Six settings are assigned on every non-empty parse, taking defaults when their key is
		''' missing: Timeout 60, UseProxy False and empty strings for Username, ProxyHost, ServerURL
		''' and ProxyUserName. ProxyPort, both passwords and DeploymentType change only when their
		''' key has a non-blank value.
		''' </summary>
		Private Sub HydrateObjectWithConnectionString(ByVal value As String)
			Try
                If (String.IsNullOrEmpty(value) = False) Then
                    Me.Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "Timeout", 60))
                    Me.Username = PropertyPersister.GetValueFromConnectionString(value, "Username", "")
                    Me.UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(value, "UseProxy", False))
                    Me.ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "")
                    Me.ServerURL = PropertyPersister.GetValueFromConnectionString(value, "ServerURL", "")

                    If PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", "").Trim.Length > 0 Then
                        ' Parsed with the current culture. Non-numeric text raises
                        ' FormatException, which the Catch below handles.
                        Me.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", ""))
                    End If

                    Me.ProxyUserName = PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName", "")

                    If PropertyPersister.GetValueFromConnectionString(value, "Password", "").Trim.Length > 0 Then
                        mPassword = PropertyPersister.GetValueFromConnectionString(value, "Password", "")
                    End If

                    If PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "").Trim.Length > 0 Then
                        mProxyPassword = PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "")
                    End If

                    If PropertyPersister.GetValueFromConnectionString(value, "DeploymentType", "").Trim.Length > 0 Then
                        ' CType expects the numeric value of the enum as text, so "1" gives the
                        ' member whose value is 1.
                        Me.DeploymentType = CType(PropertyPersister.GetValueFromConnectionString(value, "DeploymentType", "0"), Enums.SharepointDeploymentType)
                    End If

				End If
			Catch ex As Exception
				' With an events sink, the error is fired and parsing stops at the failing key,
				' leaving the earlier keys applied. Without one, the exception is rethrown to
				' whoever set ConnectionString.
				If mEvents IsNot Nothing Then mEvents.FireError(0, "HydrateObjectWithConnectionString", ex.ToString, "", 0) Else Throw
			End Try
		End Sub

		''' <summary>
		''' Provides implementation to the Validation method so a double click
		''' does not occur or is not needed to save a connection manager.
		''' </summary>
		''' <param name="infoEvents"></param>
		''' <returns>Validation Result</returns>
		''' <remarks></remarks>
		Public Overrides Function Validate(ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
			' Returns Canceled, not Failure, when the server URL is missing or a proxy is enabled
			' without a host.
			If Me.mServerURL.Length = 0 Then
				infoEvents.FireError(0, "SharePointConnectionManager", "A sharepoint server has not been entered.", "", 0)
				Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Canceled
			End If

			If Me.mUseProxy = True AndAlso Me.mProxyHost.Length = 0 Then
				infoEvents.FireError(0, "SharePointConnectionManager", "A proxy host has not been entered.", "", 0)
				Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Canceled
			End If
			'All is well, let's say we validated.
			Return MyBase.Validate(infoEvents)
		End Function

		<TaskProperty()> _
		Public Property Username() As String
			Get
				Return mUserName
			End Get
			Set(ByVal value As String)
				mUserName = value
				' Keeps an already built connection in step, because AcquireConnection copies
				' settings only once.
				If Me.mConnection IsNot Nothing Then
					mConnection.ServerUserName = value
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
				' Pushes the new URL onto an existing connection in the same way as Username.
				If Me.mConnection IsNot Nothing Then
					mConnection.ServerURL = value
				End If
			End Set
		End Property

		<System.ComponentModel.PasswordPropertyText(True)> _
		Public WriteOnly Property Password() As String
			Set(ByVal value As String)
				mPassword = value
				If Me.mConnection IsNot Nothing Then
					mConnection.ServerPassword = value
				End If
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
				' Pushes the new timeout onto an existing connection, like the other server
				' settings.
				If mConnection IsNot Nothing Then
					mConnection.ServerTimeout = value
				End If
			End Set
        End Property


        ''' <summary>
        ''' Unlike the server settings, changes here and to the other proxy properties are not
        ''' pushed onto an existing connection.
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

        ''' <summary>
        ''' Write-only; read it back with GetProxyPassword. It is saved as a sensitive element when
        ''' non-empty.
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

		''' <summary>
		''' Set from the connection string's DeploymentType key only when that key is non-blank.
		''' </summary>
		<TaskProperty()> _
		Public Property DeploymentType() As Enums.SharepointDeploymentType
			Get
				Return _DeploymentType
			End Get
			Set(ByVal value As Enums.SharepointDeploymentType)
				_DeploymentType = value
			End Set
		End Property

	End Class


End Namespace
