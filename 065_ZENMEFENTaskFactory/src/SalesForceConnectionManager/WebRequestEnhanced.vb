Imports System.IO
Imports System.Net

Namespace SalesForceConnectionManager

    ''' <summary>
    ''' Wraps the request the SOAP client builds: an HTTP request keeps its connection alive, skips
    ''' the 100-continue round trip and takes gzip or deflate responses. Everything else is
    ''' passed to the wrapped request.
    ''' </summary>
    Public Class WebRequestEnhanced
        Inherits WebRequest

        Private ReadOnly _inner As WebRequest

        Public Sub New(ByVal inner As WebRequest)
            _inner = inner
            Dim http As HttpWebRequest = TryCast(inner, HttpWebRequest)
            If http IsNot Nothing Then
                http.KeepAlive = True
                http.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
                http.ServicePoint.Expect100Continue = False
            End If
        End Sub

        Public Overrides Property Method As String
            Get
                Return _inner.Method
            End Get
            Set(value As String)
                _inner.Method = value
            End Set
        End Property

        Public Overrides ReadOnly Property RequestUri As Uri
            Get
                Return _inner.RequestUri
            End Get
        End Property

        Public Overrides Property Headers As WebHeaderCollection
            Get
                Return _inner.Headers
            End Get
            Set(value As WebHeaderCollection)
                _inner.Headers = value
            End Set
        End Property

        Public Overrides Property ContentType As String
            Get
                Return _inner.ContentType
            End Get
            Set(value As String)
                _inner.ContentType = value
            End Set
        End Property

        Public Overrides Property ContentLength As Long
            Get
                Return _inner.ContentLength
            End Get
            Set(value As Long)
                _inner.ContentLength = value
            End Set
        End Property

        Public Overrides Property Credentials As ICredentials
            Get
                Return _inner.Credentials
            End Get
            Set(value As ICredentials)
                _inner.Credentials = value
            End Set
        End Property

        Public Overrides Property UseDefaultCredentials As Boolean
            Get
                Return _inner.UseDefaultCredentials
            End Get
            Set(value As Boolean)
                _inner.UseDefaultCredentials = value
            End Set
        End Property

        Public Overrides Property PreAuthenticate As Boolean
            Get
                Return _inner.PreAuthenticate
            End Get
            Set(value As Boolean)
                _inner.PreAuthenticate = value
            End Set
        End Property

        Public Overrides Property Proxy As IWebProxy
            Get
                Return _inner.Proxy
            End Get
            Set(value As IWebProxy)
                _inner.Proxy = value
            End Set
        End Property

        Public Overrides Property Timeout As Integer
            Get
                Return _inner.Timeout
            End Get
            Set(value As Integer)
                _inner.Timeout = value
            End Set
        End Property

        Public Overrides Property ConnectionGroupName As String
            Get
                Return _inner.ConnectionGroupName
            End Get
            Set(value As String)
                _inner.ConnectionGroupName = value
            End Set
        End Property

        Public Overrides Function GetRequestStream() As Stream
            Return _inner.GetRequestStream()
        End Function

        Public Overrides Function GetResponse() As WebResponse
            Return _inner.GetResponse()
        End Function

        Public Overrides Function BeginGetRequestStream(callback As AsyncCallback, state As Object) As IAsyncResult
            Return _inner.BeginGetRequestStream(callback, state)
        End Function

        Public Overrides Function EndGetRequestStream(asyncResult As IAsyncResult) As Stream
            Return _inner.EndGetRequestStream(asyncResult)
        End Function

        Public Overrides Function BeginGetResponse(callback As AsyncCallback, state As Object) As IAsyncResult
            Return _inner.BeginGetResponse(callback, state)
        End Function

        Public Overrides Function EndGetResponse(asyncResult As IAsyncResult) As WebResponse
            Return _inner.EndGetResponse(asyncResult)
        End Function

        Public Overrides Sub Abort()
            _inner.Abort()
        End Sub
    End Class

End Namespace
