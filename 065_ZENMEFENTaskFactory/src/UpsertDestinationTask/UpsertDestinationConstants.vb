' Groups the fixed strings for the upsert destination: one class holds custom property names, and
' the other holds the icon resource name and the designer UI type name. Both classes are
' NotInheritable with private constructors, so they are used only through their Shared constants.
' Const values are copied into calling code at compile time, so a changed value reaches only code
' that is recompiled against it.
Namespace UpsertDestinationTask
''' <summary>
'''   CONSTANTS - VALUES CANNOT BE CHANGED ONCE IN PRODUCTION
''' </summary>
Public NotInheritable Class CustomProperties
    ''' <summary>
    ''' Names mix upper snake case, Pascal case and spaced phrases, so lookups must match each
    ''' string exactly.
    ''' </summary>
    Public Const PropertyDestinationConnectionManager As String = "DESTINATION_CONNECTION_MANAGER"
    Public Const PropertyDestinationTableName As String = "DESTINATION_TABLE_NAME"
    Public Const PropertyColumnMappings As String = "COLUMN_MAPPINGS"
    Public Const PropertyConnectionName As String = "DestinationConnection"
    Public Const PropertyEnableIdentityInsert As String = "ENABLE_IDENTITY_INSERT"
    Public Const PropertyTurnOffInternalTransaction As String = "TURN_OFF_INTERNAL_TRANSACTION"
    Public Const PropertyInsertRowsCount As String = "INSERT_ROWS_COUNT_VARIABLE"
    Public Const PropertyUpdateRowsCount As String = "UPDATE_ROWS_COUNT_VARIABLE"
    Public Const PropertyCommandTimeout As String = "COMMAND_TIMEOUT"
    Public Const PropertyUpdatemethod As String = "UPDATE_METHOD"

    ''' <summary>
    ''' The row flag group pairs one column property with separate properties for the insert,
    ''' update, delete and reject values.
    ''' </summary>
    Public Const PropertyRowFlagColumn As String = "ROW_FLAG_COLUMN"
    Public Const PropertyIsRowFlagColumn As String = "IsRowFlagColumn"
    Public Const PropertyRowFlagColumnInsertValue As String = "ROW_FLAG_COLUMN_INSERT_VALUE"
    Public Const PropertyRowFlagColumnUpdateValue As String = "ROW_FLAG_COLUMN_UPDATE_VALUE"
    Public Const PropertyRowFlagColumnDeleteValue As String = "ROW_FLAG_COLUMN_DELETE_VALUE"
    Public Const PropertyRowFlagColumnRejectValue As String = "ROW_FLAG_COLUMN_REJECT_VALUE"

    Public Const PropertyUpsertMethod As String = "UPSERT_METHOD"
    Public Const PropertyAccessMode As String = "AccessMode"
    Public Const PropertyOpenRowsetVariable As String = "OpenRowsetVariable"
    Public Const PropertyActionUpdate As String = "ACTION_UPDATE"
    Public Const PropertyActionInsert As String = "ACTION_INSERT"

    Public Const PropertyColumnMappingsUpdatemethod As String = "COLUMN_MAPPINGS_UPDATE_METHOD"
    Public Const PropertyPostUpdateColumn As String = "POST_UPDATE_COLUMN"
    Public Const PropertyAllowNullKeys As String = "ALLOW_NULL_KEYS"

    Public Const PropertyUseCustomTempTable As String = "Use Custom Temp Table"
    Public Const PropertyCustomTempTableDefinition As String = "Custom Temp Table Definition"

    Public Const PropertyUseMergeStatement As String = "Use Merge Statement"

    ''' <summary>
    ''' Script settings come in pairs: each script text property has a matching property that
    ''' decides whether an exception in that script fails the component.
    ''' </summary>
    Public Const BeforeScript As String = "Before Script"
    Public Const AfterScript As String = "After Script"
    Public Const FailBeforeScript As String = "Fail Component If Before Script Throws Exception"
    Public Const FailAfterScript As String = "Fail Component If After Script Throws Exception"

    Public Const TableHint As String = "Table Hint"
    Public Const TransactionIsolationLevel As String = "Transaction Isolation Level"

    ''' <summary>
    ''' Private constructor to prevent instances.
    ''' </summary>
    Private Sub New()
    End Sub
End Class

Public NotInheritable Class Constants
    Public Const IconFile As String = "ZENMEFEN.TaskFactory.Upsert.ico"

    ''' <summary>
    ''' This is an assembly-qualified type name: the type, then the assembly with its version,
    ''' culture and public key token, so the strong-named assembly must match all of these to
    ''' resolve.
    ''' </summary>
    Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.UpsertDestinationTask.UI.UpsertDestinationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    ''' <summary>
    ''' Private constructor to prevent instances.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
End Namespace
