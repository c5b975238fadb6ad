Imports System.IO
Imports Org.BouncyCastle.Bcpg.OpenPgp

''' <summary>
''' Reads the literal data of a signed message and feeds every byte read to the one-pass
''' signature. When the data ends, the signature packet that follows it is read from the object
''' factory and checked; a signature that does not match throws.
''' </summary>
Friend Class SignatureVerifyStream
    Inherits Stream

    Private ReadOnly _inner As Stream
    Private ReadOnly _factory As PgpObjectFactory
    Private ReadOnly _signature As PgpOnePassSignature
    Private _verified As Boolean

    Public Sub New(ByVal inner As Stream, ByVal factory As PgpObjectFactory, ByVal signature As PgpOnePassSignature)
        _inner = inner
        _factory = factory
        _signature = signature
    End Sub

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        Dim n As Integer = _inner.Read(buffer, offset, count)
        If n > 0 Then
            If _signature IsNot Nothing Then _signature.Update(buffer, offset, n)
        ElseIf Not _verified Then
            _verified = True
            Verify()
        End If
        Return n
    End Function

    Private Sub Verify()
        If _signature Is Nothing Then
            Return
        End If
        Dim signatureList As PgpSignatureList = TryCast(_factory.NextPgpObject(), PgpSignatureList)
        If signatureList Is Nothing OrElse signatureList.Count = 0 Then
            Throw New PgpException("The message holds no signature to verify.")
        End If
        If Not _signature.Verify(signatureList(0)) Then
            Throw New PgpException("Signature verification failed.")
        End If
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Long)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Sub Flush()
    End Sub

    Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>
''' Makes a stream that cannot seek seekable by reading it whole into memory.
''' </summary>
Friend Class SeekableInputStream
    Inherits MemoryStream

    Public Sub New(ByVal input As Stream)
        MyBase.New()
        input.CopyTo(Me)
        input.Dispose()
        Position = 0
    End Sub
End Class
