' Exception that carries only a message text, with no inner exception.
Namespace XMLDestination
Public Class XmlDestinationException : Inherits Exception
    Public Sub New(txt As String)
        MyBase.New(txt)
    End Sub

End Class
End Namespace
