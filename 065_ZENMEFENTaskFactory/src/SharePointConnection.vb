' Connects to a SharePoint site through its Lists and Views SOAP services and a plain HTTP file
' client, then reads list names, views, field schemas, list items, attachments and file contents.
' Callers set the server, credential, timeout, proxy and deployment properties and then call
' Connect. Connect points every client at the server, picks one authentication mode and tests the
' site with a list-collection call. For online sites it runs a WS-Trust token exchange with the
' online login service, going through a federated token service when the account needs one. It
' then posts the token to the site and attaches the returned sign-in cookies to every later client
' request. The nested client classes add those cookies or headers to each request and turn SOAP
' faults into plain exceptions carrying the fault detail text, while GetFieldDataType separately
' maps a list field definition to a pipeline column type and size.
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Web.Services.Protocols
Imports DtsDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType

Public Class SharePointConnection
    ''' <summary>
    ''' Site base URL; each service endpoint is this value followed directly by a _vti_bin path, and
    ''' it is read again on every Connect.
    ''' </summary>
    Private _serverURL As String = String.Empty
    ''' <summary>
    ''' An empty user name makes Connect use the process's default Windows credentials instead of
    ''' any deployment-specific login; for on-premise basic auth a value containing a backslash is
    ''' split into domain and user.
    ''' </summary>
    Private _serverUserName As String = String.Empty
    Private _serverPassword As String = String.Empty
    ''' <summary>
    ''' Only the Lists and Views clients get this timeout; file downloads keep the default request
    ''' timeout.
    ''' </summary>
    Private _serverTimeout As Int32 = 60
    ''' <summary>
    ''' When False, GetProxyInfo returns Nothing and the proxy fields below are ignored.
    ''' </summary>
    Private _useProxy As Boolean = False
    Private _proxyServer As String = String.Empty
    Private _proxyUserName As String = String.Empty
    Private _proxyPassword As String = String.Empty
    Private _proxyPort As Integer = 0

    ''' <summary>
    ''' These client instances are created with the connection and reused by every Connect, which
    ''' overwrites their settings instead of replacing them, so settings from an earlier Connect
    ''' that a later one does not touch stay in place.
    ''' </summary>
    Private _listsService As New SharePointLists
    Private _viewsService As New SharePointViews
    Private _copyService As New SharePointFileClient
    ''' <summary>
    ''' Chooses the login path in Connect when a user name is given; Online is the default.
    ''' </summary>
    Private _deploymentType As Enums.SharepointDeploymentType = Enums.SharepointDeploymentType.Online
    ''' <summary>
    ''' Connect sets this to the exception message when it fails; nothing clears it on a later
    ''' success.
    ''' </summary>
    Private _connectionError As String = String.Empty

    'Maps a SharePoint field definition to the pipeline data type and its size properties.
    Friend Shared Sub GetFieldDataType(ByVal field As XmlElement, ByRef dataType As DtsDataType,
                                       ByRef length As Integer, ByRef precision As Integer,
                                       ByRef scale As Integer, ByRef codePage As Integer)
        ' Starts as a Unicode string column with every size output zeroed, so the types that
        ' return early below report no length, precision, scale or code page.
        dataType = DtsDataType.DT_WSTR
        length = 0
        precision = 0
        scale = 0
        codePage = 0

        ' Every field element passed in must carry a Type attribute; its text picks the mapping
        ' below.
        Dim fieldType As String = field.Attributes("Type").Value

        ' Fixed-width types return at once; any other Type value leaves the Select and is sized as
        ' a string below.
        Select Case fieldType
            Case "Boolean", "AllDayEvent", "CrossProjectLink", "Recurrence"
                dataType = DtsDataType.DT_BOOL
                Return
            Case "DateTime"
                dataType = DtsDataType.DT_DBTIMESTAMP
                Return
            Case "Number", "Currency"
                dataType = DtsDataType.DT_R8
                Return
            Case "Counter", "Integer"
                dataType = DtsDataType.DT_I4
                Return
            Case "Guid"
                dataType = DtsDataType.DT_GUID
                Return
            ' Attachments does not return early, so it still goes through the MaxLength sizing
            ' below like any unmatched type.
            Case "Attachments"
                length = 4000
        End Select

        ' Example: MaxLength='255' gives DT_WSTR with length 255; with no MaxLength the length is
        ' 4000, still inside the string limit.
        If field.HasAttribute("MaxLength") Then
            length = Convert.ToInt32(field.Attributes("MaxLength").Value)
        Else
            length = 4000
        End If

        ' Lengths outside 1 to 4000 switch to DT_NTEXT with length 0, so MaxLength='0' and
        ' MaxLength='8000' both end as a text stream column; a non-numeric MaxLength throws from
        ' Convert.ToInt32 above.
        If length <= 0 OrElse length > 4000 Then
            dataType = DtsDataType.DT_NTEXT
            length = 0
        End If
    End Sub

    Public Property ServerURL() As String
        Get
            Return _serverURL
        End Get

        Set(ByVal value As String)
            _serverURL = value
        End Set
    End Property

    Public Property ServerUserName() As String
        Get
            Return _serverUserName
        End Get

        Set(ByVal value As String)
            _serverUserName = value
        End Set
    End Property

    Public Property ServerPassword() As String
        Get
            Return _serverPassword
        End Get

        Set(ByVal value As String)
            _serverPassword = value
        End Set
    End Property

    Public Property ServerTimeout() As Integer
        Get
            Return _serverTimeout
        End Get
        Set(ByVal value As Integer)
            _serverTimeout = value
        End Set
    End Property

    Public Property UseProxy() As Boolean
        Get
            Return _useProxy
        End Get
        Set(ByVal value As Boolean)
            _useProxy = value
        End Set
    End Property

    Public Property ProxyServer() As String
        Get
            Return _proxyServer
        End Get
        Set(ByVal value As String)
            _proxyServer = value
        End Set
    End Property

    Public Property ProxyUserName() As String
        Get
            Return _proxyUserName
        End Get
        Set(ByVal value As String)
            _proxyUserName = value
        End Set
    End Property
    Public Property ProxyPassword() As String
        Get
            Return _proxyPassword
        End Get
        Set(ByVal value As String)
            _proxyPassword = value
        End Set
    End Property
    Public Property ProxyPort() As Int32
        Get
            Return _proxyPort
        End Get
        Set(ByVal value As Int32)
            _proxyPort = value
        End Set
    End Property

    Public Property DeploymentType() As Enums.SharepointDeploymentType
        Get
            Return _deploymentType
        End Get
        Set(ByVal value As Enums.SharepointDeploymentType)
            _deploymentType = value
        End Set
    End Property

    ''' <summary>
    ''' Reads only the Set-Cookie values of the collection and returns the first whole header line
    ''' that starts with the given name, attributes such as path included; it throws when no line
    ''' matches.
    ''' </summary>
    Private Function GetHeaderValue(ByVal headerCollection As WebHeaderCollection, _
      ByVal name As String) As String
        Dim cookieValue As String = String.Empty

        Dim setCookieHeaders() As String = headerCollection.GetValues("Set-Cookie")

        For Each header As String In setCookieHeaders
            If (header.StartsWith(name)) Then
                cookieValue = header
                Exit For
            End If
        Next

        If (String.IsNullOrEmpty(cookieValue)) Then
            Throw New Exception(String.Format("'{0}' cookie not found.", name))
        End If

        Return cookieValue
    End Function

    ''' <summary>
    ''' Builds a POST to the forms sign-in page at the scheme, host and port of url, with the token
    ''' node's inner text as the UTF-8 body; the path of url is dropped.
    ''' </summary>
    Private Function CreateSPSignInPostRequest(ByVal securityToken As XmlNode, _
      ByVal url As String) As HttpWebRequest
        'Get the domain out of the Url.  This will be
        'used to post the request.

        Dim _url As String = New Uri(url).GetLeftPart(UriPartial.Authority)

        ' Create the request
        Dim req As HttpWebRequest = CType(HttpWebRequest.Create(String.Format("{0}/_forms/default.aspx?wa=wsignin1.0", _url)), HttpWebRequest)
        req.Method = "POST"
        ' Redirects are not followed, so the response to this POST stays visible to
        ' PostTokenToSharePointServer, which reads its status and its Set-Cookie headers.
        req.AllowAutoRedirect = False

        ' The body is written here before the request is returned, so the caller only has to call
        ' GetResponse.
        Using stream As Stream = req.GetRequestStream()
            Dim tokenBytes As Byte() = Encoding.UTF8.GetBytes(securityToken.InnerText)
            stream.Write(tokenBytes, 0, tokenBytes.Length)
        End Using

        Return req
    End Function


    ''' <summary>
    ''' Runs the online sign-in chain in order: get a token response from the login service, pick
    ''' out the token element, post it to the site's sign-in page and return the combined FedAuth
    ''' and rtFa cookie text.
    ''' </summary>
    Private Function GetCookie() As String
        ' Get the XML from the STS server
        Dim login As XmlDocument = GetSTSLoginInfo()

        ' Find the security token service reference
        Dim tokenServiceUrl As XmlNode = GetSecurityTokenServiceUrl(login)

        'RP stands for relying party, in this case SharePoint.  
        'STS for secure token service, in this case the microsoft login process.
        Dim stsToRP As HttpWebRequest = CreateSPSignInPostRequest(tokenServiceUrl, Me.ServerURL)

        Dim cookie As String = PostTokenToSharePointServer(tokenServiceUrl, stsToRP)

        Return cookie
    End Function


    ''' <summary>
    ''' The first response is used as it is unless it is a 301; in that case the same token is
    ''' posted again to the Location target and only that second response's headers are read. Both
    ''' cookies must be present or GetHeaderValue throws, which Connect turns into a failed
    ''' connection.
    ''' </summary>
    Private Function PostTokenToSharePointServer(ByVal tokenServiceUrl As XmlNode, ByVal req As HttpWebRequest) As String
        'Get the authorization cookies.  Response does not contain content or data.
        'These are in the response headers.
        Using resp As HttpWebResponse = CType(req.GetResponse(), HttpWebResponse)
            If resp.StatusCode = Net.HttpStatusCode.MovedPermanently Then
                Dim spSignInReq As HttpWebRequest = CreateSPSignInPostRequest(tokenServiceUrl, resp.Headers("Location"))

                Using spSignInResp As HttpWebResponse = CType(spSignInReq.GetResponse(), HttpWebResponse)
                    'Get cookie's value from a specific header
                    Return String.Format("{0}; {1}", GetHeaderValue(spSignInResp.Headers, "FedAuth"), GetHeaderValue(spSignInResp.Headers, "rtFa"))
                End Using
            End If

            ' The result has the form '<FedAuth Set-Cookie line>; <rtFa Set-Cookie line>' and each
            ' client sends it verbatim as its Cookie header.
            Return String.Format("{0}; {1}", GetHeaderValue(resp.Headers, "FedAuth"), GetHeaderValue(resp.Headers, "rtFa"))
        End Using
    End Function

    ''' <summary>
    ''' Asks the login service's realm endpoint about the escaped user name. A Federated answer
    ''' routes the login through the token service named by MEXURL; any other answer asks the online
    ''' token service directly with the user name and password.
    ''' </summary>
    Private Function GetSTSLoginInfo() As XmlDocument
        Dim loginXml As XmlDocument = SharedMethods.GetSoapResponseXml(String.Format("https://login.microsoftonline.com/GetUserRealm.srf?login={0}&xml=1", System.Security.SecurityElement.Escape(ServerUserName)), Nothing, Nothing)

        If loginXml.DocumentElement.SelectSingleNode("NameSpaceType").InnerText = "Federated" Then
            ' Only MEXURL is taken from the realm reply; both branches return the token service's
            ' SOAP response, which GetSecurityTokenServiceUrl then searches.
            Dim _mexURL As String = loginXml.DocumentElement.SelectSingleNode("MEXURL").InnerText
            Return GetLoginInfoFromAlternateLocation(_mexURL)

        Else
            'This xml building is kept here to make debugging easier when something goes wrong with the login.

            Dim sTSlogin As String = String.Format("
				<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""
				 xmlns:a=""http://www.w3.org/2005/08/addressing""
				  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">
					<s:Header>
						<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>
						<a:ReplyTo>
							<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>
						</a:ReplyTo>
						<a:To s:mustUnderstand=""1"">https://login.microsoftonline.com/extSTS.srf</a:To>
						<o:Security s:mustUnderstand=""1""
						  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">
							<o:UsernameToken>
								<o:Username>{0:user}</o:Username>
								<o:Password>{1:pwd}</o:Password>
							</o:UsernameToken>
						</o:Security>
					</s:Header>
					<s:Body>
						<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">
							<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">
								<a:EndpointReference>
									<a:Address>{2:endpoint}</a:Address>
								</a:EndpointReference>
							</wsp:AppliesTo>
							<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>
							<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>
							<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>
						</t:RequestSecurityToken>
					</s:Body>
				</s:Envelope>
				", ServerUserName, System.Security.SecurityElement.Escape(ServerPassword), ServerURL)

            ' String values ignore format text, so the text after the colon in each placeholder is
            ' only a label, and {0:user} inserts ServerUserName unchanged; AppliesTo carries
            ' ServerURL so the token is issued for this site.
            Return SharedMethods.GetSoapResponseXml("https://login.microsoftonline.com/extSTS.srf", Nothing, sTSlogin)
        End If
    End Function

    ''' <summary>
    ''' Returns the BinarySecurityToken node of the token response, not a URL; its inner text is the
    ''' body later posted to the site.
    ''' </summary>
    Private Function GetSecurityTokenServiceUrl(ByVal login As XmlDocument) As XmlNode
        ' Namespaces are used within the XML document 
        ' Add the namespaces used to an XmlNamespaceManager so they can be resolved 
        Dim xmlnsManager As New XmlNamespaceManager(login.NameTable)
        xmlnsManager.AddNamespace("S", "http://www.w3.org/2003/05/soap-envelope")
        xmlnsManager.AddNamespace("wst", "http://schemas.xmlsoap.org/ws/2005/02/trust")
        xmlnsManager.AddNamespace("wsse", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd")

        ' Get a settings value from the Xml
        Dim securityToken As XmlNode = login.SelectSingleNode("S:Envelope/S:Body/wst:RequestSecurityTokenResponse/wst:RequestedSecurityToken/wsse:BinarySecurityToken", xmlnsManager)

        ' The pretty-printed response is appended to the message so the returned fault can be read
        ' in ConnectionError.
        If securityToken Is Nothing Then
            Throw New InvalidOperationException("Unable to find token" & Environment.NewLine & SharedMethods.AddFormattingToXml(login))
        End If

        Return securityToken
    End Function

    ''' <summary>
    ''' Federated path: load the metadata document at mexUrl, find the username endpoint in it, get
    ''' an assertion-bearing request from GetSTSLoginMessage, then send that request to the online
    ''' token service and return its response.
    ''' </summary>
    Private Function GetLoginInfoFromAlternateLocation(ByVal mexUrl As String) As XmlDocument
        Dim _xdMex As XmlDocument = SharedMethods.GetSoapResponseXml(mexUrl, Nothing, Nothing)
        Dim tokenServiceUrl As String = GetSTSUrl(_xdMex)
        Dim sTSlogin As String = GetSTSLoginMessage(tokenServiceUrl)
        Return SharedMethods.GetSoapResponseXml("https://login.microsoftonline.com/extSTS.srf", Nothing, sTSlogin)
    End Function

    ''' <summary>
    ''' Makes a network call even though it returns a message. It first sends the user name and
    ''' password to the federated service at toServiceURL for a token scoped to the federation URN,
    ''' then wraps the returned SAML assertion in a second request addressed to the online token
    ''' service for ServerURL. Only that second request is returned, unsent.
    ''' </summary>
    Private Function GetSTSLoginMessage(ByVal toServiceURL As String) As String
        ' Both values are XML-escaped because they are spliced as text into the envelope's
        ' security header.
        Dim federatedUsername As String = String.Format("
				<o:UsernameToken>
					<o:Username>{0:user}</o:Username>
					<o:Password>{1:pwd}</o:Password>
				</o:UsernameToken>
			", System.Security.SecurityElement.Escape(ServerUserName), System.Security.SecurityElement.Escape(ServerPassword))
        Dim sTSlogin As String = String.Format("
				<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""
				  xmlns:a=""http://www.w3.org/2005/08/addressing""
				  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">
					<s:Header>
						<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>
						<a:ReplyTo>
							<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>
						</a:ReplyTo>
						<a:To s:mustUnderstand=""1"">{0:To}</a:To>
						<o:Security s:mustUnderstand=""1""
						  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">{1}
						</o:Security>
					</s:Header>
					<s:Body>
						<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">
							<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">
								<a:EndpointReference>
									<a:Address>{2:endpoint}</a:Address>
								</a:EndpointReference>
							</wsp:AppliesTo>
							<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>
							<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>
							<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>
						</t:RequestSecurityToken>
					</s:Body>
				</s:Envelope>
				", toServiceURL, federatedUsername, "urn:federation:MicrosoftOnline")

        Dim sTSresponse As XmlDocument = SharedMethods.GetSoapResponseXml(toServiceURL, Nothing, sTSlogin)

        'main difference from the response from the other sent method
        Dim xmlnsManager As New XmlNamespaceManager(sTSresponse.NameTable)
        xmlnsManager.AddNamespace("S", "http://www.w3.org/2003/05/soap-envelope")
        xmlnsManager.AddNamespace("wst", "http://schemas.xmlsoap.org/ws/2005/02/trust")
        ' The assertion is looked up in the SAML 1.0 assertion namespace, which matches the
        ' TokenType requested in the envelope above.
        xmlnsManager.AddNamespace("saml", "urn:oasis:names:tc:SAML:1.0:assertion")

        'Find the token.
        Dim delegationToken As XmlNode = sTSresponse.DocumentElement.SelectSingleNode("S:Body/wst:RequestSecurityTokenResponse/wst:RequestedSecurityToken/saml:Assertion", xmlnsManager)

        If delegationToken Is Nothing Then
            'Only if this errors should you view the result.  Generally it should succeed.
            Throw New Exception("Delegate token node not found." & Environment.NewLine & SharedMethods.AddFormattingToXml(sTSresponse))
        End If

        ' The whole assertion element, tags included through OuterXml, becomes the security header
        ' content in place of the username token; sTSlogin is reused and overwritten with this
        ' second envelope.
        sTSlogin = String.Format("
				<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""
				  xmlns:a=""http://www.w3.org/2005/08/addressing""
				  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">
					<s:Header>
						<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>
						<a:ReplyTo>
							<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>
						</a:ReplyTo>
						<a:To s:mustUnderstand=""1"">{0:To}</a:To>
						<o:Security s:mustUnderstand=""1""
						  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">{1}
						</o:Security>
					</s:Header>
					<s:Body>
						<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">
							<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">
								<a:EndpointReference>
									<a:Address>{2:endpoint}</a:Address>
								</a:EndpointReference>
							</wsp:AppliesTo>
							<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>
							<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>
							<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>
						</t:RequestSecurityToken>
					</s:Body>
				</s:Envelope>
				", "https://login.microsoftonline.com/extSTS.srf", delegationToken.OuterXml, ServerURL)

        Return sTSlogin
    End Function

    ''' <summary>
    ''' Selects the address of the WSDL port with exactly that binding name; metadata without a port
    ''' of that name ends in the exception below.
    ''' </summary>
    Private Function GetSTSUrl(ByVal mexDocument As XmlDocument) As String

        'Find the mex using sharepoint namespaces.
        Dim xmlnsManager As New XmlNamespaceManager(mexDocument.NameTable)
        xmlnsManager.AddNamespace("wsdl", "http://schemas.xmlsoap.org/wsdl/")
        xmlnsManager.AddNamespace("ad", "http://www.w3.org/2005/08/addressing")

        Dim tokenServiceNode As XmlNode = mexDocument.DocumentElement.SelectSingleNode("wsdl:service/wsdl:port[@name='UserNameWSTrustBinding_IWSTrustFeb2005Async']/ad:EndpointReference/ad:Address", xmlnsManager)

        If tokenServiceNode Is Nothing Then
            'Only if this errors should you need to read the resultant document.
            Throw New InvalidOperationException("Unable to find token service address." & Environment.NewLine & SharedMethods.AddFormattingToXml(mexDocument))
        End If

        Return tokenServiceNode.InnerText
    End Function

    ''' <summary>
    ''' Call after setting the properties and before any list or view call. It returns True only
    ''' when the test call succeeds; on any exception it returns False and keeps the message in
    ''' ConnectionError instead of throwing.
    ''' </summary>
    Public Function Connect() As Boolean
        Try
            ' Addresses, timeouts and proxies go first because the authentication steps and the
            ' test call below use these same client objects.
            ResetServiceAddresses()

            ' An empty user name is checked first and wins over every deployment type, so a
            ' claims-based site with no user gets Windows credentials plus the claims header
            ' instead of a forms login.
            If String.IsNullOrEmpty(_serverUserName) Then
                SetDefaultWinAuthLoginForServices()
            ElseIf DeploymentType = Enums.SharepointDeploymentType.Premise Then
                SetBasicAuthLoginForServices()

            ElseIf DeploymentType = Enums.SharepointDeploymentType.Online Then
                'Set the cookie data / login to sharepoint.
                SetCookieData()
            ElseIf DeploymentType = Enums.SharepointDeploymentType.ClaimsBasedAuthentication Then
                SetClaimsBasedAuthProperties()
            End If

            ' The list-collection request only tests the connection; its result is discarded and
            ' only an exception marks failure.
            Dim result As XmlNode = _listsService.GetListCollection()

            Return True
        Catch ex As Exception
            _connectionError = ex.Message
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Forms login through the site's authentication web service. On success its CookieContainer,
    ''' which now holds the login cookie, is shared by all three clients so every later request
    ''' carries it.
    ''' </summary>
    Private Sub SetClaimsBasedAuthProperties()
        Dim authService As SharePoint.Authentication = GetNewAuthService()
        Dim result As SharePoint.LoginResult = authService.Login(_serverUserName, _serverPassword)

        'use the same cookie container to be used for all services
        If result.ErrorCode = SharePoint.LoginErrorCode.NoError Then
            _listsService.CookieContainer = authService.CookieContainer
            _viewsService.CookieContainer = authService.CookieContainer
            _copyService.CookieContainer = authService.CookieContainer
        ElseIf result.ErrorCode = SharePoint.LoginErrorCode.PasswordNotMatch Then
            Throw New Exception("Password is invalid")
        ElseIf result.ErrorCode = SharePoint.LoginErrorCode.NotInFormsAuthenticationMode Then
            Throw New Exception("Server is not in forms authentication mode.")
        End If
    End Sub

    ''' <summary>
    ''' Builds the authentication client against the same site URL, with a fresh cookie container to
    ''' capture the login cookie and the same proxy as the other clients.
    ''' </summary>
    Private Function GetNewAuthService() As SharePoint.Authentication
        Dim authService As New SharePoint.Authentication
        authService.Url = String.Format("{0}/_vti_bin/authentication.asmx", Me._serverURL)
        authService.CookieContainer = New CookieContainer
        authService.AllowAutoRedirect = True

        'SCLA-140
        Dim proxyObject As WebProxy = GetProxyInfo()
        If proxyObject IsNot Nothing Then
            authService.Proxy = proxyObject
        End If
        Return authService
    End Function

    ''' <summary>
    ''' The token exchange runs once per Connect, and all three clients get the same cookie string;
    ''' a fresh cookie needs another Connect.
    ''' </summary>
    Private Sub SetCookieData()
        Dim cookieString As String = GetCookie()
        _listsService.Cookie = cookieString
        _viewsService.Cookie = cookieString
        _copyService.Cookie = cookieString
    End Sub


    Private Sub SetBasicAuthLoginForServices()
        If _serverUserName.Contains("\") Then
            Dim userDomainArray As String() = _serverUserName.Split("\"c)
            _listsService.Credentials = New NetworkCredential(userDomainArray(1), _serverPassword, userDomainArray(0))
            _viewsService.Credentials = New NetworkCredential(userDomainArray(1), _serverPassword, userDomainArray(0))
            _copyService.Credentials = New NetworkCredential(userDomainArray(1), _serverPassword, userDomainArray(0))
        Else
            _listsService.Credentials = New NetworkCredential(_serverUserName, _serverPassword)
            _viewsService.Credentials = New NetworkCredential(_serverUserName, _serverPassword)
            _copyService.Credentials = New NetworkCredential(_serverUserName, _serverPassword)
        End If
    End Sub

    ''' <summary>
    ''' Sends the identity the process runs under; for claims-based deployments each client also
    ''' adds the forms-auth header to its requests.
    ''' </summary>
    Private Sub SetDefaultWinAuthLoginForServices()
        _listsService.UseDefaultCredentials = True
        _viewsService.UseDefaultCredentials = True
        _copyService.UseDefaultCredentials = True

        If DeploymentType = Enums.SharepointDeploymentType.ClaimsBasedAuthentication Then
            _listsService.UseClaimsHeader = True
            _viewsService.UseClaimsHeader = True
            _copyService.UseClaimsHeader = True
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing unless UseProxy is set, so callers keep each client's current proxy; proxy
    ''' credentials are attached only when a proxy user name is given.
    ''' </summary>
    Private Function GetProxyInfo() As WebProxy
        Dim _proxyObject As WebProxy = Nothing

        If _useProxy Then
            ' WebProxy(host, port) builds the proxy address from ProxyServer and ProxyPort, so
            ' ProxyServer is expected as a bare host name.
            _proxyObject = New WebProxy(_proxyServer, _proxyPort)
            If Not String.IsNullOrEmpty(_proxyUserName) Then
                _proxyObject.Credentials = New NetworkCredential(_proxyUserName, _proxyPassword)
            End If
        End If

        Return _proxyObject
    End Function

    ''' <summary>
    ''' The file client gets only the proxy here, because it takes a full URL on each call.
    ''' </summary>
    Private Sub ResetServiceAddresses()
        _listsService.Url = String.Format("{0}/_vti_bin/Lists.asmx", _serverURL)
        _viewsService.Url = String.Format("{0}/_vti_bin/Views.asmx", _serverURL)

        ' Converts seconds to milliseconds, so the default 60 becomes 60000.
        _listsService.Timeout = Convert.ToInt32(_serverTimeout) * 1000
        _viewsService.Timeout = Convert.ToInt32(_serverTimeout) * 1000

        'stops sharepoint from not responding on larger files for uploads or downloads.  
        'Verification (flush/wait) with no timeout.
        _listsService.PreAuthenticate = True
        _viewsService.PreAuthenticate = True

        'SCLA-140
        Dim proxyObject As WebProxy = GetProxyInfo()
        ' All three clients share the same WebProxy instance.
        If proxyObject IsNot Nothing Then
            _listsService.Proxy = proxyObject
            _viewsService.Proxy = proxyObject
            _copyService.Proxy = proxyObject
        End If
    End Sub

    'SCLA-114
    Public Function GetAttachmentCollection(ByVal listName As String, ByVal id As String) As List(Of String)
        ' Connect runs here only when the lists client is Nothing; callers are expected to have
        ' called Connect first.
        If _listsService Is Nothing Then
            If Not Connect() Then Throw New Exception(String.Format("Could not connect to the sharepoint server. Error was '{0}'", _connectionError))
        End If

        ' Each child element of the returned attachments node contributes its text as one entry,
        ' in document order.
        Dim xNode = System.Xml.Linq.XElement.Parse(_listsService.GetAttachmentCollection(listName, id).OuterXml)

        Return (From r In xNode.Elements Select r.Value).ToList
    End Function

    Public Sub DownloadFile(ByVal localFilePath As String, ByVal fileToDownloadUrl As String)
        'SCLA-114
        If _copyService Is Nothing Then
            If Not Connect() Then Throw New Exception(String.Format("Could not connect to the sharepoint server. Error was '{0}'", _connectionError))
        End If

        ' The file is fetched with a plain GET that uses the cookie, header, credential and proxy
        ' settings Connect put on the file client.
        Dim fileContents() As Byte = _copyService.GetContent(fileToDownloadUrl)

        If fileContents Is Nothing Then
            Throw New FileNotFoundException(String.Format("Could not download file '{0}'. Verify the document exists.", fileToDownloadUrl))
        End If

        ' WriteAllBytes creates or overwrites the local file with the whole content.
        File.WriteAllBytes(localFilePath, fileContents)
    End Sub

    Public Function GetLists() As List(Of String)
        If _listsService Is Nothing OrElse _viewsService Is Nothing Then
            If Not Connect() Then Throw New Exception(_connectionError)
        End If

        Dim _listNames As New List(Of String)
        Dim result As XmlNode = _listsService.GetListCollection()
        Dim _xmlDoc As New XmlDocument
        ' The reply is copied into a new document so that XPath with a registered namespace prefix
        ' can run over it.
        _xmlDoc.LoadXml(result.OuterXml)

        Dim _xmlns As New XmlNamespaceManager(_xmlDoc.NameTable)
        _xmlns.AddNamespace("ls", "http://schemas.microsoft.com/sharepoint/soap/")

        ' Every List element anywhere in the reply adds its Title; titles come back in reply
        ' order, with duplicates kept.
        Dim nodes As XmlNodeList = _xmlDoc.SelectNodes("//ls:List", _xmlns)

        For Each node As XmlNode In nodes
            _listNames.Add(node.Attributes("Title").Value)
        Next

        Return _listNames
    End Function

    Public Function GetListViews(ByVal list As String) As Dictionary(Of String, String)
        If _listsService Is Nothing OrElse _viewsService Is Nothing Then
            If Not Connect() Then Throw New Exception(_connectionError)
        End If

        Dim _listViews As New Dictionary(Of String, String)
        Dim result As XmlNode = _viewsService.GetViewCollection(list)

        ' Maps each view's Name to its DisplayName; Dictionary.Add throws when two views share a
        ' Name, and every child node must be an element or the loop cast fails.
        For Each node As XmlElement In result.ChildNodes
            _listViews.Add(node.Attributes("Name").Value, node.Attributes("DisplayName").Value)
        Next

        Return _listViews
    End Function

    ''' <summary>
    ''' Returns list field definitions keyed by internal name. With no view name every list field is
    ''' taken, and hidden ones only when includeHidden is set. With a view, the view's fields are
    ''' taken, hidden ones again only when includeHidden is set; with includeHidden set, every
    ''' hidden list field outside the view is added as well. Example: for a view showing Title, plus
    ''' a list field _X with Hidden='TRUE', False gives Title only and True gives Title, _X and
    ''' every other hidden field.
    ''' </summary>
    Public Function GetListAndViewFieldsInXml(ByVal listName As String, ByVal viewName As String, ByVal includeHidden As Boolean) As Dictionary(Of String, XmlElement)
        Dim result As XmlNode = _listsService.GetListAndView(listName, viewName)

        Dim _xmlns As New XmlNamespaceManager(result.OwnerDocument.NameTable)
        _xmlns.AddNamespace("fn", "http://schemas.microsoft.com/sharepoint/soap/")

        Dim _fields As New Dictionary(Of String, XmlElement)
        Dim _fieldNames As New List(Of String)
        ' IIf evaluates both XPath queries but picks the list fields when viewName is empty, so
        ' the name filter then covers the whole schema.
        Dim _fdfields As XmlNodeList = IIf(String.IsNullOrEmpty(viewName), result.SelectNodes("fn:List/fn:Fields/fn:Field", _xmlns), result.SelectNodes("fn:View/fn:ViewFields/fn:FieldRef", _xmlns))

        'get view or list fields based on name
        For Each _field As XmlElement In _fdfields
            _fieldNames.Add(_field.Attributes("Name").Value)
        Next

        Dim _listfields As XmlNodeList = result.SelectNodes("fn:List/fn:Fields/fn:Field", _xmlns)

        ' Entries are added in list schema order, not view order; a repeated Name in the schema
        ' makes Dictionary.Add throw.
        For Each _listField As XmlElement In _listfields
            Dim _listfName As String = _listField.Attributes("Name").Value
            If _fieldNames.Contains(_listfName) Then
#If DEBUG Then
                Debug.WriteLine(_listfName)
#End If
                If GetHiddenValue(_listField) Then
                    If includeHidden Then
                        _fields.Add(_listfName, _listField)
                    End If
                Else
                    _fields.Add(_listfName, _listField)
                End If
            End If
        Next

        ' This second pass runs only when a view is named. It appends hidden fields missing from
        ' the view after the view's own fields, so visible fields outside the view are never
        ' returned.
        If Not String.IsNullOrEmpty(viewName) Then
            For Each _field As XmlElement In _listfields
                Dim _listfName As String = _field.Attributes("Name").Value
                If Not _fieldNames.Contains(_listfName) Then
                    If GetHiddenValue(_field) Then
                        If includeHidden Then
                            _fields.Add(_listfName, _field)
                        End If
                    End If
                End If
            Next
        End If

        Return _fields
    End Function

    ''' <summary>
    ''' Reads Hidden as a Boolean: 'TRUE' or 'true' give True, while a missing attribute or text
    ''' that Convert.ToBoolean rejects, such as '1', gives False because the exception is swallowed.
    ''' </summary>
    Private Function GetHiddenValue(ByVal xElement As XmlElement) As Boolean
        Try
            Dim hidden As XmlAttribute = xElement.Attributes("Hidden")
            If hidden IsNot Nothing Then
                Return Convert.ToBoolean(hidden.Value)
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Passes the batch straight to the lists client, which rethrows SOAP faults as plain
    ''' exceptions carrying the fault detail text.
    ''' </summary>
    Public Function UpdateListItems(ByVal listName As String, ByVal updatesXml As XmlNode) As XmlNode
        Return _listsService.UpdateListItems(listName, updatesXml)
    End Function

    ''' <summary>
    ''' Unlike GetListAndViewFieldsInXml this ignores Hidden and keeps list schema order: an empty
    ''' viewName returns every list field, otherwise only those named by the view's FieldRef
    ''' elements.
    ''' </summary>
    Public Function GetListAndViewFieldsElements(ByVal listName As String, ByVal viewName As String) As List(Of XmlElement)
        Dim result As XmlNode = _listsService.GetListAndView(listName, viewName)

        Dim _xmlns As New XmlNamespaceManager(result.OwnerDocument.NameTable)
        _xmlns.AddNamespace("fn", "http://schemas.microsoft.com/sharepoint/soap/")

        Dim _fields As New List(Of XmlElement)
        Dim _fieldNames As New List(Of String)

        For Each _field As XmlElement In result.SelectNodes("fn:View/fn:ViewFields/fn:FieldRef", _xmlns)
            _fieldNames.Add(_field.Attributes("Name").Value)
        Next

        Dim _listfields As XmlNodeList = result.SelectNodes("fn:List/fn:Fields/fn:Field", _xmlns)

        For Each _listField As XmlElement In _listfields
            Dim _listfName As String = _listField.Attributes("Name").Value
            If String.IsNullOrEmpty(viewName) OrElse _fieldNames.Contains(_listfName) Then
#If DEBUG Then
                Debug.WriteLine(_listfName)
#End If
                _fields.Add(_listField)
            End If
        Next

        Return _fields
    End Function

    'SCLA-138
    'This will return list items from SharePoint.
    Public Function GetListData(ByVal listName As String, ByVal viewName As String,
                                ByVal query As XmlNode, ByVal viewFields As XmlNode,
                                ByVal rowLimit As String, ByVal queryOptions As XmlNode,
                                ByVal webId As String) As XmlNode
        ' The reply holds an rs:data element whose children are rows, with one attribute per
        ' column named with an ows_ prefix.
        Dim result As XmlNode = _listsService.GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webId)
        Dim _xmlns As New XmlNamespaceManager(result.OwnerDocument.NameTable)
        _xmlns.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
        Dim xmlData As XmlElement = result.SelectSingleNode("rs:data", _xmlns)
        ' The view fields XML is kept as plain text and searched for quoted names instead of being
        ' parsed, so viewFields must not be Nothing.
        Dim _viewfieldsText As String = viewFields.InnerXml.ToString()

        For Each record As XmlNode In xmlData.ChildNodes
            If Not record.Attributes Is Nothing Then
                ' Walks the attributes from last to first because removing one shifts the indexes
                ' of those after it.
                For i As Int32 = record.Attributes.Count - 1 To 0 Step -1
                    Dim attribute As XmlAttribute = record.Attributes(i)
                    ' Example: ows_Title becomes '"Title"' and is kept when the view fields text
                    ' contains Name="Title"; ows_Modified is removed when Modified is not listed
                    ' there.
                    Dim attributeName As String = """" & attribute.Name.Replace("ows_", "") & """"
                    If Not _viewfieldsText.Contains(attributeName) Then
                        record.Attributes.Remove(attribute)
                    End If
                Next
            End If
        Next
        ' Returns the same node the service gave back, now trimmed in place.
        Return result
    End Function


    Public ReadOnly Property ConnectionError() As String
        Get
            Return _connectionError
        End Get
    End Property

    Public Sub Close()
    End Sub

#Region " Forcing Logins  "

    ''' <summary>
    ''' Downloads a file by URL with a plain HTTP request, applying the authentication settings
    ''' Connect sets on the SOAP clients: shared cookie container, cookie header, claims header
    ''' flag, default or explicit credentials, and proxy.
    ''' </summary>
    Friend Class SharePointFileClient
        Public Property CookieContainer As CookieContainer = Nothing
        Public Property Cookie As String = String.Empty
        Public Property UseClaimsHeader As Boolean = False
        Public Property UseDefaultCredentials As Boolean = False
        Public Property Credentials As ICredentials = Nothing
        Public Property Proxy As IWebProxy = Nothing

        Public Function GetContent(ByVal uri As String) As Byte()
            Dim req As HttpWebRequest = CType(WebRequest.Create(uri), HttpWebRequest)

            ' The cookie container is attached whenever it is set. A Cookie string is sent on its
            ' own below.
            If UseClaimsHeader Then
                req.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            End If
            If CookieContainer IsNot Nothing Then
                req.CookieContainer = CookieContainer
            End If

            If Not String.IsNullOrEmpty(Cookie) Then
                req.Headers.Add("Cookie", Cookie)
            End If

            req.UseDefaultCredentials = UseDefaultCredentials

            If Credentials IsNot Nothing Then req.Credentials = Credentials

            If Proxy IsNot Nothing Then req.Proxy = Proxy

            ' The whole response is read into memory; an error HTTP status surfaces as a
            ' WebException from GetResponse.
            Dim response As HttpWebResponse = CType(req.GetResponse, HttpWebResponse)
            Dim memoryStream As New MemoryStream()

            Using str As Stream = response.GetResponseStream()
                ' New Byte(4096) declares an upper bound of 4096, so the buffer holds 4097 bytes;
                ' reads continue until Read returns 0.
                Dim buffer As Byte() = New Byte(4096) {}
                Dim bytesRead As Int32 = 0

                Do
                    bytesRead = str.Read(buffer, 0, buffer.Length)
                    If bytesRead > 0 Then memoryStream.Write(buffer, 0, bytesRead)
                Loop While bytesRead > 0
            End Using

            Return memoryStream.ToArray()
        End Function
    End Class

    ''' <summary>
    ''' Lists SOAP client that adds the sign-in cookie and claims header to every request and turns
    ''' SOAP faults from the wrapped calls into plain exceptions.
    ''' </summary>
    Friend Class SharePointLists : Inherits ZENMEFEN.TaskFactory.SharePoint.Lists.Lists

        Public Property Cookie As String = String.Empty
        Public Property UseClaimsHeader As Boolean = False

        '<summary>
        'Catch the error and report it.
        '</summary>
        Private Sub ReportSoapError(ByVal exc As SoapException)
            ' Always throws: the message is the text of the first detail child when the fault has
            ' a detail element, otherwise the fault's own message.
            If exc.Detail Is Nothing Then
                Throw New Exception(exc.Message)
            Else
                Throw New Exception(exc.Detail.ChildNodes(0).InnerText)
            End If
        End Sub


        '<summary>
        'Overloaded GetListAndView method.
        '</summary>
        Public Overloads Function GetListAndView(listName As String, viewName As String) As System.Xml.XmlNode
            Dim node As XmlNode = Nothing
            Try
                node = MyBase.GetListAndView(listName, viewName)

            Catch ex As System.Web.Services.Protocols.SoapException
                ' ReportSoapError always throws, so a fault never reaches the Return with node
                ' still Nothing.
                ReportSoapError(ex)
            End Try

            Return node
        End Function


        '<summary>
        'Overloaded GetListItems method.
        '</summary>
        Public Overloads Function GetListItems(listName As String, viewName As String, query As XmlNode, viewFields As XmlNode, rowLimit As String, queryOptions As XmlNode, webId As String) As System.Xml.XmlNode
            Dim node As XmlNode = Nothing

            Try
                node = MyBase.GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webId)

            Catch ex As System.Web.Services.Protocols.SoapException
                ReportSoapError(ex)
            End Try

            Return node
        End Function


        '<summary>
        'Overridden GetWebRequest method.
        '</summary>
        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            ' Every SOAP call on this client passes through here, so setting Cookie or
            ' UseClaimsHeader affects all later requests.
            Dim req As WebRequest
            req = MyBase.GetWebRequest(uri)
            If Not String.IsNullOrEmpty(Cookie) Then
                'set the cookie.
                req.Headers.Add("Cookie", Cookie)
            End If
            If UseClaimsHeader Then
                req.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            End If
            Return req
        End Function

        '<summary>
        'Overloaded UpdateListItems method.
        '</summary>
        Public Overloads Function UpdateListItems(listName As String, updates As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim node As XmlNode = Nothing

            Try
                node = MyBase.UpdateListItems(listName, updates)

            Catch ex As System.Web.Services.Protocols.SoapException
                ReportSoapError(ex)
            End Try

            Return node
        End Function

    End Class

    ''' <summary>
    ''' Views SOAP client with the same cookie, claims header and fault handling as the lists
    ''' client.
    ''' </summary>
    Friend Class SharePointViews : Inherits ZENMEFEN.TaskFactory.SharePoint.Views.Views
        Public Property Cookie As String = String.Empty
        Public Property UseClaimsHeader As Boolean = False

        '<summary>
        'Overridden GetWebRequest method.
        '</summary>
        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            Dim req As WebRequest
            req = MyBase.GetWebRequest(uri)
            If Not String.IsNullOrEmpty(Cookie) Then
                'set the cookie.
                req.Headers.Add("Cookie", Cookie)
            End If
            If UseClaimsHeader Then
                req.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            End If
            Return req
        End Function

        '<summary>
        'Catch the error and report it.
        '</summary>
        Private Sub ReportSoapError(ByVal exc As SoapException)
            If exc.Detail Is Nothing Then
                Throw New Exception(exc.Message)
            Else
                Throw New Exception(exc.Detail.ChildNodes(0).InnerText)
            End If
        End Sub


        '<summary>
        'Overloaded GetViewCollection method.
        '</summary>
        Public Overloads Function GetViewCollection(listName As String) As System.Xml.XmlNode
            Dim node As XmlNode = Nothing
            Try
                node = MyBase.GetViewCollection(listName)

            Catch ex As System.Web.Services.Protocols.SoapException
                ReportSoapError(ex)
            End Try

            Return node
        End Function
    End Class

    ''' <summary>
    ''' Copy service client with the same request header additions; its properties have no
    ''' initializers, so Cookie starts as Nothing, which IsNullOrEmpty treats as empty.
    ''' </summary>
    Friend Class SharePointCopy : Inherits ZENMEFEN.TaskFactory.SharePoint.CopyService.Copy
        Public Property Cookie As String
        Public Property UseClaimsHeader As Boolean

        '<summary>
        'Overridden GetWebRequest method.
        '</summary>
        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            Dim req As WebRequest
            req = MyBase.GetWebRequest(uri)
            If Not String.IsNullOrEmpty(Cookie) Then
                req.Headers.Add("Cookie", Cookie)
            End If
            If UseClaimsHeader Then
                req.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            End If
            Return req
        End Function
    End Class

#End Region
End Class
