' Describes a function for help display, extending the name and description from HelpItem with
' syntax, return value, parameters, category, examples and links to other definitions.
' GetDescriptionHtml reads Description, Parameters, ReturnValue and Examples to build one
' bold-labelled text block.
Imports ZENMEFEN.TaskFactory
    Friend Class FunctionDefinition
        Inherits HelpItem

        Public Syntax As String
        Public ReturnValue As String
        Public Parameters As List(Of FunctionParameter)
        Public Category As HelpItem
        Public Examples As List(Of HelpItem)

        Public Children As List(Of FunctionDefinition)
        Public RelatedFunctions As List(Of FunctionDefinition)

        Public Sub New(ByVal name As String, ByVal description As String)
            MyBase.New(name, description)
        End Sub

        Public Sub New()
        End Sub

        Public Function GetDescriptionHtml() As String
            Dim descriptionHtml As String = String.Empty
            ' With no parameter list, the result is empty even when Description, ReturnValue or
            ' Examples are set. An empty but non-null list still renders every section.
            If (Me.Parameters Is Nothing) Then
                descriptionHtml = String.Empty
            Else
                Dim parametersText As String = ""
                If (Not Me.Parameters Is Nothing) Then
                    Dim parameter As FunctionParameter
                    For Each parameter In Me.Parameters
                        ' Each parameter becomes one tab-indented line. For example, a parameter
                        ' named x described as "count" gives Tab "<b>x</b>: count" CrLf.
                        parametersText = (parametersText & vbTab & "<b>" & parameter.Name & "</b>: " & parameter.Description & ControlChars.CrLf)
                    Next
                End If
                Dim examplesText = String.Empty
                If Not Me.Examples Is Nothing Then
                    Dim example As HelpItem
                    For Each example In Me.Examples
                        ' Only each example's Description is shown; its Name is not used.
                        examplesText = (examplesText & example.Description & ControlChars.CrLf)
                    Next
                End If
                ' The sections appear in a fixed order. Each is followed by two CrLf pairs except
                ' Examples, which ends with a single carriage return. Line breaks are control
                ' characters, not HTML tags.
                descriptionHtml = String.Format("<b>Description:</b>{0}" & "<b>Parameters:</b>{1}" & "<b>Return Value:</b>{2}" & "<b>Examples:</b> {3}", Me.Description & ControlChars.CrLf & ControlChars.CrLf, parametersText & ControlChars.CrLf & ControlChars.CrLf, Me.ReturnValue & ControlChars.CrLf & ControlChars.CrLf, examplesText & vbCr)
            End If
            Return descriptionHtml
        End Function


    End Class
