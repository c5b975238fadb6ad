' Opens one login session to the SOAP service and keeps it; callers get it from Connect and share
' it until Close or Dispose drops it. Connect builds a GzipSforceService and applies the timeout,
' proxy and server URL. It then logs in and points the proxy at the server URL and session id that
' the login returned. It logs in again only when no service exists or the stored session fails a
' getUserInfo probe. The nested service picks how each web request is built from the useNet45 flag
' and serializes its query and write wrappers on one lock object, while GetMetaDataFromField maps
' a field's SOAP type to an SSIS pipeline data type.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Net
Imports System.Threading
Imports GarbeNix.Common.Wrappers

Namespace SalesForceConnectionManager
   Public Class SalesForceConnection
      Implements IDisposable

      ''' <summary>
      ''' Set once by the constructor and passed into each GzipSforceService that Connect creates.
      ''' </summary>
      Private ReadOnly _useNet45 As Boolean
      ''' <summary>
      ''' SOAP client proxy with response decompression on, whose web requests are built by one of
      ''' two paths chosen at construction.
      ''' </summary>
      Public Class GzipSforceService : Inherits ZENMEFEN.TaskFactory.SalesForce.Service.SforceService
         Dim _useNet45 As Boolean = False
         Public Sub New(useNet45 As Boolean)
            _useNet45 = useNet45
            If (useNet45) Then
               ' SecurityProtocol is a process-wide static, so this assignment affects every later
               ' ServicePointManager connection in the process, not only this proxy.
               ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            End If

            ' Lets the proxy accept compressed HTTP responses and decompress them itself.
            EnableDecompression = True
         End Sub

         ''' <summary>
         ''' Created on the first OldGetWebRequest call and reused for every later request, with
         ''' only its URI reset.
         ''' </summary>
         Private WithEvents _request As Tls12WebRequest

         ''' <summary>
         ''' Shared by OldGetWebRequest and every Run wrapper; Monitor is reentrant, so a wrapper
         ''' that already holds it can reach OldGetWebRequest on the same thread without blocking.
         ''' </summary>
         Dim _syncObj As New Object()

         Public Property ProxyAuthorizationScheme As AuthorizationScheme

         ''' <summary>
         ''' With useNet45 each call wraps a fresh base request; otherwise the single cached request
         ''' object is handed out again.
         ''' </summary>
         Protected Overrides Function GetWebRequest(uri As Uri) As WebRequest
            If (_useNet45) Then Return NewGetWebRequest(uri)
            Return OldGetWebRequest(uri)
         End Function

         Private Function NewGetWebRequest(uri As Uri) As WebRequest
            ' MyBase.GetWebRequest builds a new request carrying this proxy's own settings, which
            ' is then wrapped.
            Return New WebRequestEnhanced(MyBase.GetWebRequest(uri))
         End Function

         ''' <summary>
         ''' Copies Timeout and, when a Proxy is set, ProxyAuthorizationScheme and Proxy onto the
         ''' request only when it is first created, so changing them afterwards does not reach the
         ''' cached request.
         ''' </summary>
         Private Function OldGetWebRequest(uri As Uri) As WebRequest
            Try
               Monitor.Enter(_syncObj)

               If _request Is Nothing Then
                  _request = New Tls12WebRequest(uri)
                  _request.Timeout = Me.Timeout
                  If (Proxy IsNot Nothing) Then
                     _request.ProxyAuthenticationScheme = ProxyAuthorizationScheme
                     _request.Proxy = Proxy
                  End If

                  _request.SetConfigValue("KeepAlive", "true")
                  _request.SetConfigValue("AllowHTTPCompression", "true")
                  _request.ReuseSslSession = True

               Else
                  ' Later calls only retarget the existing request, for example after Connect
                  ' switches Url to the server URL returned by login.
                  _request.ResetSetUri(uri)
               End If
               Return _request
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function

         ''' <summary>
         ''' Each Run wrapper holds the lock for one whole SOAP round trip, so threads sharing this
         ''' proxy issue calls one at a time; exceptions from the call still propagate after Finally
         ''' releases the lock.
         ''' </summary>
         Public Function RunQuery(statement As String) As ZENMEFEN.TaskFactory.SalesForce.Service.QueryResult
            Try
               Monitor.Enter(_syncObj)
               Return query(statement)
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function

         ''' <summary>
         ''' The locator comes from an earlier QueryResult and continues that result set.
         ''' </summary>
         Public Function RunQueryMore(locator As String) As ZENMEFEN.TaskFactory.SalesForce.Service.QueryResult
            Try
               Monitor.Enter(_syncObj)
               Return queryMore(locator)
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function

         Public Function RunQueryAll(statement As String) As ZENMEFEN.TaskFactory.SalesForce.Service.QueryResult
            Try
               Monitor.Enter(_syncObj)
               Return queryAll(statement)
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function

         Public Function RunCreate(sObjects() As ZENMEFEN.TaskFactory.SalesForce.Service.sObject) As ZENMEFEN.TaskFactory.SalesForce.Service.SaveResult()
            Try
               Monitor.Enter(_syncObj)
               Return create(sObjects)
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function


         Public Function RunDelete(ids() As String) As ZENMEFEN.TaskFactory.SalesForce.Service.DeleteResult()
            Try
               Monitor.Enter(_syncObj)
               Return [delete](ids)
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function

         Public Function RunUpdate(sObjects() As ZENMEFEN.TaskFactory.SalesForce.Service.sObject) As ZENMEFEN.TaskFactory.SalesForce.Service.SaveResult()
            Try
               Monitor.Enter(_syncObj)
               Return update(sObjects)
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function

         Public Function RunUpsert(externalIDFieldName As String, sObjects() As ZENMEFEN.TaskFactory.SalesForce.Service.sObject) As ZENMEFEN.TaskFactory.SalesForce.Service.UpsertResult()
            Try
               Monitor.Enter(_syncObj)
               Return upsert(externalIDFieldName, sObjects)
            Finally
               Monitor.Exit(_syncObj)
            End Try
         End Function
      End Class

      ''' <summary>
      ''' Empty until a login succeeds; Dispose clears it, and IsSessionValid probes the server only
      ''' when it is non-empty.
      ''' </summary>
      Private _sessionId As String = String.Empty
      Private _serverURL As String = String.Empty
      ''' <summary>
      ''' While True, Close, and Dispose which calls it, leave the service in place so a later
      ''' Connect can reuse the session.
      ''' </summary>
      Private _reuseConnectionAcrossAllTasks As Boolean = True

      Private _password As String = String.Empty
      ''' <summary>
      ''' In seconds; Connect multiplies by 1000, so the default 60 gives the proxy a 60000 ms
      ''' timeout.
      ''' </summary>
      Private _timeout As Integer = 60
      Private _username As String = String.Empty
      Private _sforce As ZENMEFEN.TaskFactory.SalesForce.Service.SForceService

      Private _useProxy As Boolean = False
      Private _proxyHost As String = String.Empty
      Private _proxyPort As Integer = 0
      Private _proxyUserName As String = String.Empty
      Private _proxyPassword As String = String.Empty
      Private _proxyDomain As String = String.Empty
      ''' <summary>
      ''' Copied to the service only when UseProxy is true.
      ''' </summary>
      Private _proxyAuthorizationScheme As AuthorizationScheme = 0

      Public Sub New(useNet45 As Boolean)
         _useNet45 = useNet45
      End Sub

      ''' <summary>
      ''' Does nothing while connections are reused across tasks; otherwise it disposes and drops
      ''' the service so the next Connect logs in again.
      ''' </summary>
      Public Sub Close()
         If Not ReuseConnectionAcrossAllTasks Then
            If _sforce IsNot Nothing Then
               _sforce.Dispose()
               _sforce = Nothing
            End If
         End If
      End Sub

      ''' <summary>
      ''' Returns the service typed as Object, so callers cast it. It logs in afresh when no service
      ''' exists or IsSessionValid reports failure, and otherwise returns the existing instance
      ''' unchanged.
      ''' </summary>
      Public Function Connect() As Object
         If Not IsConnected() OrElse Not IsSessionValid() Then
            _sforce = New GzipSforceService(_useNet45)
            _sforce.Timeout = Timeout * 1000
            Dim myLoginResult As ZENMEFEN.TaskFactory.SalesForce.Service.LoginResult = Nothing
            Try
               If _useProxy Then
                  ' Must be set before the first request is built, because OldGetWebRequest reads
                  ' the scheme only when it creates its cached request.
                  CType(_sforce, GzipSforceService).ProxyAuthorizationScheme = ProxyAuthorizationScheme
                  _sforce.Proxy = New WebProxy(_proxyHost, _proxyPort)
                  ' An empty or missing domain uses the two-argument credential.
                  If String.IsNullOrEmpty(_proxyDomain) Then
                     _sforce.Proxy.Credentials = New NetworkCredential(_proxyUserName, _proxyPassword)
                  Else
                     _sforce.Proxy.Credentials = New NetworkCredential(_proxyUserName, _proxyPassword, _proxyDomain)
                  End If
               End If
               ' An empty ServerURL keeps the endpoint URL the proxy was built with.
               If Not String.IsNullOrEmpty(_serverURL) Then
                  _sforce.Url = _serverURL
               End If
               myLoginResult = _sforce.login(UserName, Password)
               ' An expired password counts as a failed login and goes through the same catch,
               ' which drops the service.
               If (myLoginResult.passwordExpired) Then
                  Throw New Exception("Your SalesForce.com password has expired.")
               End If
            Catch ex As Exception
               ' Clearing the service here makes IsConnected false after any failed login, so the
               ' next Connect starts over.
               _sforce.Dispose()
               _sforce = Nothing
               ' For a WebException that has a response, the response body is read and thrown as
               ' the message of a new WebException, so the server's error text reaches the caller
               ' in place of the original exception.
               If TypeOf ex Is System.Net.WebException Then
                  If CType(ex, System.Net.WebException).Response IsNot Nothing Then
                     Using errorResponse As WebResponse = CType(ex, System.Net.WebException).Response
                        Using errorReader As New System.IO.StreamReader(errorResponse.GetResponseStream())
                           Throw New System.Net.WebException(errorReader.ReadToEnd())
                        End Using
                     End Using
                  End If
               End If
               ' Other exceptions, and WebExceptions without a response, are rethrown unchanged.
               Throw
            End Try
            ' Later calls go to the server URL returned by login rather than the login endpoint.
            _sforce.Url = myLoginResult.serverUrl
            _sessionId = myLoginResult.sessionId

            ' Every later call on this proxy sends this session id in its SOAP header.
            _sforce.SessionHeaderValue = New ZENMEFEN.TaskFactory.SalesForce.Service.SessionHeader()
            _sforce.SessionHeaderValue.sessionId = myLoginResult.sessionId
         End If
         Return _sforce
      End Function

      ''' <summary>
      ''' The session id is cleared first. If ReuseConnectionAcrossAllTasks keeps the service,
      ''' IsSessionValid then skips its getUserInfo probe and reports True for the kept instance.
      ''' </summary>
      Public Sub Dispose() Implements IDisposable.Dispose
         _sessionId = String.Empty
         If IsConnected() Then
            Close()
         End If
      End Sub

      ''' <summary>
      ''' Fills the ByRef outputs from the field's length, precision and scale and sets codePage to
      ''' 0, then overrides them per SOAP type; types with no override keep the field's own values.
      ''' </summary>
      Friend Shared Sub GetMetaDataFromField(fld As ZENMEFEN.TaskFactory.SalesForce.Service.Field, ByRef dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByRef [length] As Integer, ByRef [precision] As Integer, ByRef scale As Integer, ByRef codePage As Integer)

         [length] = fld.length
         [precision] = fld.precision
         [scale] = fld.scale
         codePage = 0

         Select Case fld.soapType
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.tnsID
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsdbase64Binary
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsdboolean
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsddouble
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8
               ' Doubles map to DT_R8, so precision and scale are reset to 0.
               [precision] = 0
               scale = 0
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsdint
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.tnsaddress
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT
               ' Address fields become DT_NTEXT with length 0, since a text stream carries no
               ' fixed length.
               [length] = 0
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsdstring
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
               ' A string under 4000 characters stays DT_WSTR with its own length, so 255 gives
               ' DT_WSTR of 255. A length of 4000 or more, such as 32000, switches to DT_NTEXT
               ' with length 0.
               If [length] < 4000 Then
                  [precision] = 0
                  scale = 0
               Else
                  dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT
                  [length] = 0
                  [precision] = 0
                  scale = 0
               End If
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsddate
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsddateTime
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsdtime
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.xsdanyType
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
            Case ZENMEFEN.TaskFactory.SalesForce.Service.soapType.urnaddress
               ' This SOAP type has no mapping, so the caller gets an exception instead of a
               ' column description.
               Throw New Exception("Unhandled soap type.")
            Case Else
               ' Any other SOAP type falls back to a 255-character DT_WSTR.
               dataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
               [length] = 255

         End Select
      End Sub

      ''' <summary>
      ''' Checks only that a service object exists, not that its session still works.
      ''' </summary>
      Public Function IsConnected() As Boolean
         Return _sforce IsNot Nothing
      End Function

      ''' <summary>
      ''' Probes the server with getUserInfo when a session id is stored, and any exception from the
      ''' probe counts as invalid. With a service but an empty session id, it returns True without a
      ''' network call.
      ''' </summary>
      Public Function IsSessionValid() As Boolean
         If _sforce Is Nothing Then Return False
         Try
            If Not String.IsNullOrEmpty(_sessionId) Then
               Dim myUserInfo As ZENMEFEN.TaskFactory.SalesForce.Service.GetUserInfoResult = _sforce.getUserInfo()
               Return True
            End If
         Catch
            Return False
         End Try
         Return True
      End Function

      Public Property Password() As String
         Get
            Return _password
         End Get
         Set(value As String)
            _password = value
         End Set
      End Property

      ''' <summary>
      ''' In seconds; read only when Connect creates a new service.
      ''' </summary>
      Public Property Timeout() As Integer
         Get
            Return _timeout
         End Get
         Set(value As Integer)
            _timeout = value
         End Set
      End Property

      ''' <summary>
      ''' Read by Connect before login to choose the login endpoint.
      ''' </summary>
      Public Property ServerURL() As String
         Get
            Return _serverURL
         End Get
         Set(value As String)
            _serverURL = value
         End Set
      End Property

      Public Property UserName() As String
         Get
            Return _username
         End Get
         Set(value As String)
            _username = value
         End Set
      End Property

      Public Property UseProxy() As Boolean
         Get
            Return _useProxy
         End Get
         Set(value As Boolean)
            _useProxy = value
         End Set
      End Property

      Public Property ProxyHost() As String
         Get
            Return _proxyHost
         End Get
         Set(value As String)
            _proxyHost = value
         End Set
      End Property

      Public Property ProxyUserName() As String
         Get
            Return _proxyUserName
         End Get
         Set(value As String)
            _proxyUserName = value
         End Set
      End Property

      Public Property ProxyDomain() As String
         Get
            Return _proxyDomain
         End Get
         Set(value As String)
            _proxyDomain = value
         End Set
      End Property

      Public Property ProxyPassword() As String
         Get
            Return _proxyPassword
         End Get
         Set(value As String)
            _proxyPassword = value
         End Set
      End Property

      Public Property ProxyPort() As Integer
         Get
            Return _proxyPort
         End Get
         Set(value As Integer)
            _proxyPort = value
         End Set
      End Property

      ''' <summary>
      ''' Copied to the service's ProxyAuthorizationScheme only when UseProxy is true.
      ''' </summary>
      Public Property ProxyAuthorizationScheme() As AuthorizationScheme
         Get
            Return _proxyAuthorizationScheme
         End Get
         Set(value As AuthorizationScheme)
            _proxyAuthorizationScheme = value
         End Set
      End Property
      ' Always start with a new session in the package and use the same session for all relationships.
      ' The default behavior should be to reuse sessions. 
      Public Property ReuseConnectionAcrossAllTasks() As Boolean
         Get
            Return _reuseConnectionAcrossAllTasks
         End Get
         Set(value As Boolean)
            _reuseConnectionAcrossAllTasks = value
         End Set
      End Property
   End Class
End Namespace
