/*
 * Defines string constants for the Oracle upsert destination: an embedded icon resource path, keys
 * for its settings, labels for the before and after script and index rebuild options, and an
 * assembly-qualified UI type name.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    /// <summary>
    /// Every member is a const, so C# copies each value into any assembly that uses it at compile
    /// time, and changing a value means rebuilding those callers too.
    /// </summary>
    public class Constants
    {
        #region Constants
        
        /// <summary>
        /// Written in the dotted form of an embedded resource name, with the folder name as part of
        /// the path.
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.OracleDestination.ico";
        /// <summary>
        /// The stored text is 'BulkCopyBatchSize', not the constant's own name, so anything
        /// matching on the key sees that text.
        /// </summary>
        public const string PropertyBatchSize = "BulkCopyBatchSize";
        public const string PropertyDestinationConnectionManager = "DestinationConnectionManager";
        public const string PropertyDestinationTableName = "DestinationTableName";
        /// <summary>
        /// The value 'OracleConnection' differs from the constant's name, and it is a separate key
        /// from 'DestinationConnectionManager' above.
        /// </summary>
        public const string PropertyConnectionName = "OracleConnection";
        /// <summary>
        /// The stored key reads 'EnabledIdentityInsert', with a 'd' that the constant's name lacks.
        /// </summary>
        public const string PropertyEnableIdentityInsert = "EnabledIdentityInsert";
        public const string PropertyTurnOffInternalTransaction = "TurnOffInternalTransaction";
        /// <summary>
        /// Both row-count keys end in 'Variable' in their values but not in their constant names.
        /// </summary>
        public const string PropertyInsertRowsCount = "InsertRowsCountVariable";
        public const string PropertyUpdateRowsCount = "UpdateRowsCountVariable";
        public const string PropertyCommandTimeout = "CommandTimeout";
        public const string PropertyUpdatemethod = "UpdateMethod";
        public const string PropertyRowFlagColumn = "RowFlagColumn";
        public const string PropertyIsRowFlagColumn = "IsRowFlagColumn";
        /// <summary>
        /// The four row flag value keys that follow sit beside the row flag column and its on or
        /// off switch.
        /// </summary>
        public const string PropertyRowFlagColumnInsertValue = "RowFlagColumnInsertValue";
        public const string PropertyRowFlagColumnUpdateValue = "RowFlagColumnUpdateValue";
        public const string PropertyRowFlagColumnDeleteValue = "RowFlagColumnDeleteValue";
        public const string PropertyRowFlagColumnRejectValue = "RowFlagColumnRejectValue";
        public const string PropertyUpsertMethod = "UpsertMethod";
        public const string PropertyAccessMode = "AccessMode";
        public const string PropertyDebugMode = "DebugMode";
        public const string PropertyOpenRowsetVariable = "OpenRowsetVariable";
        public const string PropertyActionUpdate = "ActionUpdate";
        public const string PropertyActionInsert = "ActionInsert";
        public const string PropertyColumnMappingsUpdatemethod = "ColumnMappingsUpdateMethod";
        public const string PropertyPostUpdateColumn = "PostUpdateColumn";
        public const string PropertyAllowNullKeys = "AllowNullKeys";


        // Scripting
        public const string BeforeScript = "Before Script";
        /// <summary>
        /// These script values contain spaces and read as display labels, unlike the single-word
        /// Property keys.
        /// </summary>
        public const string AfterScript = "After Script";
        public const string FailBeforeScript = "Fail Component If Before Script Throws Exception";
        public const string FailAfterScript = "Fail Component If After Script Throws Exception";

        // Indexes
        public const string RebuildIndexes = "Rebuild Temp Table Indexes";

        // UI Definition
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert.OracleUpsertUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        # endregion
    }
}
