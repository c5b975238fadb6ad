/*
 * Holds the string names that the Oracle upsert destination uses for its settings, its embedded
 * icon and the type name of its editor.
 */
using System;

namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    /// <summary>
    /// A constant's name and its value do not always match: PropertyBatchSize is
    /// "BulkCopyBatchSize" and PropertyEnableIdentityInsert is "EnabledIdentityInsert". To find
    /// where a setting is used, search for the value rather than the name. Changing a value changes
    /// the key that every lookup through the constant uses.
    /// </summary>
    public class Constants
    {
        // Files
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.OracleDestination.ico";

        // Bulk Properties
        public const string PropertyBatchSize = "BulkCopyBatchSize";
        /// <summary>
        /// Unlike the other property keys in this section and the next, this value is the same as
        /// the constant's name without its prefix.
        /// </summary>
        public const string PropertyDestinationConnectionManager = "DestinationConnectionManager";

        // Target Table Properties
        public const string PropertyDestinationTableName = "DestinationTableName";

        // PropertyConnectionManager
        public const string PropertyConnectionName = "OracleConnection";

        // PropertyEnableIdentityInsert
        public const string PropertyEnableIdentityInsert = "EnabledIdentityInsert";

        // PropertyTurnOffInternalTransaction
        public const string PropertyTurnOffInternalTransaction = "TurnOffInternalTransaction";

        // PropertyInsertRowsCount
        public const string PropertyInsertRowsCount = "InsertRowsCountVariable";

        // PropertyUpdateRowsCount
        public const string PropertyUpdateRowsCount = "UpdateRowsCountVariable";

        // PropertyCommandTimeout
        public const string PropertyCommandTimeout = "CommandTimeout";

        // PropertyUpdatemethod
        public const string PropertyUpdatemethod = "UpdateMethod";

        // PropertyRowFlagColumn
        public const string PropertyRowFlagColumn = "RowFlagColumn";

        // PropertyIsRowFlagColumn
        public const string PropertyIsRowFlagColumn = "IsRowFlagColumn";

        // PropertyRowFlagColumnInsertValue
        public const string PropertyRowFlagColumnInsertValue = "RowFlagColumnInsertValue";

        // PropertyRowFlagColumnUpdateValue
        public const string PropertyRowFlagColumnUpdateValue = "RowFlagColumnUpdateValue";

        // PropertyRowFlagColumnDeleteValue
        public const string PropertyRowFlagColumnDeleteValue = "RowFlagColumnDeleteValue";

        // PropertyRowFlagColumnRejectValue
        public const string PropertyRowFlagColumnRejectValue = "RowFlagColumnRejectValue";

        // PropertyUpsertMethod
        public const string PropertyUpsertMethod = "UpsertMethod";

        // PropertyAccessMode
        public const string PropertyAccessMode = "AccessMode";

        // PropertyDebugMode
        public const string PropertyDebugMode = "DebugMode";

        // PropertyOpenRowsetVariable
        public const string PropertyOpenRowsetVariable = "OpenRowsetVariable";

        // PropertyActionUpdate
        public const string PropertyActionUpdate = "ActionUpdate";

        // PropertyActionInsert
        public const string PropertyActionInsert = "ActionInsert";

        // PropertyColumnMappingsUpdatemethod
        public const string PropertyColumnMappingsUpdatemethod = "ColumnMappingsUpdateMethod";

        // PropertyPostUpdateColumn
        public const string PropertyPostUpdateColumn = "PostUpdateColumn";

        // PropertyAllowNullKeys
        public const string PropertyAllowNullKeys = "AllowNullKeys";

        /// Other Use
        public const string BeforeScript = "Before Script";

        /// <summary>
        /// The script constants use readable phrases with spaces rather than the compact
        /// identifiers used by the property keys above.
        /// </summary>
        public const string AfterScript = "After Script";

        /// <summary>
        /// FailBeforeScript and FailAfterScript pair with BeforeScript and AfterScript; their text
        /// reads as yes/no options on those scripts.
        /// </summary>
        public const string FailBeforeScript = "Fail Component If Before Script Throws Exception";

        /// <summary>
        /// UiTypeName below is an assembly-qualified type name: type, assembly, version, culture
        /// and public key token. Each part must match the editor assembly's identity exactly, or
        /// loading the type by this name fails.
        /// </summary>
        public const string FailAfterScript = "Fail Component If After Script Throws Exception";

        /// RebuildIndexes
        public const string RebuildIndexes = "Rebuild Temp Table Indexes";

        /// UI Type Name
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert.OracleUpsertUI, GarbeNix.TaskFactory.Components120.UI, " +
                                         "Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
