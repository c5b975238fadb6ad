''' <summary>
''' Exception type for a remote operation that failed. The constructors pass their arguments to
''' Exception, and the Serializable attribute lets instances cross serialization boundaries.
''' </summary>
<Serializable()>
Public Class SftpActionFailedException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Serialization constructor, needed so the exception can be rebuilt after it is serialized.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
