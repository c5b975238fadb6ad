''' <summary>
''' Signals a column whose data type the component cannot handle (thrown by SharedMethods when a
''' managed type has no pipeline buffer counterpart).
''' </summary>
Public Class UnexpectedColumnTypeException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
