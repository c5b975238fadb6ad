Namespace UpsertDestinationTask
''' <summary>
''' Custom Exception designed to halt execution should we encounter 
''' an error that should cease transfer of additional records.
''' </summary>
<Serializable()> _
Public Class UpsertDestinationExecutionFailedException
    Inherits Exception

#Region "Constructors"
    ''' <summary>
    ''' With no message passed, the base Exception supplies its own default text.
    ''' </summary>
    Public Sub New()
    End Sub   '    New()

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Needed together with the Serializable attribute so the exception can be rebuilt when it is
    ''' deserialized. Without it, deserialization fails.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region   '  Constructors

End Class   '   UpsertDestinationExecutionFailedException
End Namespace
