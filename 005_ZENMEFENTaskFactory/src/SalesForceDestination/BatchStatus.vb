' Holds a state string and its message as two settable, unvalidated properties.
Namespace SalesForceDestination
Public Class BatchStatus
    Public Property State() As String
    Public Property StateMessage() As String


End Class
End Namespace
