' Name and description pair shared by definitions, parameters, categories and examples. The
' parameterless constructor leaves both fields Nothing.
Imports ZENMEFEN.TaskFactory
    Friend Class HelpItem

        Public Name As String
        Public Description As String

        Public Sub New(ByVal name As String, ByVal description As String)
            Me.Name = name
            Me.Description = description
        End Sub

        Public Sub New()
        End Sub
    End Class
