' Gathers the fixed strings the data validation transform shares: the name of its editor type, its
' icon resource, and the keys of properties kept at component, input column and output column
' level.
Namespace DataValidationTransform
    Public Class Constants

        ''' <summary>
        ''' Assembly-qualified form: the type name, then the assembly name, version, culture and
        ''' public key token, which must all match for the type to resolve.
        ''' </summary>
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.DataValidationTransform.UI.DataValidationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.DataValidation.ico"

        'Component level properties
        Public Const PROPERTY_COLUMN_MAPPINGS As String = "COLUMN_MAPPINGS"
        ''' <summary>
        ''' Constant names and key text differ in spelling, such as IGNORECASE against IGNORE_CASE,
        ''' so use the constant rather than retyping the key.
        ''' </summary>
        Public Const PROPERTY_EXPRESSION_IGNORECASE As String = "EXPRESSION_IGNORE_CASE"
        Public Const PROPERTY_EXPRESSION_IGNOREWHITESPACE As String = "EXPRESSION_IGNORE_WHITESPACE"
        Public Const PROPERTY_EXPRESSION_MULTILINE As String = "EXPRESSION_MULTILINE"
        Public Const PROPERTY_EXPRESSION_SINGLELINE As String = "EXPRESSION_SINGLELINE"
        Public Const PROPERTY_EXPRESSION_CULTURE_INVARIANT As String = "EXPRESSION_CULTURE_INVARIANT"

        'Input Column level properties
        Public Const PROPERTY_COLUMN_REGEX As String = "RegEx"
        Public Const PROPERTY_COLUMN_REGEXNAME As String = "RegExName"
        Public Const PROPERTY_COLUMN_REGEXID As String = "RegExID"

        'Output Column level properties

        Public Const PROPERTY_COLUMN_OUTPUTID As String = "ValidatorColumnOutputID"


        Public Const PROPERTY_COLUMN_INPUTCOLUMNLINEAGEID As String = "InputColumnLineageID"

        Public Const PROPERTY_CUSTOM_EXPRESSIONS As String = "CustomExpressions"


    End Class
End Namespace
