''' <summary>
''' Carries a message only, with no inner exception or extra data.
''' </summary>
Public Class SftpConnectionException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message) ' Call the base class constructor.
    End Sub
End Class
