' Wraps SharePoint's Lists and Views SOAP services and a plain HTTP downloader behind one
' connection object that callers set up through properties and then Connect. Connect first points
' the service proxies at the site's /_vti_bin endpoints with timeout and proxy. It then picks one
' sign-in path and pushes the resulting state into the lists wrapper, the views wrapper and the
' web container alike. The paths are default Windows credentials, a NetworkCredential, a raw
' FedAuth/rtFa cookie string from the Microsoft online token exchange, or a forms-login cookie
' container. Later list, view, field and download calls all reuse that shared state.
' GetDtsTypeFromField separately maps a SharePoint field type to an SSIS pipeline type.
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Net
Imports System.Xml


''' <summary>
''' Settings are plain properties that do nothing until Connect runs, because only Connect and the
''' helpers it calls copy them into the service wrappers.
''' </summary>
Public Class SharePointConnection

    ''' <summary>
    ''' Represents a copy service to wrap the weird cookie thing.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class CopyWrapper
        Inherits SharePoint.CopyService.Copy

        ''' <summary>
        ''' Runs for every SOAP call this proxy makes. It adds the stored cookie string as a raw
        ''' Cookie header and, in claims mode, the X-FORMS_BASED_AUTH_ACCEPTED header with value
        ''' "f", before the base class sends the request.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim request As WebRequest = MyBase.GetWebRequest(uri)

            ' m_Cookie has no initializer, so it starts as Nothing; IsNullOrEmpty skips the header
            ' for both Nothing and an empty string.
            If Not String.IsNullOrEmpty(Me.Cookie) Then
                request.Headers.Add("Cookie", Cookie)
            End If
            If Me.UseClaimsHeader Then
                request.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            End If
            Return request
        End Function

        Public Property Cookie() As String
            Get
                Return m_Cookie
            End Get
            Set(ByVal value As String)
                m_Cookie = value
            End Set
        End Property
        Private m_Cookie As String

        Public Property UseClaimsHeader() As Boolean
            Get
                Return m_UseClaimsHeader
            End Get
            Set(ByVal value As Boolean)
                m_UseClaimsHeader = value
            End Set
        End Property
        Private m_UseClaimsHeader As Boolean
    End Class

    ''' <summary>
    ''' Lists service proxy carrying the same cookie and claims headers as the other wrappers. Only
    ''' GetListAndView, GetListItems and UpdateListItems are shadowed here to turn a SoapException
    ''' into a plain Exception. GetListCollection and GetAttachmentCollection reach the base class
    ''' directly and still raise SoapException.
    ''' </summary>
    Friend Class ListsWrapper
        Inherits SharePoint.Lists.Lists

        ''' <summary>
        ''' Always throws. The new message is the text of the first child under the fault's Detail
        ''' element, so callers see the server's own error string instead of the generic SOAP fault
        ''' text.
        ''' </summary>
        Private Sub _ThrowException(ByVal exception As System.Web.Services.Protocols.SoapException)
            Throw New Exception(exception.Detail.ChildNodes(0).InnerText)
        End Sub

        Public Overloads Function GetListAndView(ByVal listName As String, ByVal viewName As String) As System.Xml.XmlNode
            ' Return node is reached only after the base call succeeds, since the catch branch
            ' always throws from _ThrowException.
            Dim node As XmlNode = Nothing
            Try
                node = MyBase.GetListAndView(listName, viewName)
            Catch ex As System.Web.Services.Protocols.SoapException
                Me._ThrowException(ex)
            End Try
            Return node
        End Function

        Public Overloads Function GetListItems(ByVal listName As String, ByVal viewName As String, ByVal query As System.Xml.XmlNode, ByVal viewFields As System.Xml.XmlNode, ByVal rowLimit As String, ByVal queryOptions As System.Xml.XmlNode, ByVal webID As String) As System.Xml.XmlNode
            Dim node As XmlNode = Nothing
            Try
                node = MyBase.GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webID)
            Catch ex As System.Web.Services.Protocols.SoapException
                Me._ThrowException(ex)
            End Try

            Return node
        End Function

        ''' <summary>
        ''' _Cookie starts as String.Empty here, so no Cookie header is sent until Connect's online
        ''' path assigns the token string.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim Request = MyBase.GetWebRequest(uri)
            If Not String.IsNullOrEmpty(Me.Cookie) Then Request.Headers.Add("Cookie", Me.Cookie)
            If Me.UseClaimsHeader Then Request.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            Return Request
        End Function

        Public Overloads Function UpdateListItems(ByVal listName As String, ByVal updates As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim node As XmlNode = Nothing
            Try
                node = MyBase.UpdateListItems(listName, updates)
            Catch ex As System.Web.Services.Protocols.SoapException
                Me._ThrowException(ex)
            End Try
            Return node
        End Function

        Public Property Cookie() As String
            Get
                Return _Cookie
            End Get
            Set(ByVal value As String)
                _Cookie = value
            End Set
        End Property
        Private _Cookie As String = String.Empty

        Public Property UseClaimsHeader() As Boolean
            Get
                Return _UseClaimsHeader
            End Get
            Set(ByVal value As Boolean)
                _UseClaimsHeader = value
            End Set
        End Property
        Private _UseClaimsHeader As Boolean = False

    End Class

    ''' <summary>
    ''' Views service proxy following the same pattern as ListsWrapper: header injection on every
    ''' request and fault translation for GetViewCollection only.
    ''' </summary>
    Friend Class ViewsWrapper
        Inherits SharePoint.Views.Views

        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim Request = MyBase.GetWebRequest(uri)
            If Not String.IsNullOrEmpty(Me.Cookie) Then Request.Headers.Add("Cookie", Me.Cookie)
            If Me.UseClaimsHeader Then Request.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            Return Request
        End Function

        Private Sub _ThrowException(ByVal exception As System.Web.Services.Protocols.SoapException)
            Throw New Exception(exception.Detail.ChildNodes(0).InnerText)
        End Sub

        ''' <summary>
        ''' Returns the view collection node; a SOAP fault surfaces as a plain Exception with the
        ''' fault detail text.
        ''' </summary>
        Public Overloads Function GetViewCollection(ByVal listName As String) As System.Xml.XmlNode
            Dim node As XmlNode = Nothing
            Try
                node = MyBase.GetViewCollection(listName)
            Catch ex As System.Web.Services.Protocols.SoapException
                Me._ThrowException(ex)
            End Try
            Return node
        End Function

        Public Property Cookie() As String
            Get
                Return _Cookie
            End Get
            Set(ByVal value As String)
                _Cookie = value
            End Set
        End Property
        Private _Cookie As String = String.Empty

        Public Property UseClaimsHeader() As Boolean
            Get
                Return _UseClaimsHeader
            End Get
            Set(ByVal value As Boolean)
                _UseClaimsHeader = value
            End Set
        End Property
        Private _UseClaimsHeader As Boolean = False


    End Class

    ''' <summary>
    ''' Creates the three objects that every later call shares. They carry no URL, credentials or
    ''' cookie from this class until Connect configures them.
    ''' </summary>
    Public Sub New()
        Me.mLists = New ListsWrapper()
        Me.mViews = New ViewsWrapper()
        Me.mWebContainer = New HttpWebRequestContainer()
    End Sub

    ''' <summary>
    ''' Maps a list Field element to an SSIS column type through ByRef outputs. All outputs are
    ''' reset first, so a caller's old values never leak through. Fixed-size types return at once
    ''' with Length 0. Every other type, including unknown ones, is treated as Unicode text sized
    ''' from MaxLength. The element must carry a Type attribute, since the lookup otherwise yields
    ''' Nothing and .Value throws.
    ''' </summary>
    Friend Shared Sub GetDtsTypeFromField(ByVal field As System.Xml.XmlElement, ByRef DtsType As DataType, ByRef Length As Integer, ByRef Precision As Integer, ByRef Scale As Integer, ByRef CodePage As Integer)
        DtsType = DataType.DT_WSTR
        Length = 0
        Precision = 0
        Scale = 0
        CodePage = 0

        ' A case-sensitive string match on the Type attribute; any value not listed drops out of
        ' the Select and continues as text.
        Select Case field.Attributes("Type").Value
            Case "AllDayEvent", "CrossProjectLink", "Boolean", "Recurrence"
                DtsType = DataType.DT_BOOL
                Return
            Case "DateTime"
                DtsType = DataType.DT_DBTIMESTAMP
                Return
            Case "Number", "Currency"
                DtsType = DataType.DT_R8
                Return
            Case "Counter", "Integer"
                DtsType = DataType.DT_I4
                Return
            Case "Guid"
                DtsType = DataType.DT_GUID
                Return
            Case "Attachments"
                Length = 4000
        End Select

        If field.HasAttribute("MaxLength") Then
            ' Convert.ToInt32 throws FormatException if MaxLength is not a whole number.
            Length = Convert.ToInt32(field.Attributes("MaxLength").Value)
        Else
            Length = 4000
        End If

        ' Keeps DT_WSTR only for lengths 1 to 4000. For example, MaxLength 255 gives DT_WSTR with
        ' length 255. A text field without MaxLength gives DT_WSTR with length 4000. MaxLength
        ' 8000 or 0 gives DT_NTEXT with length 0.
        If Length <= 0 OrElse Length > 4000 Then
            DtsType = DataType.DT_NTEXT
            Length = 0
        End If
    End Sub

    ''' <summary>
    ''' Base site URL. Service paths are appended with a leading slash, so it is expected without a
    ''' trailing slash.
    ''' </summary>
    Public Property ServerURL() As String
        Get
            Return Me.mServerURL
        End Get
        Set(ByVal value As String)
            mServerURL = value
        End Set
    End Property
    Private mServerURL As String = String.Empty

    Public Property ServerUserName() As String
        Get
            Return Me.mServerUserName
        End Get
        Set(ByVal value As String)
            mServerUserName = value
        End Set
    End Property
    Private mServerUserName As String = String.Empty

    Public Property ServerPassword() As String
        Get
            Return Me.mServerPassword
        End Get
        Set(ByVal value As String)
            mServerPassword = value
        End Set
    End Property
    Private mServerPassword As String = String.Empty

    ''' <summary>
    ''' In seconds; InitializeBasePropertiesForSharepointObjects multiplies it by 1000 for the SOAP
    ''' proxies' Timeout in milliseconds. GetFileBytes does not read it.
    ''' </summary>
    Public Property ServerTimeout() As Integer
        Get
            Return mServerTimeout
        End Get
        Set(ByVal value As Integer)
            mServerTimeout = value
        End Set
    End Property
    Private mServerTimeout As Integer = 60

    ''' <summary>
    ''' The proxy server, port and credential properties below are read only when this is True.
    ''' </summary>
    Public Property UseProxy() As Boolean
        Get
            Return mUseProxy
        End Get
        Set(ByVal value As Boolean)
            mUseProxy = value
        End Set
    End Property
    Private mUseProxy As Boolean = False

    Public Property ProxyServer() As String
        Get
            Return mProxyServer
        End Get
        Set(ByVal value As String)
            mProxyServer = value
        End Set
    End Property
    Private mProxyServer As String = String.Empty

    Public Property ProxyUserName() As String
        Get
            Return mProxyUserName
        End Get
        Set(ByVal value As String)
            mProxyUserName = value
        End Set
    End Property
    Private mProxyUserName As String = String.Empty

    Public Property ProxyPassword() As String
        Get
            Return mProxyPassword
        End Get
        Set(ByVal value As String)
            mProxyPassword = value
        End Set
    End Property
    Private mProxyPassword As String = String.Empty

    Public Property ProxyPort() As Integer
        Get
            Return mProxyPort
        End Get
        Set(ByVal value As Integer)
            mProxyPort = value
        End Set
    End Property
    Private mProxyPort As Integer = 0

    ''' <summary>
    ''' Consulted by Connect only when ServerUserName is non-empty. The integrated path also checks
    ''' it to decide whether to add the claims header.
    ''' </summary>
    Public Property DeploymentType() As Enums.SharepointDeploymentType
        Get
            Return _DeploymentType
        End Get
        Set(ByVal value As Enums.SharepointDeploymentType)
            _DeploymentType = value
        End Set
    End Property
    Private _DeploymentType As Enums.SharepointDeploymentType = Enums.SharepointDeploymentType.Online

    ''' <summary>
    ''' Scans the raw Set-Cookie header values and returns the first that begins with the given
    ''' name. The whole header value comes back, attributes included, and callers join these values
    ''' into one Cookie header. The match is by prefix, and it throws when no value matches or the
    ''' header is absent.
    ''' </summary>
    Private Function GetCookieByName(ByVal headers As WebHeaderCollection, ByVal name As String) As String
        Dim result As String = String.Empty
        Dim cookies As String() = headers.GetValues("Set-Cookie")
        If cookies IsNot Nothing Then
            For Each cookie As String In cookies
                If cookie.StartsWith(name) Then
                    result = cookie
                    Exit For
                End If
            Next
        End If

        If String.IsNullOrEmpty(result) Then
            Throw New Exception(String.Format("'{0}' cookie not found.", name))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds a POST to the forms sign-in page on the scheme, host and port of baseUrl; a site URL
    ''' with a path such as /sites/team is reduced to its authority. The body is the token node's
    ''' text in UTF-8. Writing the body here means the caller only has to call GetResponse.
    ''' Auto-redirect is off so that the response's own Set-Cookie headers stay readable and a 301
    ''' can be followed by hand.
    ''' </summary>
    Private Function GetFormsAuthenticationRequest(ByVal node As XmlNode, ByVal baseUrl As String) As HttpWebRequest
        Dim request = CType(WebRequest.Create(String.Format("{0}/_forms/default.aspx?wa=wsignin1.0", New Uri(baseUrl).GetLeftPart(UriPartial.Authority))), HttpWebRequest)
        request.Method = "POST"
        request.AllowAutoRedirect = False
        Using requestStream = request.GetRequestStream()
            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(node.InnerText)
            requestStream.Write(bytes, 0, bytes.Length)
        End Using
        Return request
    End Function

    ''' <summary>
    ''' Runs the online sign-in in a fixed order: obtain the token service response, extract the
    ''' binary security token, post it to the site's forms endpoint, and read the cookies back. Each
    ''' step throws if its expected data is missing, which Connect turns into a False result.
    ''' </summary>
    Private Function GetTokenCookie() As String
        Dim doc As XmlDocument = Me.GetSoapResponseForMicrosoftLogin()
        Dim tokenNode As XmlNode = Me.GetBinarySecurityTokenNode(doc)
        Dim request As HttpWebRequest = Me.GetFormsAuthenticationRequest(tokenNode, Me.ServerURL)
        Return Me.GetTokenCookie(tokenNode, request)
    End Function

    ''' <summary>
    ''' Follows at most one redirect, and only a 301: the same token is re-posted to the Location
    ''' URL and the cookies come from that second response. Any other status reads cookies from the
    ''' first response. The result is the full FedAuth and rtFa Set-Cookie values joined by "; ",
    ''' sent later verbatim as a Cookie header.
    ''' </summary>
    Private Function GetTokenCookie(ByVal node As XmlNode, ByVal request As HttpWebRequest) As String
        Using response = CType(request.GetResponse(), HttpWebResponse)
            If response.StatusCode = HttpStatusCode.MovedPermanently Then
                Using redirectResponse = CType(Me.GetFormsAuthenticationRequest(node, response.Headers("Location")).GetResponse(), HttpWebResponse)
                    Return String.Format("{0}; {1}", Me.GetCookieByName(redirectResponse.Headers, "FedAuth"), Me.GetCookieByName(redirectResponse.Headers, "rtFa"))
                End Using
            End If
            Return String.Format("{0}; {1}", Me.GetCookieByName(response.Headers, "FedAuth"), Me.GetCookieByName(response.Headers, "rtFa"))
        End Using
    End Function

    ''' <summary>
    ''' First asks the realm lookup how the user's login is managed. A "Federated" answer sends the
    ''' sign-in through the organisation's own token service found at MEXURL. Any other answer posts
    ''' a username and password token request straight to the online token service. Both paths
    ''' return a token service response that GetBinarySecurityTokenNode can search.
    ''' </summary>
    Private Function GetSoapResponseForMicrosoftLogin() As XmlDocument
        Dim doc As XmlDocument = SharedMethods.GetSoapResponseXml(String.Format("https://login.microsoftonline.com/GetUserRealm.srf?login={0}&xml=1", System.Security.SecurityElement.Escape(Me.ServerUserName)), Nothing, Nothing)
        If doc.DocumentElement.SelectSingleNode("NameSpaceType").InnerText = "Federated" Then
            Dim mexUrl As String = doc.DocumentElement.SelectSingleNode("MEXURL").InnerText
            doc = Me.AuthenticateUsingDelegate(mexUrl)
        Else
            ' The user name and password are passed through SecurityElement.Escape, so characters
            ' such as & and < cannot break the XML. The text after the colon in {0:user} and
            ' similar placeholders is a format string that String.Format ignores for string
            ' arguments. The AppliesTo address {2} is ServerURL, the site the token is requested
            ' for.
            Dim soapMessage As String = String.Format(vbCrLf &
                vbTab & vbTab & vbTab & vbTab & "<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""" & vbLf &
                vbTab & vbTab & vbTab & vbTab & " xmlns:a=""http://www.w3.org/2005/08/addressing""" & vbLf &
                vbTab & vbTab & vbTab & vbTab & "  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & "<s:Header>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:ReplyTo>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</a:ReplyTo>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:To s:mustUnderstand=""1"">https://login.microsoftonline.com/extSTS.srf</a:To>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<o:Security s:mustUnderstand=""1""" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<o:UsernameToken>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<o:Username>{0:user}</o:Username>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<o:Password>{1:pwd}</o:Password>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</o:UsernameToken>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</o:Security>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & "</s:Header>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & "<s:Body>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:EndpointReference>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Address>{2:endpoint}</a:Address>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</a:EndpointReference>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</wsp:AppliesTo>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</t:RequestSecurityToken>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & vbTab & "</s:Body>" & vbLf &
                vbTab & vbTab & vbTab & vbTab & "</s:Envelope>" & vbLf &
                vbTab & vbTab & vbTab & vbTab, System.Security.SecurityElement.Escape(Me.ServerUserName), System.Security.SecurityElement.Escape(Me.ServerPassword), Me.ServerURL)
            doc = SharedMethods.GetSoapResponseXml("https://login.microsoftonline.com/extSTS.srf", Nothing, soapMessage)
        End If
        Return doc
    End Function

    ''' <summary>
    ''' The path starts at S:Envelope because it is evaluated from the document node. Prefixes are
    ''' bound in a local namespace manager, so they need not match the prefixes the server used. A
    ''' missing token throws with the formatted response attached for diagnosis.
    ''' </summary>
    Private Function GetBinarySecurityTokenNode(ByVal doc As XmlDocument) As XmlNode
        Dim nsmgr As New XmlNamespaceManager(doc.NameTable)
        nsmgr.AddNamespace("S", "http://www.w3.org/2003/05/soap-envelope")
        nsmgr.AddNamespace("wst", "http://schemas.xmlsoap.org/ws/2005/02/trust")
        nsmgr.AddNamespace("wsse", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd")
        Dim tokenNode As XmlNode = doc.SelectSingleNode("S:Envelope/S:Body/wst:RequestSecurityTokenResponse/wst:RequestedSecurityToken/wsse:BinarySecurityToken", nsmgr)
        If tokenNode Is Nothing Then
            Throw New InvalidOperationException("Unable to find token" & Environment.NewLine & SharedMethods.AddFormattingToXml(doc))
        End If
        Return tokenNode
    End Function

    ''' <summary>
    ''' Three network steps. It fetches the metadata document at mexUrl and extracts the username
    ''' endpoint. Building the message contacts that endpoint for a SAML assertion. The
    ''' assertion-bearing request then goes to the online token service. The result has the same
    ''' shape as the managed path's response.
    ''' </summary>
    Private Function AuthenticateUsingDelegate(ByVal mexUrl As String) As XmlDocument
        Dim mexDoc As XmlDocument = SharedMethods.GetSoapResponseXml(mexUrl, Nothing, Nothing)
        Dim serviceAddress As String = Me.GetTokenServiceAddress(mexDoc)
        Dim soapMessage As String = Me.GetDelegateAuthenticationSoapMessage(serviceAddress)
        Return SharedMethods.GetSoapResponseXml("https://login.microsoftonline.com/extSTS.srf", Nothing, soapMessage)
    End Function

    ''' <summary>
    ''' Despite building a message, this also performs a network call. It first sends a username
    ''' token request to the organisation's service with AppliesTo set to the MicrosoftOnline
    ''' federation URN, and pulls the SAML assertion from the reply. It then returns, unsent, a
    ''' second request addressed to the online token service that carries that assertion for
    ''' ServerURL.
    ''' </summary>
    Private Function GetDelegateAuthenticationSoapMessage(ByVal serviceAddress As String) As String
        Dim doc As XmlDocument
        Dim nsmgr As XmlNamespaceManager
        Dim soapMessage As String = String.Format(vbCrLf &
            vbTab & vbTab & vbTab & vbTab & "<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""" & vbLf &
            vbTab & vbTab & vbTab & vbTab & "  xmlns:a=""http://www.w3.org/2005/08/addressing""" & vbLf &
            vbTab & vbTab & vbTab & vbTab & "  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "<s:Header>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:ReplyTo>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</a:ReplyTo>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:To s:mustUnderstand=""1"">{0:To}</a:To>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<o:Security s:mustUnderstand=""1""" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">{1}" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</o:Security>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "</s:Header>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "<s:Body>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:EndpointReference>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Address>{2:endpoint}</a:Address>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</a:EndpointReference>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</wsp:AppliesTo>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</t:RequestSecurityToken>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "</s:Body>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & "</s:Envelope>" & vbLf &
            vbTab & vbTab & vbTab & vbTab, serviceAddress, String.Format(vbCrLf &
            vbTab & vbTab & vbTab & vbTab & "<o:UsernameToken>" & vbCrLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "<o:Username>{0:user}</o:Username>" & vbCrLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "<o:Password>{1:pwd}</o:Password>" & vbCrLf &
            vbTab & vbTab & vbTab & vbTab & "</o:UsernameToken>" & vbCrLf &
            vbTab & vbTab & vbTab, System.Security.SecurityElement.Escape(Me.ServerUserName), System.Security.SecurityElement.Escape(Me.ServerPassword)), "urn:federation:MicrosoftOnline")
        ' Searched from DocumentElement, so this path begins at S:Body, unlike
        ' GetBinarySecurityTokenNode, which begins at S:Envelope from the document node.
        doc = SharedMethods.GetSoapResponseXml(serviceAddress, Nothing, soapMessage)
        nsmgr = New XmlNamespaceManager(doc.NameTable)
        nsmgr.AddNamespace("S", "http://www.w3.org/2003/05/soap-envelope")
        nsmgr.AddNamespace("wst", "http://schemas.xmlsoap.org/ws/2005/02/trust")
        nsmgr.AddNamespace("saml", "urn:oasis:names:tc:SAML:1.0:assertion")
        Dim assertionNode As XmlNode = doc.DocumentElement.SelectSingleNode("S:Body/wst:RequestSecurityTokenResponse/wst:RequestedSecurityToken/saml:Assertion", nsmgr)
        If assertionNode Is Nothing Then
            Throw New Exception("Delegate token node not found." & Environment.NewLine & SharedMethods.AddFormattingToXml(doc))
        End If
        ' The assertion's OuterXml is inserted unescaped, so it becomes child elements of
        ' o:Security rather than text. The {0} To value here is the online token service, while
        ' {2} is ServerURL.
        soapMessage = String.Format(vbCrLf &
            vbTab & vbTab & vbTab & vbTab & "<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""" & vbLf &
            vbTab & vbTab & vbTab & vbTab & "  xmlns:a=""http://www.w3.org/2005/08/addressing""" & vbLf &
            vbTab & vbTab & vbTab & vbTab & "  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "<s:Header>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:ReplyTo>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</a:ReplyTo>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:To s:mustUnderstand=""1"">{0:To}</a:To>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<o:Security s:mustUnderstand=""1""" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">{1}" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</o:Security>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "</s:Header>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "<s:Body>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:EndpointReference>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<a:Address>{2:endpoint}</a:Address>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</a:EndpointReference>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</wsp:AppliesTo>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</t:RequestSecurityToken>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & vbTab & "</s:Body>" & vbLf &
            vbTab & vbTab & vbTab & vbTab & "</s:Envelope>" & vbLf &
            vbTab & vbTab & vbTab & vbTab, "https://login.microsoftonline.com/extSTS.srf", assertionNode.OuterXml, Me.ServerURL)
        Return soapMessage
    End Function

    ''' <summary>
    ''' Selects the address of the one WSDL port whose name attribute equals that exact
    ''' username-binding name. Any other port in the metadata is ignored, and the lookup throws with
    ''' the formatted document when that port is absent.
    ''' </summary>
    Private Function GetTokenServiceAddress(ByVal doc As XmlDocument) As String
        Dim nsmgr As New XmlNamespaceManager(doc.NameTable)
        nsmgr.AddNamespace("wsdl", "http://schemas.xmlsoap.org/wsdl/")
        nsmgr.AddNamespace("ad", "http://www.w3.org/2005/08/addressing")
        Dim addressNode As XmlNode = doc.DocumentElement.SelectSingleNode("wsdl:service/wsdl:port[@name='UserNameWSTrustBinding_IWSTrustFeb2005Async']/ad:EndpointReference/ad:Address", nsmgr)
        If addressNode Is Nothing Then
            Throw New InvalidOperationException("Unable to find token service address." & Environment.NewLine & SharedMethods.AddFormattingToXml(doc))
        End If
        Return addressNode.InnerText
    End Function

    ''' <summary>
    ''' Holds the message of the last failed Connect for ConnectionError and the callers'
    ''' exceptions. A later successful Connect does not reset it.
    ''' </summary>
    Private mConnectionError As String = String.Empty
    ''' <summary>
    ''' Reports failure as False instead of throwing, with the exception text stored in
    ''' mConnectionError. Base properties are set first because every sign-in path and the final
    ''' probe depend on the URLs and proxy. GetListCollection is a real round trip that proves both
    ''' reachability and sign-in. A non-empty user name with a DeploymentType outside the three
    ''' checked values sets no credentials before the probe.
    ''' </summary>
    Public Function Connect() As Boolean
        Try
            Me.InitializeBasePropertiesForSharepointObjects()

            If String.IsNullOrEmpty(Me.mServerUserName) Then
                Me.SetObjectsToUseIntegratedSecurity()
            ElseIf Me.DeploymentType = Enums.SharepointDeploymentType.OnPremise Then
                Me.SetupToUsePremiseServer()
            ElseIf Me.DeploymentType = Enums.SharepointDeploymentType.Online Then
                Me.SetupToUseOnlineServer()
            ElseIf Me.DeploymentType = Enums.SharepointDeploymentType.ClaimsBasedAuthentication Then
                Me.SetupUsingClaimsAuthentication()
            End If

            Me.mLists.GetListCollection() 'try to use it to verify we can connect
            Return True
        Catch ex As Exception
            mConnectionError = ex.Message
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Signs in through the site's authentication service. On success, the authenticator's
    ''' CookieContainer instance is handed to all three objects, so the session cookies it received
    ''' ride along on every later request. Error codes other than the two checked neither throw nor
    ''' set cookies, leaving the outcome to Connect's probe.
    ''' </summary>
    Private Sub SetupUsingClaimsAuthentication()
        Dim authenticator = Me.GetAuthenicationService()
        Dim result = authenticator.Login(Me.mServerUserName, Me.mServerPassword)

        If result.ErrorCode = SharePoint.LoginErrorCode.NoError Then

            Me.mLists.CookieContainer = authenticator.CookieContainer
            Me.mViews.CookieContainer = authenticator.CookieContainer
            Me.mWebContainer.CookieContainer = authenticator.CookieContainer

        ElseIf result.ErrorCode = SharePoint.LoginErrorCode.PasswordNotMatch Then
            Throw New Exception("Password is invalid")
        ElseIf result.ErrorCode = SharePoint.LoginErrorCode.NotInFormsAuthenticationMode Then
            Throw New Exception("Server is not in forms authentication mode.")
        End If
    End Sub

    ''' <summary>
    ''' A fresh CookieContainer is required here, because an ASMX proxy without one does not keep
    ''' the cookies the login response sets, and SetupUsingClaimsAuthentication shares that
    ''' container afterwards.
    ''' </summary>
    Private Function GetAuthenicationService() As SharePoint.Authentication
        Dim service As New SharePoint.Authentication()
        service.Url = String.Format("{0}/_vti_bin/authentication.asmx", Me.mServerURL)
        service.CookieContainer = New System.Net.CookieContainer()
        service.AllowAutoRedirect = True
        Dim proxy = Me.GetProxy()
        If proxy IsNot Nothing Then
            service.Proxy = proxy
        End If
        Return service
    End Function

    ''' <summary>
    ''' The same raw cookie string goes to all three objects, each of which sends it as a literal
    ''' Cookie header rather than through a CookieContainer.
    ''' </summary>
    Private Sub SetupToUseOnlineServer()
        Dim tokenCookie As String = Me.GetTokenCookie()

        Me.mLists.Cookie = tokenCookie
        Me.mViews.Cookie = tokenCookie
        Me.mWebContainer.Cookie = tokenCookie

    End Sub

    Private Sub SetupToUsePremiseServer()
        If mServerUserName.Contains("\") Then
            Dim domain = mServerUserName.Split("\"c)
            Me.mLists.Credentials = New NetworkCredential(domain(1), Me.mServerPassword, domain(0))
            Me.mViews.Credentials = New NetworkCredential(domain(1), Me.mServerPassword, domain(0))
            Me.mWebContainer.Credentials = New NetworkCredential(domain(1), Me.mServerPassword, domain(0))
        Else
            Me.mLists.Credentials = New NetworkCredential(Me.mServerUserName, Me.mServerPassword)
            Me.mViews.Credentials = New NetworkCredential(Me.mServerUserName, Me.mServerPassword)
            Me.mWebContainer.Credentials = New NetworkCredential(Me.mServerUserName, Me.mServerPassword)
        End If
    End Sub

    ''' <summary>
    ''' Uses the Windows identity of the running process for all three objects. In claims mode each
    ''' also sends the X-FORMS_BASED_AUTH_ACCEPTED header with value "f".
    ''' </summary>
    Private Sub SetObjectsToUseIntegratedSecurity()
        Me.mLists.UseDefaultCredentials = True
        Me.mViews.UseDefaultCredentials = True
        Me.mWebContainer.UseDefaultCredentials = True

        If Me.DeploymentType = Enums.SharepointDeploymentType.ClaimsBasedAuthentication Then
            Me.mLists.UseClaimsHeader = True
            Me.mViews.UseClaimsHeader = True
            Me.mWebContainer.UseClaimsHeader = True
        End If
    End Sub


    ''' <summary>
    ''' Returns Nothing when UseProxy is False, so callers leave each request's default proxy in
    ''' place. Proxy credentials are attached only when a proxy user name is set.
    ''' </summary>
    Private Function GetProxy() As WebProxy
        Dim proxy As WebProxy = Nothing
        If Me.mUseProxy Then
            proxy = New WebProxy(Me.mProxyServer, Me.mProxyPort)
            If Not String.IsNullOrEmpty(Me.mProxyUserName) Then
                proxy.Credentials = New NetworkCredential(Me.mProxyUserName, Me.mProxyPassword)
            End If
        End If

        Return proxy
    End Function

    ''' <summary>
    ''' Must run before any sign-in path, since the claims authenticator, the token exchange and the
    ''' probe use these URLs and proxy settings. The web container gets only the proxy here, because
    ''' it takes full URLs per download.
    ''' </summary>
    Private Sub InitializeBasePropertiesForSharepointObjects()
        'Setup the webservices.
        Me.mLists.Url = String.Format("{0}/_vti_bin/Lists.asmx", Me.mServerURL)
        Me.mViews.Url = String.Format("{0}/_vti_bin/Views.asmx", Me.mServerURL)

        ' Seconds to milliseconds: the default 60 becomes 60000.
        Me.mLists.Timeout = Convert.ToInt32(Me.mServerTimeout) * 1000
        Me.mViews.Timeout = Convert.ToInt32(Me.mServerTimeout) * 1000

        ' PreAuthenticate lets the proxies send credentials with later requests without waiting
        ' for a new challenge each time.
        Me.mLists.PreAuthenticate = True
        Me.mViews.PreAuthenticate = True

        ' One WebProxy instance is shared by all three objects.
        Dim proxy = Me.GetProxy()
        If proxy IsNot Nothing Then
            Me.mLists.Proxy = proxy
            Me.mViews.Proxy = proxy
            Me.mWebContainer.Proxy = proxy
        End If

    End Sub

    ''' <summary>
    ''' Connect is attempted only when mLists is Nothing. The attachment result is re-parsed into an
    ''' XElement so LINQ can take the text of each direct child element, in the order returned.
    ''' </summary>
    Public Function GetAttachmentCollection(ByVal listName As String, ByVal id As String) As List(Of String)
        If Me.mLists Is Nothing AndAlso Not Me.Connect() Then
            Throw New Exception(String.Format("Could not connect to the sharepoint server. Error was '{0}'", Me.mConnectionError))
        End If

        Dim attachmentCollection = Me.mLists.GetAttachmentCollection(listName, id)
        Dim xmlAttachmentCollection = XElement.Parse(attachmentCollection.OuterXml)
        Return xmlAttachmentCollection.Elements().Select(Function(r) r.Value).ToList()
    End Function

    ''' <summary>
    ''' Downloads the whole file into memory through the web container, which carries the
    ''' credentials or cookies Connect set, then writes it with WriteAllBytes. WriteAllBytes
    ''' replaces any existing file at localFilePath.
    ''' </summary>
    Public Sub DownloadFile(ByVal localFilePath As String, ByVal fileToDownloadUrl As String)
        If Me.mWebContainer Is Nothing AndAlso Not Me.Connect() Then
            Throw New Exception(String.Format("Could not connect to the sharepoint server. Error was '{0}'", Me.mConnectionError))
        End If

        Dim fileBytes = Me.mWebContainer.GetFileBytes(fileToDownloadUrl)
        If fileBytes Is Nothing Then
            Throw New System.IO.FileNotFoundException(String.Format("Could not download file '{0}'. Verify the document exists.", fileToDownloadUrl))
        End If

        System.IO.File.WriteAllBytes(localFilePath, fileBytes)
    End Sub

    ''' <summary>
    ''' Connect is attempted only when a wrapper is Nothing, and a failure is rethrown with the
    ''' stored message. The list collection is loaded into a new XmlDocument so its NameTable can
    ''' back the namespace manager. The result holds the Title of every List element in the
    ''' SharePoint SOAP namespace, duplicates kept, in response order.
    ''' </summary>
    Public Function GetLists() As List(Of String)
        If Me.mLists Is Nothing OrElse Me.mViews Is Nothing Then
            If Not Me.Connect() Then
                Throw New Exception(Me.mConnectionError)
            End If
        End If

        Dim lists As New List(Of String)

        Dim listCollection As XmlNode = Me.mLists.GetListCollection()
        Dim doc As New XmlDocument()
        doc.LoadXml(listCollection.OuterXml)
        Dim nsmgr As New XmlNamespaceManager(doc.NameTable)
        nsmgr.AddNamespace("ls", "http://schemas.microsoft.com/sharepoint/soap/")
        Dim nodes As XmlNodeList = doc.SelectNodes("//ls:List", nsmgr)

        For Each node As XmlNode In nodes
            lists.Add(node.Attributes("Title").Value)
        Next

        Return lists

    End Function

    ''' <summary>
    ''' Maps each view's Name to its DisplayName. Every child of the collection is cast to
    ''' XmlElement. Dictionary.Add throws ArgumentException if two views share a Name.
    ''' </summary>
    Public Function GetListViews(ByVal list As String) As Dictionary(Of String, String)
        If Me.mLists Is Nothing OrElse Me.mViews Is Nothing Then
            If Not Me.Connect() Then
                Throw New Exception(Me.mConnectionError)
            End If
        End If

        Dim views As New Dictionary(Of String, String)

        Dim viewCollection As XmlNode = Me.mViews.GetViewCollection(list)
        For Each node As XmlElement In viewCollection.ChildNodes
            views.Add(node.Attributes("Name").Value, node.Attributes("DisplayName").Value)
        Next

        Return views

    End Function

    ''' <summary>
    ''' Returns list fields keyed by internal Name. With no view name, every list field counts as in
    ''' view. With a named view, only its FieldRef names count. For example, suppose a view shows
    ''' Title and Status and the list also has Created and a hidden ID. Without includeHidden the
    ''' result is Title and Status. With includeHidden it is Title, Status and ID. Created is left
    ''' out either way. In-view fields come first in list order, then hidden extras.
    ''' </summary>
    Public Function GetListAndViewFieldsInXml(ByVal listName As String, ByVal viewName As String, ByVal includeHidden As Boolean) As Dictionary(Of String, System.Xml.XmlElement)
        ' Uses mLists without any connection check; a SOAP fault arrives as a plain Exception with
        ' the fault detail text.
        Dim node = Me.mLists.GetListAndView(listName, viewName)
        Dim nsmgr = New XmlNamespaceManager(node.OwnerDocument.NameTable)
        nsmgr.AddNamespace("fn", "http://schemas.microsoft.com/sharepoint/soap/")
        Dim fields As New Dictionary(Of String, System.Xml.XmlElement)

        Dim viewFieldElements As New List(Of String)
        ' An empty view name selects the list's Field elements, so every field passes the Contains
        ' test below. Otherwise the view's FieldRef elements are used.
        Dim viewFieldNodes As XmlNodeList = CType(IIf(String.IsNullOrEmpty(viewName), _
                                                node.SelectNodes("fn:List/fn:Fields/fn:Field", nsmgr), _
                                                node.SelectNodes("fn:View/fn:ViewFields/fn:FieldRef", nsmgr)), XmlNodeList)
        For Each item As XmlElement In viewFieldNodes
            viewFieldElements.Add(item.Attributes("Name").Value)
        Next

        Dim nodes As XmlNodeList = node.SelectNodes("fn:List/fn:Fields/fn:Field", nsmgr)

        For Each element As XmlElement In nodes
            Dim name As String = element.Attributes("Name").Value
            If viewFieldElements.Contains(name) Then
                If IsFieldHidden(element) = False OrElse includeHidden Then
                    fields.Add(name, element)
                End If
            End If
        Next

        ' Runs only for a named view, because with an empty view name every field was already in
        ' viewFieldElements. A hidden field outside the view is added only when includeHidden is
        ' True. Non-hidden fields outside the view are never added.
        If Not String.IsNullOrEmpty(viewName) Then
            'now name the ones that are hidden.
            For Each element As XmlElement In nodes
                Dim name As String = element.Attributes("Name").Value
                If Not viewFieldElements.Contains(name) Then
                    If IsFieldHidden(element) Then
                        If includeHidden Then
                            fields.Add(name, element)
                        End If
                    End If
                End If
            Next
        End If

        Return fields

    End Function

    ''' <summary>
    ''' Convert.ToBoolean accepts "True" and "False" in any letter case. Other text such as "1"
    ''' throws FormatException, which the Catch turns into False, as does a missing Hidden
    ''' attribute.
    ''' </summary>
    Private Function IsFieldHidden(ByVal element As System.Xml.XmlElement) As Boolean
        Try
            Dim attr As XmlAttribute = element.Attributes("Hidden")
            If attr IsNot Nothing Then
                Return Convert.ToBoolean(attr.Value)
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the Lists wrapper, so a SOAP fault comes back as a plain
    ''' Exception carrying the server's detail text.
    ''' </summary>
    Public Function UpdateListItems(ByVal listName As String, ByVal updatesXml As XmlNode) As XmlNode
        Return Me.mLists.UpdateListItems(listName, updatesXml)
    End Function

    ''' <summary>
    ''' Returns Field elements in list order with no hidden-field filtering. An empty view name
    ''' returns every field; otherwise only fields whose internal Name appears among the view's
    ''' FieldRef names are returned. The variable named displayName holds that internal Name.
    ''' </summary>
    Public Function GetListAndViewFieldsElements(ByVal listName As String, ByVal viewName As String) As List(Of XmlElement)
        Dim node = Me.mLists.GetListAndView(listName, viewName)
        Dim nsmgr = New XmlNamespaceManager(node.OwnerDocument.NameTable)
        nsmgr.AddNamespace("fn", "http://schemas.microsoft.com/sharepoint/soap/")
        Dim fields As New List(Of XmlElement)

        Dim viewFields As New List(Of String)
        For Each item As XmlElement In node.SelectNodes("fn:View/fn:ViewFields/fn:FieldRef", nsmgr)
            viewFields.Add(item.Attributes("Name").Value)
        Next

        Dim nodes As XmlNodeList = node.SelectNodes("fn:List/fn:Fields/fn:Field", nsmgr)

        For Each element As XmlElement In nodes
            Dim displayName = element.Attributes("Name").Value
            If String.IsNullOrEmpty(viewName) OrElse viewFields.Contains(displayName) Then
                fields.Add(element)
            End If
        Next


        Return fields

    End Function

    ''' <summary>
    ''' Fetches list items, then removes from each row every attribute that the requested view
    ''' fields do not name. viewFields must not be Nothing, since its InnerXml is read. The returned
    ''' node is the same one the service produced, edited in place.
    ''' </summary>
    Public Function GetListData(ByVal listName As String, ByVal viewName As String, ByVal query As XmlNode,
                                 ByVal viewFields As XmlNode, ByVal rowLimit As String, ByVal queryOptions As XmlNode,
                                 ByVal webId As String) As XmlNode
        Dim node As XmlNode = Me.mLists.GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webId)
        Dim nsmgr = New XmlNamespaceManager(node.OwnerDocument.NameTable)
        nsmgr.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
        Dim dataElement As XmlElement = CType(node.SelectSingleNode("rs:data", nsmgr), XmlElement)
        ' The match is a plain substring test against this serialized XML. For example, if it
        ' contains Name="Title", then ows_Title becomes "Title" in quotes and is kept, while
        ' ows_ID becomes "ID" in quotes and is removed.
        Dim viewFieldsCheck As String = viewFields.InnerXml.ToString
        ' Rows are the children of rs:data. Non-element children such as whitespace have
        ' Attributes equal to Nothing, which the check below skips.
        For Each item As XmlNode In dataElement.ChildNodes
            If item.Attributes IsNot Nothing Then
                ' Walks the attributes backwards so that removing one does not shift the indexes
                ' of those still to be visited.
                For i As Integer = item.Attributes.Count - 1 To 0 Step -1
                    Dim excludeName As XmlAttribute = item.Attributes(i)
                    Dim excludeNameChecker = """" & excludeName.Name.ToString.Replace("ows_", "") & """"
                    If Not viewFieldsCheck.Contains(excludeNameChecker) Then
                        item.Attributes.Remove(excludeName)
                    End If
                Next
            End If
        Next
        Return node
    End Function

    Public ReadOnly Property ConnectionError() As String
        Get
            Return Me.mConnectionError
        End Get
    End Property

    Public Sub Close()

    End Sub

    ''' <summary>
    ''' These three objects share the sign-in state Connect sets, and every list, view and download
    ''' call goes through one of them.
    ''' </summary>
    Private mLists As ListsWrapper
    Private mViews As ViewsWrapper
    Private mWebContainer As HttpWebRequestContainer

    ''' <summary>
    ''' Carries the same sign-in settings as the SOAP proxies (cookie container, raw cookie, claims
    ''' header, default or explicit credentials, proxy) for plain HTTP downloads, applying them to a
    ''' fresh HttpWebRequest on each call.
    ''' </summary>
    Friend Class HttpWebRequestContainer
        Public Property CookieContainer() As System.Net.CookieContainer
            Get
                Return _CookieContainer
            End Get
            Set(ByVal value As System.Net.CookieContainer)
                _CookieContainer = value
            End Set
        End Property
        Private _CookieContainer As System.Net.CookieContainer = Nothing
        Public Property Cookie() As String
            Get
                Return _Cookie
            End Get
            Set(ByVal value As String)
                _Cookie = value
            End Set
        End Property
        Private _Cookie As String = String.Empty
        Public Property UseClaimsHeader() As Boolean
            Get
                Return _UseClaimsHeader
            End Get
            Set(ByVal value As Boolean)
                _UseClaimsHeader = value
            End Set
        End Property
        Private _UseClaimsHeader As Boolean = False
        Public Property UseDefaultCredentials() As Boolean
            Get
                Return _UseDefaultCredentials
            End Get
            Set(ByVal value As Boolean)
                _UseDefaultCredentials = value
            End Set
        End Property
        Private _UseDefaultCredentials As Boolean = False
        Public Property Credentials() As ICredentials
            Get
                Return _Credentials
            End Get
            Set(ByVal value As ICredentials)
                _Credentials = value
            End Set
        End Property
        Private _Credentials As ICredentials = Nothing
        Public Property Proxy() As IWebProxy
            Get
                Return _Proxy
            End Get
            Set(ByVal value As IWebProxy)
                _Proxy = value
            End Set
        End Property
        Private _Proxy As Net.IWebProxy = Nothing

        ''' <summary>
        ''' Reads the whole response into memory. An HTTP error status makes GetResponse throw
        ''' WebException. The CookieContainer is attached whenever it is set, and the Cookie
        ''' string is sent whenever it is non-empty.
        ''' </summary>
        Public Function GetFileBytes(ByVal url As String) As Byte()
            Dim request = CType(Net.HttpWebRequest.Create(url), Net.HttpWebRequest)
            If Me.UseClaimsHeader Then
                request.Headers.Add("X-FORMS_BASED_AUTH_ACCEPTED", "f")
            End If
            If Me.CookieContainer IsNot Nothing Then
                request.CookieContainer = Me.CookieContainer
            End If
            If Not String.IsNullOrEmpty(Me.Cookie) Then
                request.Headers.Add("Cookie", Me.Cookie)
            End If

            ' UseDefaultCredentials is assigned on every request. Explicit Credentials are applied
            ' after it, so when both are present the explicit ones are what the request carries.
            request.UseDefaultCredentials = Me.UseDefaultCredentials
            If Me.Credentials IsNot Nothing Then
                request.Credentials = Me.Credentials
            End If
            If Me.Proxy IsNot Nothing Then
                request.Proxy = Me.Proxy
            End If

            Dim response = CType(request.GetResponse(), Net.HttpWebResponse)

            Dim memoryStream As New System.IO.MemoryStream()
            Using previouslyUploadedStream = response.GetResponseStream()
                Dim buffer As Byte() = New Byte(4096) {}
                Dim bytesRead As Integer = 0
                ' Reads until Read returns 0, the end-of-stream signal, and writes only bytesRead
                ' bytes each time, because a read can fill less than the whole buffer.
                Do
                    bytesRead = previouslyUploadedStream.Read(buffer, 0, buffer.Length)
                    If bytesRead > 0 Then
                        memoryStream.Write(buffer, 0, bytesRead)
                    End If
                Loop While bytesRead > 0
            End Using

            ' ToArray copies exactly the bytes written, so the result length equals the downloaded
            ' size.
            Return memoryStream.ToArray()
        End Function
    End Class
End Class
