Namespace EmailConnectionManager

    ''' <summary>
    ''' Holds the filter operator names and the designer UI type name; the private constructor keeps
    ''' the class from being instantiated.
    ''' </summary>
    Public NotInheritable Class Constants

#Region "Variable definitions"

        ''' <summary>
        ''' A type of filter, which searches for emails greater than the specified filter value.
        ''' </summary>
        Public Const FilterGreaterThan As String = "Greater Than"

        ''' <summary>
        ''' A type of filter, which searches for emails less than the specified filter value.
        ''' </summary>
        Public Const FilterLessThan As String = "Less Than"

        ''' <summary>
        ''' A type of filter, which searches for emails equal to the specified filter value.
        ''' </summary>
        Public Const FilterEquals As String = "Equals"

        ''' <summary>
        ''' A type of filter, which searches for emails containing the specified filter value in any position.
        ''' </summary>
        Public Const FilterContains As String = "Contains"

        ''' <summary>
        ''' A type of filter, which searches for emails starting with the specified filter value.
        ''' </summary>
        Public Const FilterStartsWith As String = "Starts With"

        ''' <summary>
        ''' A type of filter, which searches for emails ending with the specified filter value.
        ''' </summary>
        Public Const FilterEndsWith As String = "Ends With"

        ''' <summary>
        ''' A type of filter, which searches for emails after the specified filter value.
        ''' </summary>
        Public Const FilterAfter As String = "After"

        ''' <summary>
        ''' A type of filter, which searches for emails before the specified filter value.
        ''' </summary>
        Public Const FilterBefore As String = "Before"

        ''' <summary>
        ''' An assembly-qualified type name used as UITypeName on the connection manager. It must
        ''' match the UI assembly's name, version and key exactly, or the designer cannot load the
        ''' editor.
        ''' </summary>
        Public Const PropertyFileUiDescription As String = "ZENMEFEN.TaskFactory.EmailConnectionManager.UI.EmailConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

#End Region

        Private Sub New()

        End Sub

    End Class

End Namespace
