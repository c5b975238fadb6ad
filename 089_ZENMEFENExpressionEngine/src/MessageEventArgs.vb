''' <summary>
''' Event data for a message raised by the generated expression class (information, warning or
''' error), handed on by AsmGen.
''' </summary>
Public Class MessageEventArgs
    Inherits EventArgs

    Public Sub New(ByVal msg As String)
        Me.Message = msg
    End Sub

    Public Property Message As String
End Class
