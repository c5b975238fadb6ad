' Exception for the XML destination that carries only a message text.
Namespace XMLDestination

    Public Class XmlDestinationException
        Inherits Exception

        Public Sub New(ByVal txt As String)
            MyBase.New(txt)
        End Sub

    End Class
End Namespace
