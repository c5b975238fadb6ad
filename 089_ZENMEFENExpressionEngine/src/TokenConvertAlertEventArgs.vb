''' <summary>
''' Carries a conversion warning with its message, a suggested fix and a help link.
''' </summary>
Public Class TokenConvertAlertEventArgs
    Inherits EventArgs

    Public ErrorMessage As String
    Public ProposedSolution As String
    Public HelpLink As String

    ''' <summary>
    ''' The arguments come in the order error, link, solution, which differs from the order of the
    ''' fields.
    ''' </summary>
    Public Sub New(ByVal err As String, ByVal helpurl As String, ByVal solution As String)
        Me.ErrorMessage = err
        Me.HelpLink = helpurl
        Me.ProposedSolution = solution
    End Sub

End Class
