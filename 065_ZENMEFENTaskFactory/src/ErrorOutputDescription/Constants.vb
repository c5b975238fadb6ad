' Defines shared string constants for the error output description code: an assembly-qualified
' name for a UI type, column names with an EOD_ prefix for execution, and readable property names
' for description. None of these values are computed, so any lookup that uses them matches only
' the exact literals.
Namespace ErrorOutputDescription

    Public Class Constants

        ''' <summary>
        ''' Follows the .NET assembly-qualified format of type name, then assembly, version, culture
        ''' and public key token.
        ''' </summary>
        Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.ErrorOutputDescription.UI.ErrorOutputDescriptionUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

        ' For Execution
        Public Const EodErrorCode As String = "EOD_ErrorCode"
        Public Const EodErrorColumn As String = "EOD_ErrorColumn"
        Public Const EodErrorDescription As String = "EOD_ErrorDescription"
        Public Const EodComponentName As String = "EOD_ComponentName"
        Public Const EodColumnName As String = "EOD_ColumnName"
        Public Const EodColumnType As String = "EOD_ColumnType"
        Public Const EodColumnLength As String = "EOD_ColumnLengh"

        ' For Description
        Public Const PropLineageId As String = "Input Lineage ID"
        Public Const PropOutputLineageId As String = "Output Lineage ID"
        Public Const PropVirtualColumns As String = "Virtual Input Columns"
        Public Const PropShowWarning As String = "Show warning"
        ''' <summary>
        ''' From here down, each Add entry pairs by name with one EOD_ execution constant above,
        ''' seven in each group.
        ''' </summary>
        Public Const PropErrorCode As String = "Add Error Code"
        Public Const PropErrorColumn As String = "Add Error Column"
        Public Const PropErrorDescription As String = "Add Error Description"
        Public Const PropComponentName As String = "Add Component Name"
        Public Const PropColumnName As String = "Add Column Name"
        Public Const PropColumnType As String = "Add Column Type"
        Public Const PropColumnLength As String = "Add Column Length"

    End Class

End Namespace
