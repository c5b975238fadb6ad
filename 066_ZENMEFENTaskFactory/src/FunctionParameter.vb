' Holds one parameter: HelpItem supplies the name and description, and the constructor stores
' type, default value and remarks unchanged. GetDescriptionHtml reads only name and description.
Imports ZENMEFEN.TaskFactory
    Friend Class FunctionParameter
        Inherits HelpItem

        Public ParameterType As String
        Public DefaultValue As String
        Public Remarks As String

        Public Sub New(ByVal name As String, ByVal description As String, ByVal parameterType As String, ByVal defaultValue As String, ByVal remarks As String)
            MyBase.New(name, description)
            Me.ParameterType = parameterType
            Me.DefaultValue = defaultValue
            Me.Remarks = remarks
        End Sub

    End Class
