Imports ZENMEFEN.TaskFactory
Namespace Global.A
    ''' <summary>
    ''' Help entry for one expression function; Children and RelatedFunctions hold further entries.
    ''' </summary>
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
            Dim text5 As String = String.Empty
            ' Without a parameter list the result is empty, even when a description or examples
            ' exist.
            If (Me.Parameters Is Nothing) Then
                text5 = String.Empty
            Else
                Dim text As String = ""
                If (Not Me.Parameters Is Nothing) Then
                    Dim parameter As FunctionParameter
                    For Each parameter In Me.Parameters
                        ' One tab-indented line per parameter, e.g. a tab, then "<b>x</b>: count"
                        ' and CRLF.
                        text = (text & vbTab & "<b>" & parameter.Name & "</b>: " & parameter.Description & ControlChars.CrLf)
                    Next
                End If
                Dim text2 = String.Empty
                If Not Me.Examples Is Nothing Then
                    Dim example As HelpItem
                    For Each example In Me.Examples
                        text2 = (text2 & example.Description & ControlChars.CrLf)
                    Next
                End If
                ' Sections keep this order; a missing example list still prints its heading.
                text5 = String.Format("<b>Description:</b>{0}" & "<b>Parameters:</b>{1}" & "<b>Return Value:</b>{2}" & "<b>Examples:</b> {3}", Me.Description & ControlChars.CrLf & ControlChars.CrLf, text & ControlChars.CrLf & ControlChars.CrLf, Me.ReturnValue & ControlChars.CrLf & ControlChars.CrLf, text2 & vbCr)
            End If
            Return text5
        End Function


    End Class
End Namespace
