''' <summary>
''' Exception carrying only a message, built through its single one-argument constructor.
''' </summary>
Public Class SftpConnectionException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
