' Logs in to the SalesForce SOAP service and keeps the resulting session for reuse.
' SalesForceConnection holds credentials, timeout and proxy settings. Connect creates a
' GzipSforceService, logs in, points it at the server URL returned by login and attaches the
' session header. The service is cached in mService until IsSessionValid reports it unusable;
' Close and Dispose release it only when ReuseConnectionAcrossAllTasks is False. GzipSforceService
' picks its request path from the flag passed at construction and serializes its Run calls and
' request creation with one lock.
#Region "namespaces"

Imports System.IO
Imports System.Threading
Imports GarbeNix.Common
Imports ZENMEFEN.TaskFactory.SalesForce
Imports ZENMEFEN.TaskFactory.SalesForce.Service

#End Region 'Namespaces

Namespace SalesForceConnectionManager
#Region "constants"

    ''' <summary>
    ''' SALESFORCE_CONNECTION_TYPE matches the ConnectionType in the connection manager's
    ''' DtsConnection attribute.
    ''' </summary>
    Public Class Constants

        Public Const ConnectionManagerDescription As String = "Task Factory Connection manager for SalesForce.com [Deprecated]"
        Public Const ConnectionManagerDisplayName As String = "Task Factory SalesForce.com Connection Manager"

        Public Const SalesForceConnectionManagerDescription As String = "Task Factory Connection Manager for SalesForce.com"

        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.SalesForceConnectionManager.UI.SalesForceConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        Public Const SALESFORCE_CONNECTION_TYPE As String = "SALESFORCE"
        Public Const SALESFORCE_CONNECTION_TYPE2 As String = "SALESFORCE TF"

    End Class

#End Region

#Region "class SalesForceConnection"

    ''' <summary>
    '''   Class that handles the instance to the sales force connection
    ''' </summary>
    Public Class SalesForceConnection

#Region "variables and constructors"
        Implements IDisposable

        ''' <summary>
        ''' Passed to every GzipSforceService this instance creates, where it selects the request
        ''' path and whether TLS 1.2 is forced.
        ''' </summary>
        Private ReadOnly _useNet45 As Boolean

        ''' <summary>
        ''' Set from each successful login and cleared by Dispose; IsSessionValid probes the service
        ''' only when this is non-empty.
        ''' </summary>
        Private mLastSessionID As String = String.Empty
        ''' <summary>
        ''' Empty means login goes to the service's built-in URL, because Connect assigns it only
        ''' when set.
        ''' </summary>
        Private mServerURL As String = String.Empty
        ''' <summary>
        ''' When True, Close leaves mService alive so later Connect calls can reuse the same
        ''' logged-in service.
        ''' </summary>
        Private mReuseConnectionAcrossAllTasks As Boolean = True
        Private mPassword As String = String.Empty
        ''' <summary>
        ''' In seconds; Connect multiplies by 1000 for the service, so the default 60 becomes 60000
        ''' ms.
        ''' </summary>
        Private mTimeout As Integer = 60
        Private mUserName As String = String.Empty
        Private mUseProxy As Boolean = False
        Private mProxyHost As String = String.Empty
        Private mProxyPort As Integer = 0
        Private mProxyUserName As String = String.Empty
        Private mProxyPassword As String = String.Empty
        Private mProxyDomain As String = String.Empty
        ''' <summary>
        ''' 0 is the enum's default value; it is handed to the service only when UseProxy is set.
        ''' </summary>
        Private mProxyAuthorizationScheme As Wrappers.AuthorizationScheme = 0

        Public Sub New(ByVal useNet45 As Boolean)
            _useNet45 = useNet45
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' With reuse on, this does nothing and the logged-in service stays cached; with reuse off,
        ''' it disposes the service and clears the reference so IsConnected turns False.
        ''' </summary>
        Public Sub Close()
            If (Not ReuseConnectionAcrossAllTasks) AndAlso (mService IsNot Nothing) Then
                mService.Dispose()
                mService = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Returns the cached service when one exists and its session still answers; otherwise it
        ''' builds a new service and logs it in. The Object result is the SforceService held in
        ''' mService.
        ''' </summary>
        Public Function Connect() As Object
            ' Check for the Connected Property
            If (Not IsConnected()) OrElse (Not IsSessionValid()) Then
                mService = New GzipSforceService(_useNet45)
                ' The service's Timeout is in milliseconds while this class stores seconds.
                mService.Timeout = Me.Timeout * 1000
                Dim loginResult As Service.LoginResult = Nothing

                Try
                    ' Proxy settings are applied before login so the login call itself goes
                    ' through the proxy; the domain is added to the credential only when one is
                    ' set.
                    If mUseProxy Then
                        CType(mService, GzipSforceService).ProxyAuthorizationScheme = ProxyAuthorizationScheme
                        mService.Proxy = New Net.WebProxy(mProxyHost, mProxyPort)
                        If String.IsNullOrEmpty(mProxyDomain) Then
                            mService.Proxy.Credentials = New Net.NetworkCredential(mProxyUserName, mProxyPassword)
                        Else
                            mService.Proxy.Credentials = New Net.NetworkCredential(mProxyUserName, mProxyPassword, mProxyDomain)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(mServerURL) Then
                        mService.Url = mServerURL
                    End If
                    loginResult = mService.login(UserName, Password)
                    ' An expired password is treated as a failed login and falls into the Catch
                    ' below, which discards the service.
                    If loginResult.passwordExpired Then
                        Throw New System.Exception("Your SalesForce.com password has expired.")
                    End If
                Catch ex As System.Exception
                    ' Clearing mService makes IsConnected False, so the next Connect starts over
                    ' instead of reusing a service that never logged in.
                    mService.Dispose()
                    mService = Nothing
                    ' When the HTTP error carries a response body, that body is read and thrown as
                    ' the message of a new WebException; all other failures are rethrown as they
                    ' are.
                    If TypeOf ex Is System.Net.WebException Then
                        If CType(ex, System.Net.WebException).Response IsNot Nothing Then
                            Using errorResponse As System.Net.WebResponse = CType(ex, System.Net.WebException).Response
                                Using errorReader As New System.IO.StreamReader(errorResponse.GetResponseStream)
                                    Throw New System.Net.WebException(errorReader.ReadToEnd)
                                End Using
                            End Using
                        End If
                    End If
                    Throw
                End Try

                ' After login, later calls must go to the server URL returned by login, not the
                ' login URL, and carry the returned session id in the SOAP session header.
                mService.Url = loginResult.serverUrl
                mLastSessionID = loginResult.sessionId
                mService.SessionHeaderValue = New Service.SessionHeader()
                mService.SessionHeaderValue.sessionId = loginResult.sessionId
            End If
            Return mService
        End Function

        ''' <summary>
        ''' Clears the session id first; the service itself is disposed only if Close's reuse rule
        ''' allows it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            mLastSessionID = String.Empty

            ' Check for the Connected Property
            If (IsConnected()) Then
                Close()
            End If
        End Sub

        ''' <summary>
        ''' Fills the ByRef outputs from the field's length, precision and scale, then overrides
        ''' them per SOAP type, with CodePage left at 0. For example, an xsdstring of length 255
        ''' gives DT_WSTR of length 255, while a length of 4000 gives DT_NTEXT of length 0.
        ''' </summary>
        Friend Shared Sub GetDtsTypeFromField(ByVal field As [Field], ByRef DtsType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByRef Length As Integer, ByRef Precision As Integer, ByRef Scale As Integer, ByRef CodePage As Integer)
            Length = [field].length
            Precision = [field].precision
            Scale = [field].scale
            CodePage = 0
            Select Case [field].soapType
                ' IDs become Unicode strings and keep the field's own length, precision and scale.
                Case soapType.tnsID
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
                Case soapType.xsdbase64Binary
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE
                Case soapType.xsdboolean
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL
                Case soapType.xsddouble
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8
                    ' DT_R8 takes no precision or scale, so both are cleared.
                    Precision = 0
                    Scale = 0
                Case soapType.xsdint
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4
                ' Address values map to a text stream, which has no length, so Length is set to 0.
                Case soapType.tnsaddress
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT
                    Length = 0
                Case soapType.xsdstring
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
                    ' 4000 is the largest length DT_WSTR allows, so longer strings switch to
                    ' DT_NTEXT.
                    If Length < 4000 Then
                        Precision = 0
                        Scale = 0
                    Else
                        DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT
                        Length = 0
                        Precision = 0
                        Scale = 0
                    End If
                Case soapType.xsddate
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE
                Case soapType.xsddateTime
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP
                Case soapType.xsdtime
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME
                Case soapType.xsdanyType
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
                Case soapType.urnaddress
                    ' This type gets no mapping; the caller receives an exception instead of a
                    ' type.
                    Throw New System.Exception("Unhandled soap type.")
                Case Else
                    ' Any other SOAP type becomes a 255-character Unicode string, keeping the
                    ' field's precision and scale.
                    DtsType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
                    Length = 255
            End Select
        End Sub

        ''' <summary>
        ''' True only means a service object exists, not that its session is still alive.
        ''' </summary>
        Public Function IsConnected() As Boolean
            Return mService IsNot Nothing
        End Function

        ''' <summary>
        ''' With a service and a stored session id, this makes one getUserInfo round trip, and any
        ''' exception means Connect will log in again. When no session id is stored, it returns True
        ''' without calling the service.
        ''' </summary>
        Public Function IsSessionValid() As Boolean
            If mService Is Nothing Then
                Return False
            End If
            Try
                If Not String.IsNullOrEmpty(mLastSessionID) Then
                    ' The getUserInfo() Is a lightweight API call that exercises
                    ' the session id.
                    mService.getUserInfo()
                End If
            Catch
                ' API invocation failed.  Assume that the session
                ' has expired or been invalidated.
                Return False
            End Try
            Return True
        End Function

#End Region

#Region "properties"

        Public Property Password() As String
            Get
                Return Me.mPassword
            End Get
            Set(ByVal value As String)

                Me.mPassword = value
            End Set
        End Property

        ''' <summary>
        ''' Seconds, converted to milliseconds in Connect.
        ''' </summary>
        Public Property Timeout() As Integer
            Get
                Return Me.mTimeout
            End Get
            Set(ByVal value As Integer)

                Me.mTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Leave empty to log in at the service's default URL.
        ''' </summary>
        Public Property ServerURL() As String
            Get
                Return Me.mServerURL
            End Get
            Set(ByVal value As String)

                Me.mServerURL = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return Me.mUserName
            End Get
            Set(ByVal value As String)

                Me.mUserName = value
            End Set
        End Property

        Public Property UseProxy() As Boolean
            Get
                Return Me.mUseProxy
            End Get
            Set(ByVal value As Boolean)

                Me.mUseProxy = value
            End Set
        End Property

        Public Property ProxyHost() As String
            Get
                Return Me.mProxyHost
            End Get
            Set(ByVal value As String)
                Me.mProxyHost = value
            End Set
        End Property

        Public Property ProxyUserName() As String
            Get
                Return Me.mProxyUserName
            End Get
            Set(ByVal value As String)

                Me.mProxyUserName = value
            End Set
        End Property

        Public Property ProxyDomain() As String
            Get
                Return Me.mProxyDomain
            End Get
            Set(ByVal value As String)
                Me.mProxyDomain = value
            End Set
        End Property

        Public Property ProxyPassword() As String
            Get
                Return Me.mProxyPassword
            End Get
            Set(ByVal value As String)

                Me.mProxyPassword = value
            End Set
        End Property

        Public Property ProxyPort() As Integer
            Get
                Return Me.mProxyPort
            End Get
            Set(ByVal value As Integer)

                Me.mProxyPort = value
            End Set
        End Property

        Public Property ProxyAuthorizationScheme() As Wrappers.AuthorizationScheme
            Get
                Return Me.mProxyAuthorizationScheme
            End Get
            Set(ByVal value As Wrappers.AuthorizationScheme)

                Me.mProxyAuthorizationScheme = value
            End Set
        End Property

        ''' <summary>
        ''' Read by Close to decide whether the cached service is disposed.
        ''' </summary>
        Public Property ReuseConnectionAcrossAllTasks() As Boolean
            Get
                Return Me.mReuseConnectionAcrossAllTasks
            End Get
            Set(ByVal value As Boolean)

                Me.mReuseConnectionAcrossAllTasks = value
            End Set
        End Property

        ''' <summary>
        ''' Set by Connect and cleared by Close or a failed login; IsConnected and IsSessionValid
        ''' both test it.
        ''' </summary>
        Private mService As Service.SforceService

#End Region


        ''' <summary>
        ''' SforceService subclass with response decompression turned on, a choice of two
        ''' request-creation paths, and locked wrappers around the SOAP operations.
        ''' </summary>
        Public Class GzipSforceService
            Inherits Service.SforceService
            Private _useNet45 As Boolean = False
            ''' <summary>
            ''' On the non-4.5 path one request object is created and reused for every call on this
            ''' service.
            ''' </summary>
            Private WithEvents _request As Wrappers.Tls12WebRequest
            ''' <summary>
            ''' Guards _request and every Run wrapper so one instance never runs two of them at
            ''' once. Monitor is re-entrant, so GetWebRequest called from inside a Run call on the
            ''' same thread does not block.
            ''' </summary>
            Private _lockObject As New Object

            Public Property ProxyAuthorizationScheme() As Wrappers.AuthorizationScheme
                Get
                    Return _ProxyAuthorizationScheme
                End Get
                Set(ByVal value As Wrappers.AuthorizationScheme)
                    _ProxyAuthorizationScheme = value
                End Set
            End Property
            Private _ProxyAuthorizationScheme As Wrappers.AuthorizationScheme

            Public Sub New(ByVal useNet45 As Boolean)
                _useNet45 = useNet45
                If useNet45 Then
                    ' ServicePointManager.SecurityProtocol is process-wide, so creating one
                    ' instance with the flag set makes every later HTTP connection in the process
                    ' use only TLS 1.2.
                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                End If
                Me.EnableDecompression = True
            End Sub

            ''' <summary>
            ''' Called by the SOAP base class for each outgoing request.
            ''' </summary>
            Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
                Dim request As System.Net.WebRequest
                If _useNet45 Then
                    request = Net45WebRequest(uri)
                Else
                    request = Net40BelowWebRequest(uri)
                End If

                Return request
            End Function

            Private Function Net45WebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
                ' Wraps the request built by the base class, so the base's URL, timeout and proxy
                ' settings apply to it.
                Return New GzipWebRequest(MyBase.GetWebRequest(uri))
            End Function

            ''' <summary>
            ''' The first call creates and configures the cached request. Later calls only retarget
            ''' it with ResetSetUri, so Timeout and Proxy are read once, on that first call.
            ''' </summary>
            Private Function Net40BelowWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
                Try
                    Monitor.Enter(_lockObject)
                    If _request Is Nothing Then
                        _request = New Wrappers.Tls12WebRequest(uri)
                        _request.Timeout = Timeout
                        ' The proxy scheme is copied only when a proxy has been assigned to the
                        ' service.
                        If Proxy IsNot Nothing Then
                            _request.ProxyAuthenticationScheme = ProxyAuthorizationScheme
                            _request.Proxy = Proxy
                        End If

                        _request.SetConfigValue("KeepAlive", "true")
                        _request.SetConfigValue("AllowHTTPCompression", "true")
                        _request.ReuseSslSession = True
                    Else
                        _request.ResetSetUri(uri)
                    End If

                    Return _request
                Finally
                    Monitor.Exit(_lockObject)
                End Try

            End Function

            ''' <summary>
            ''' Each Run method takes the same lock around a single SOAP call, so threads sharing
            ''' one service run these calls one at a time.
            ''' </summary>
            Public Function RunQuery(ByVal statement As String) As Service.QueryResult
                Try
                    Monitor.Enter(_lockObject)

                    Return [query](statement)
                Finally
                    Monitor.Exit(_lockObject)
                End Try
            End Function

            ''' <summary>
            ''' The locator comes from an earlier QueryResult and fetches the next batch of that
            ''' query.
            ''' </summary>
            Public Function RunQueryMore(ByVal locator As String) As Service.QueryResult
                Try
                    Monitor.Enter(_lockObject)

                    Return [queryMore](locator)
                Finally
                    Monitor.Exit(_lockObject)
                End Try
            End Function

            Public Function RunQueryAll(ByVal statement As String) As Service.QueryResult
                Try
                    Monitor.Enter(_lockObject)

                    Return [queryAll](statement)
                Finally
                    Monitor.Exit(_lockObject)
                End Try
            End Function

            Public Function RunCreate(ByVal sObjects() As Service.sObject) As Service.SaveResult()
                Try
                    Monitor.Enter(_lockObject)

                    Return [create](sObjects)
                Finally
                    Monitor.Exit(_lockObject)
                End Try
            End Function

            Public Function RunDelete(ByVal ids() As String) As Service.DeleteResult()
                Try
                    Monitor.Enter(_lockObject)

                    Return [delete](ids)
                Finally
                    Monitor.Exit(_lockObject)
                End Try
            End Function

            Public Function RunUpdate(ByVal sObjects() As Service.sObject) As Service.SaveResult()
                Try
                    Monitor.Enter(_lockObject)

                    Return [update](sObjects)
                Finally
                    Monitor.Exit(_lockObject)
                End Try
            End Function

            ''' <summary>
            ''' externalIDFieldName names the field that upsert uses to match incoming objects to
            ''' existing records.
            ''' </summary>
            Public Function RunUpsert(ByVal externalIDFieldName As String, ByVal sObjects() As Service.sObject) As Service.UpsertResult()
                Try
                    Monitor.Enter(_lockObject)

                    Return [upsert](externalIDFieldName, sObjects)
                Finally
                    Monitor.Exit(_lockObject)
                End Try
            End Function


        End Class
    End Class

#End Region

End Namespace
