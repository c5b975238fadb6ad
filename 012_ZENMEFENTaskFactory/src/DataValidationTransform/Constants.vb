' Gathers the fixed strings the data validation transform relies on: the assembly-qualified type
' name used to locate its UI, the icon resource name, and the keys under which component-level and
' per-column settings are stored and read back.
Namespace DataValidationTransform
Public Class Constants
    ''' <summary>
    ''' The string to specify the type of the UI
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.DataValidationTransform.UI.DataValidationUI,ZENMEFEN.TaskFactory110.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    ''' <summary>
    ''' The file used for the icon representation
    ''' </summary>
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.DataValidation.ico"

    ''' <summary>
    ''' Name of the COLUMN_MAPPINGS property.
    ''' </summary>
    Public Const PROPERTY_COLUMN_MAPPINGS As String = "COLUMN_MAPPINGS"
    ''' <summary>
    ''' Keys for five expression option switches, whose names parallel members of RegexOptions.
    ''' </summary>
    Public Const PROPERTY_EXPRESSION_IGNORECASE As String = "EXPRESSION_IGNORE_CASE"
    Public Const PROPERTY_EXPRESSION_IGNOREWHITESPACE As String = "EXPRESSION_IGNORE_WHITESPACE"
    Public Const PROPERTY_EXPRESSION_MULTILINE As String = "EXPRESSION_MULTILINE"
    Public Const PROPERTY_EXPRESSION_SINGLELINE As String = "EXPRESSION_SINGLELINE"
    Public Const PROPERTY_EXPRESSION_CULTURE_INVARIANT As String = "EXPRESSION_CULTURE_INVARIANT"

    ''' <summary>
    ''' Per-column property names, written in mixed case unlike the upper-case component keys above.
    ''' </summary>
    Public Const PROPERTY_COLUMN_REGEX As String = "RegEx"
    Public Const PROPERTY_COLUMN_REGEXNAME As String = "RegExName"
    Public Const PROPERTY_COLUMN_REGEXID As String = "RegExID"
    Public Const PROPERTY_COLUMN_OUTPUTID As String = "ValidatorColumnOutputID"
    Public Const PROPERTY_COLUMN_INPUTCOLUMNLINEAGEID As String = "InputColumnLineageID"

    ''' <summary>
    ''' Key under which the custom expressions setting is stored.
    ''' </summary>
    Public Const PROPERTY_CUSTOM_EXPRESSIONS As String = "CustomExpressions"
End Class
End Namespace
