' Exception type carrying a message and an optional inner cause, marked Serializable so it can
' cross serialization boundaries.
Namespace UpsertDestinationTask
<Serializable()>
Public Class UpsertDestinationExecutionFailedException : Inherits Exception
    Public Sub New()
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    ''' <summary>
    ''' Restores the instance from serialized data, as Serializable exceptions require.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, _
        context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
