''' <summary>
''' Gathers fixed strings and numbers that other code can share instead of repeating literals:
''' property-name keys, one error-description column name, and two integer codes. Because these are
''' Const members, each value is copied into the calling code at compile time, so an edit here
''' reaches other assemblies only once they are rebuilt.
''' </summary>
Public Class ExpressionBaseConstants

    Public Const PROPERTY_LEGACY_MODE As String = "LegacyMode"
    Public Const PROPERTY_FRIENDLY_EXPRESSION As String = "FriendlyExpression"
    Public Const PROPERTY_EXPRESSION As String = "Expression"
    Public Const PROPERTY_LASTERROR As String = "LastError"
    Public Const PROPERTY_EVAL_ORDER As String = "EvaluationOrder"
    Public Const PROPERTY_IS_DEFAULT_OUTPUT As String = "IsDefaultOutput"
    Public Const PROPERTY_IS_GROUPBY As String = "IsGroupBy"
    Public Const PROPERTY_IS_SORTED_INPUT As String = "IsSortedInput"
    Public Const PROPERTY_EXPRESSION_COLUMN As String = "ExpressionColumn"
    Public Const PROPERTY_TRUNCATE_OPTION As String = "TurncationOption"
    Public Const PROPERTY_ERROR_OPTION As String = "ErrorOption"
    Public Const ERROR_DESCRIPTION_COL_NAME As String = "ErrorDescription"
    Public Const PROPERTY_MAX_WARNINGS As String = "MaxWarnings"
    Public Const PROPERTY_MAX_ERRORS_TO_SKIP As String = "ErrorsToSkip"
    Public Const PROPERTY_VARIABLE_COLUMNS As String = "VariableColumns"
    Public Const PROPERTY_PROCESSING_FLAGS As String = "ProcessingFlags"
    Public Const PROPERTY_SEND_ROWS_TO_ALL_MATCHING_OUTPUTS As String = "SendRowsToAllMatchingOutputs"

    ''' <summary>
    ''' These two codes differ only by value (-1 and 0), so any code comparing against them depends
    ''' on the numbers staying distinct.
    ''' </summary>
    Public Const COL_ACTION_VAR As Integer = -1
    Public Const COL_ACTION_ADD As Integer = 0

End Class
