' Holds constants and delegate types shared across the expression engine: names of extension
' functions in expressions, text markers for null and blank test results, namespace names,
' row-skip and abort prefixes with their error codes, and the identifier type IDs.
Imports System

Public Module GlobalDeclare

#Region "Constants"

    '///////////////////////////////////////////////////////////////////////////////////
    'CONSTANT
    Public Const TF_Function_LOOKUPDATA As String = "LOOKUPDATA"
    Public Const TF_Function_LOOKUPDATABYCOLUMN As String = "LOOKUPDATABYCOLUMN"

    Public Const TF_Function_SAVEREPOVALUE As String = "SAVEREPOVALUE"
    Public Const TF_Function_LOADREPOVALUE As String = "LOADREPOVALUE"

    Public Const TF_Function_QUERYVALUE As String = "QUERYVALUE"
    Public Const TF_Function_EXECUTESQL As String = "EXECUTESQL"

    Public Const TEST_RETURN_FOR_NULL As String = "<NULL>"
    Public Const TEST_RETURN_FOR_BLANK As String = "<BLANK>"

    Public Const USER_NAMESPACE As String = "User"
    Public Const TASK_NAMESPACE As String = "TSK"
    Public Const SKIP_ROW_MSG_PREFIX As String = "$$--SKIP-ROW--$$" 'Informatica uses this value to instruct SSIS Component to skip the row.
    Public Const ABORT_DFT_MSG_PREFIX As String = "$$--ABORT-DFT--$$" 'Informatica uses this value to abort the entire dataload process.
    Public Const ERRCODE_SKIP_ROW As Integer = 999000
    Public Const ERRCODE_ABORT_DFT As Integer = 999001
    Public Const PLACEHOLDER_AGGR_FUN_INDEX As String = "___aggrfun___"

    ''' <summary>
    ''' Column positions count up from this zero start, while each non-column kind below gets its
    ''' own negative ID, so any ID of zero or more is free to mean a column index.
    ''' </summary>
    Public Const IDENTIFIER_TYPE_ID_COLUMN_IDX_STARTPOINT As Integer = 0
    Public Const IDENTIFIER_TYPE_ID_VARIABLE As Integer = -1
    Public Const IDENTIFIER_TYPE_ID_VARCOLUMN As Integer = -2
    Public Const IDENTIFIER_TYPE_ID_CONNECTION As Integer = -3
    Public Const IDENTIFIER_TYPE_ID_VARIABLE_AS_STRING As Integer = -4
    Public Const IDENTIFIER_TYPE_ID_VARCOLUMN_BYREF As Integer = -5

#End Region 'Constants

#Region "Delegates for Some Extension Function in Expression"

    Public Delegate Function ExpressionMethodSignatureNoArgs() As Object
    ''' <summary>
    ''' ByRef lets the invoked method replace the variable table or the buffer array itself, not
    ''' only change their contents.
    ''' </summary>
    Public Delegate Function ExpressionTestMethodSignature(ByRef arrVars As System.Collections.Hashtable, ByRef buffer() As Object, ByVal rowChanged As Boolean) As Object

#End Region 'Delegates for Some Extension Function in Expression

End Module
