' Declares an empty class whose only member is a parameterless constructor.
Namespace DataCleansingTransform
    Public Class CustomProperties

        Public Sub New()


        End Sub


    End Class
End Namespace
