''' <summary>
''' Empty form class with no members or behaviour of its own.
''' </summary>
Public Class PasswordForm
End Class
