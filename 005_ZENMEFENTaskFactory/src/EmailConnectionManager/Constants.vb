' Holds string constants for the email connection manager: the labels of the filter operators and
' the assembly-qualified type name of its UI class.
Namespace EmailConnectionManager
Public NotInheritable Class Constants

#Region "constants"

    Public Const FilterGreaterThan As String = "Greater Than"
    Public Const FilterLessThan As String = "Less Than"
    Public Const FilterEquals As String = "Equals"
    Public Const FilterContains As String = "Contains"
    Public Const FilterStartsWith As String = "Starts With"
    Public Const FilterEndsWith As String = "Ends With"
    Public Const FilterAfter As String = "After"
    Public Const FilterBefore As String = "Before"

#End Region

#Region "property file description"

    ''' <summary>
    ''' Because this is a full assembly-qualified name, it resolves only while the UI assembly's
    ''' name, version, culture and public key token all match these values.
    ''' </summary>
    Public Const PropertyFileUiDescription As String = "ZENMEFEN.TaskFactory.EmailConnectionManager.UI.EmailConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

#End Region

    ' Prevent initialization of this static class
    Private Sub New()
    End Sub

End Class
End Namespace
