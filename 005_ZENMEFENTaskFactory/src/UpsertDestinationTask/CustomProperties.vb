' Fixes the names under which the upsert destination stores its settings, so every piece of code
' that reads or writes a setting uses the same key text. The names cover the destination
' connection and table, column mappings, identity insert and transaction switches, row count
' variables, timeout, update and upsert methods, the row flag column with its per-action values,
' null key handling, temp table and merge options, and before and after scripts. The class has
' only a private constructor, so code outside it cannot create an instance.
Namespace UpsertDestinationTask

    ''' <summary>
    ''' The CustomProperties class contains constants used for property names of
    ''' properties added to the DtsProperties collection in Task.New.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class CustomProperties
        ' Public properties keep the values so they can be read and 
        ' written outside the DtsTask extended class.
        Public Const PropertyDestinationConnectionManager As String = "DESTINATION_CONNECTION_MANAGER"
        ''' <summary>
        ''' The key is the string value, not the constant's name. Changing any text here changes the
        ''' key a setting is found under, so values stored under the old text would no longer match.
        ''' </summary>
        Public Const PropertyDestinationTableName As String = "DESTINATION_TABLE_NAME"
        Public Const PropertyColumnMappings As String = "COLUMN_MAPPINGS"
        ''' <summary>
        ''' These keys use mixed case, unlike the upper-case underscore style around them; lookups
        ''' need the exact text.
        ''' </summary>
        Public Const PropertyConnectionName As String = "DestinationConnection"
        Public Const PropertyEnableIdentityInsert As String = "ENABLE_IDENTITY_INSERT"
        Public Const PropertyTurnOffInternalTransaction As String = "TURN_OFF_INTERNAL_TRANSACTION"
        Public Const PropertyInsertRowsCount As String = "INSERT_ROWS_COUNT_VARIABLE"
        Public Const PropertyUpdateRowsCount As String = "UPDATE_ROWS_COUNT_VARIABLE"
        Public Const PropertyCommandTimeout As String = "COMMAND_TIMEOUT"
        Public Const PropertyUpdatemethod As String = "UPDATE_METHOD"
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

        ''' <summary>
        ''' These names contain spaces, and a lookup must match them exactly, spaces included.
        ''' </summary>
        Public Const PropertyUseCustomTempTable As String = "Use Custom Temp Table"
        Public Const PropertyCustomTempTableDefinition As String = "Custom Temp Table Definition"
        Public Const PropertyUseMergeStatement As String = "Use Merge Statement"

        ''' <summary>
        ''' The two Fail names pair with the two script names and decide whether an exception from
        ''' the matching script fails the component.
        ''' </summary>
        Public Const BeforeScript As String = "Before Script"
        Public Const AfterScript As String = "After Script"
        Public Const FailBeforeScript As String = "Fail Component If Before Script Throws Exception"
        Public Const FailAfterScript As String = "Fail Component If After Script Throws Exception"

        Private Sub New()

        End Sub


    End Class
End Namespace
