' Adds no members to Exception; its distinct type lets callers catch it apart from other
' exceptions. It supplies the usual message, inner-exception and serialization constructors.
Namespace EmailConnectionManager

    <Serializable()>
    Public Class RetrieveEmailFailedException

        Inherits Exception

        Public Sub New()

        End Sub


        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub


        Public Sub New(message As String)
            MyBase.New(message)
        End Sub


        ''' <summary>
        ''' Rebuilds the exception from serialized data, matching the Serializable attribute above.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
