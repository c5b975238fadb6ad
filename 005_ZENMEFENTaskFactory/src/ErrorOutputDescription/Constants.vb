' Gathers the fixed strings of the error output description code in one place: the UI type name,
' the EOD_ column names and the custom property names.
Namespace ErrorOutputDescription
    Public Class Constants
        #Region " Constats "
        Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.ErrorOutputDescription.UI.ErrorOutputDescriptionUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

		''' <summary>
		''' These names are matched as literal strings. Being Const, they are compiled into every
		''' referencing assembly, so a change needs the dependents rebuilt.
		''' </summary>
		Public Const EodErrorCode As String = "EOD_ErrorCode"
        Public Const EodErrorColumn As String = "EOD_ErrorColumn"
        Public Const EodErrorDescription As String = "EOD_ErrorDescription"
        Public Const EodComponentName As String = "EOD_ComponentName"
        Public Const EodColumnName As String = "EOD_ColumnName"
        Public Const EodColumnType As String = "EOD_ColumnType"
        Public Const EodColumnLength As String = "EOD_ColumnLengh"

        ''' <summary>
        ''' Custom property names, so lookups by these strings must match exactly, including spaces
        ''' and case.
        ''' </summary>
        Public Const PropLineageId As String = "Input Lineage ID"
        Public Const PropOutputLineageId As String = "Output Lineage ID"
        Public Const PropVirtualColumns As String = "Virtual Input Columns"

        Public Const PropShowWarning As String = "Show warning"

		''' <summary>
		''' Property names for the switches, one per column name in the EOD_ group above.
		''' </summary>
		Public Const PropErrorCode As String = "Add Error Code"
        Public Const PropErrorColumn As String = "Add Error Column"
        Public Const PropErrorDescription As String = "Add Error Description"
        Public Const PropComponentName As String = "Add Component Name"

        Public Const PropColumnName As String = "Add Column Name"
        Public Const PropColumnType As String = "Add Column Type"
        Public Const PropColumnLength As String = "Add Column Length"
        #End Region
    End Class
End Namespace
