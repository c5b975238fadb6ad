/*
 * Loads pipeline rows into an Oracle table as an upsert. Each buffer is staged in a temp table,
 * then generated update, insert and delete statements run against the live table. At design time
 * the component creates its properties, one input and an error output, and keeps the input's
 * external metadata in line with the destination table's schema. At run time AcquireConnections
 * must run first, because every command uses the shared _connection. SetupForExecute then caches
 * property values, creates the temp table, may begin an internal transaction and prepares the bulk
 * writer. ProcessBuffer loads and merges each buffer, and PostExecute commits and drops the temp
 * table.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using ZENMEFEN.TaskFactory.SCDComponentUtilities120;
using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.TaskFactory.Components.Utilities;
using GarbeNix.TaskFactory.Components.Licensing;

namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    /// <summary>
    ///  This is the main work engine behind running the Upsert Destination.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(EditorBrowsableState.Never)]
    [System.Runtime.InteropServices.ComVisible(false)]
    [DtsPipelineComponent(
         ComponentType = ComponentType.DestinationAdapter
        , CurrentVersion = 4
        , LocalizationType = typeof(OracleUpsertDestination)
        , UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert.OracleUpsertUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        , IconResource = "GarbeNix.TaskFactory.Components.Resources.OracleDestination.ico"
        , DisplayName = "TF Oracle Upsert Destination"
        )]

    public class OracleUpsertDestination : ComponentBase, IExtendedPipelineComponent
    {
        /// <summary>
        /// Chooses where the destination table name comes from. ReinitializeMetaData,
        /// ValidateDesignTimeSettings, Validate and SetupForExecute all cast the AccessMode
        /// property value back to this type, so the numeric values are what saved packages hold.
        /// </summary>
        [Serializable]
        public enum UpsertAccessModeEnum
        {
            /// <summary>
            /// The table name is read directly from the DestinationTableName property.
            /// </summary>
            Table = 0,
            /// <summary>
            /// The OpenRowsetVariable property holds a variable name, and the table name is that
            /// variable's value at the time it is read.
            /// </summary>
            TableFromVariable = 1
        }

        /// <summary>
        /// Chooses how the insert, update and delete actions are decided. Standard takes
        /// ActionInsert and ActionUpdate from properties and never deletes. RowFlagCompare turns on
        /// all three actions in SetupForExecute and builds the row flag settings that later steps
        /// pass to the temp table helper and the bulk writer.
        /// </summary>
        [Serializable]
        public enum UpsertMethod
        {
            [Description("The standard Upsert method without a flag column")]
            Standard = 0,

            [Description("Row Flag Compare - Upsert based on a column flag data")]
            RowFlagCompare = 1

        }

        /// <summary>
        /// Passed unchanged to the temp table helper when it builds the update statement.
        /// SetInsertAndUpdateProperties also checks it: with BulkUpdate in Standard mode the update
        /// count variable is never written.
        /// </summary>
        [Serializable]
        public enum UpsertUpdateMethod
        {
            [Description("Bulk Update - Fastest update based on primary key. Update row count not available.")]
            BulkUpdate = 1,
            [Description("Column Compare - Slower based on column values")]
            ColumnCompare = 2,
            [Description("LastUpdate Compare - Update based on 'last update' column value")]
            LastUpdateCompare = 4
        }

        #region Member Variables

        /// <summary>
        /// Set by AcquireConnections and closed by ReleaseConnections. Every command in this class
        /// runs on it. When it is null, ReinitializeMetaData returns at once and Validate skips all
        /// destination checks.
        /// </summary>
        DbConnection _connection;
        /// <summary>
        /// Only SetupForExecute begins it, and only when the package supplied no transaction and
        /// TurnOffInternalTransaction is false. In every other case it stays null, and the commands
        /// that guard their Transaction assignment run without one.
        /// </summary>
        DbTransaction _transaction;
        Boolean _packageUsingTransaction = false;        

        /// <summary>
        /// Built from metadata in SetupForExecute. It feeds temp table creation and all three
        /// generated statements, and its IsKey flags decide whether row flag mode may update and
        /// delete.
        /// </summary>
        List<ColumnMapping> _columnMappings;
        /// <summary>
        /// Passed only to the update statement builder, alongside the full mappings.
        /// </summary>
        List<ColumnMapping> _columnUpdateMappings;

        UpsertMethod _upsertMethod;
        UpsertUpdateMethod _updateMethod;
        /// <summary>
        /// Defaults for the three actions. In Standard mode SetupForExecute overwrites the insert
        /// and update flags from properties. Deletes become true only in RowFlagCompare mode, and
        /// SendDataToDestination may then turn updates and deletes off again when no key is mapped.
        /// </summary>
        Boolean _runInserts = true;
        Boolean _runUpdates = true;
        Boolean _runDeletes = false;
        Boolean _turnOffInternalTransaction = false;
        /// <summary>
        /// Stays null unless the upsert method is RowFlagCompare and the RowFlagColumn property has
        /// a value. A non-null value makes ProcessBuffer pass the error output ID to the bulk
        /// writer, and makes SendDataToDestination derive the update and delete flags from whether
        /// a key is mapped.
        /// </summary>
        RowFlagColumnSettings _mRowFlagColumnSettings = null;

        /// <summary>
        /// Name of the column the update statement builder should set on updated rows. It stays
        /// empty when the property has no value.
        /// </summary>
        String _postUpdateColumn = String.Empty;
        /// <summary>
        /// Resolved once in SetupForExecute from either the property or the variable, according to
        /// AccessMode. All generated statements use this cached name.
        /// </summary>
        String _selectedTableName = String.Empty;

        /// <summary>
        /// Filled by CreateDestinationSchemaTableFromQuery with the empty result of a select
        /// against the destination. It is reset to a new table on each call.
        /// </summary>
        DataTable mDestinationMetaDataTable;
        /// <summary>
        /// Shared fireAgain flag passed by reference to the information and error events.
        /// </summary>
        Boolean _cancel = false;

        /// <summary>
        /// Created in SetupForExecute once the destination schema has loaded. It owns the temp
        /// table name, the statement builders and the index rebuild statements, and is used until
        /// PostExecute drops the temp table.
        /// </summary>
        OracleTempTableHelper _tempTableHelper;
        /// <summary>
        /// True when AcquireConnections received a non-null transaction. When it is true, no
        /// internal transaction is begun, committed or rolled back.
        /// </summary>
        Boolean _isPackageUsingTransaction;
        /// <summary>
        /// Created and initialized in SetupForExecute, run once per buffer and disposed in
        /// PostExecute.
        /// </summary>
        OraclePipelineBufferBulkCopyReader _bulkWriter;
        /// <summary>
        /// Reset to false at the start of each buffer and set true only after that buffer has been
        /// merged. CommitTransaction requires it to be true.
        /// </summary>
        Boolean _bulkCopySuccessful = false;
        /// <summary>
        /// Running totals across all buffers. The count variables receive these totals, not the
        /// count for a single buffer.
        /// </summary>
        System.Int64 _currentRowsInserted = 0;
        System.Int64 _currentRowsUpdated = 0;
        /// <summary>
        /// Timeout in seconds applied to every generated command. Per the property description, 0
        /// means unlimited.
        /// </summary>
        Int32 _commandTimeout = 0;

        /// <summary>
        /// Per-buffer SQL run before and after the merge. The two flags decide whether a script
        /// failure stops the component or only raises a warning.
        /// </summary>
        String _beforeScript = String.Empty;
        String _afterScript = String.Empty;
        Boolean _failIfBeforeScriptFails = false;
        Boolean _failIfAfterScriptFails = false;

        /// <summary>
        /// When true, RebuildIndexes runs the helper's index rebuild statements after each buffer's
        /// temp table truncate.
        /// </summary>
        Boolean _rebuildIndexes = false;

        /// <summary>
        /// Copied from the helper after the temp table is created and exposed through
        /// TempTableName.
        /// </summary>
        String _tempTableName = String.Empty;

        #endregion


        #region Logic For Design Time

        /// <summary>
        /// Creates the custom properties for the component
        /// </summary>
        private void CreateCustomProperties()
        {
            // Destination Table Name
            this.CreateCustomProperty<String>("DestinationTableName", "The table where the data will be upserted", String.Empty, String.Empty, true);

            // Identity Insert
            this.CreateCustomProperty<Boolean>("EnabledIdentityInsert", "Set to true if data will be inserted into the identity column.", false, String.Empty, true);

            // Debug
            this.CreateCustomProperty<Boolean>("DebugMode", "Set to true if extra debug information should be outputed.", false, String.Empty, true);

            // Insert Rows Count Variable
            this.CreateCustomProperty<string>("InsertRowsCountVariable", "The name of the variable that will contain the number of rows inserted into the destination table (Does not work in BulkUpdate mode).", String.Empty, String.Empty, true);

            // Update Rows Count Variable
            this.CreateCustomProperty<string>("UpdateRowsCountVariable", "The name of the variable that will contain the number of rows updated in the destination table (Does not work in BulkUpdateMode).", String.Empty, String.Empty, true);

            // Command Timeout
            this.CreateCustomProperty<Int32>("CommandTimeout", "The number of seconds before a timeout error will occur in both the BulkCopy and the Merge statement execution. 0 is unlimited.", 0, String.Empty, true);

            // Update Method
            this.CreateCustomProperty<UpsertUpdateMethod>("UpdateMethod", "The method in which to update the rows in the destination table.", UpsertUpdateMethod.BulkUpdate, typeof(UpsertUpdateMethod).AssemblyQualifiedName, true);

            // Execute Actions
            this.CreateCustomProperty<bool>("ActionUpdate", "Set to true if updates will be executed against the destination table.", true, String.Empty, true);
            // ActionInsert and ActionUpdate are read only in Standard mode. Validate also reads
            // them to decide whether the unique index or primary key check applies.
            this.CreateCustomProperty<bool>("ActionInsert", "Set to true if inserts will be executed against the destination table.", true, String.Empty, true);
            
            // Post Update Column
            this.CreateCustomProperty<string>("PostUpdateColumn", "The name of the column that will receive an updated value when the update has occurred.", String.Empty, String.Empty, true);

            // Turn off the internel database transaction
            this.CreateCustomProperty<bool>("TurnOffInternalTransaction", "Set to true if the upsert internal database transaction should be turned off.", false, String.Empty, true);

            //ROW FLAG RELATED
            this.CreateCustomProperty<string>("RowFlagColumn", "The name of the column that contains the value of the row flag comparison.", String.Empty, string.Empty, true);
            // The four flag values are read as strings in SetupForExecute, and only in
            // RowFlagCompare mode. The row flag column's values are compared against them to
            // classify each row.
            this.CreateCustomProperty<string>("RowFlagColumnInsertValue", "The value contained in the RowFlagColumn property to indicate an insert.", String.Empty, string.Empty, true);
            this.CreateCustomProperty<string>("RowFlagColumnDeleteValue", "The value contained in the RowFlagColumn property to indicate an update.", String.Empty, string.Empty, true);
            this.CreateCustomProperty<string>("RowFlagColumnRejectValue", "The value contained in the RowFlagColumn property to indicate an rejected row.", String.Empty, string.Empty, true);
            this.CreateCustomProperty<string>("RowFlagColumnUpdateValue", "The value contained in the RowFlagColumn property to indicate an update.", String.Empty, string.Empty, true);

            // Variable
            this.CreateCustomProperty<UpsertAccessModeEnum>("AccessMode", "The method in which to retrieve the name of the destination table.", UpsertAccessModeEnum.Table, typeof(UpsertAccessModeEnum).AssemblyQualifiedName, true);
            // Holds a variable name, not a table name. Its value is looked up through
            // GetVariableValue each time the table name is resolved.
            this.CreateCustomProperty<string>("OpenRowsetVariable", "The name of the variable that contains the name of the destination table.", String.Empty, String.Empty, true);

            // Upsert Method
            this.CreateCustomProperty<UpsertMethod>("UpsertMethod", "The method in which to execute the upsert methods.", UpsertMethod.Standard, typeof(UpsertMethod).AssemblyQualifiedName, true);

            // Bulk Copy Batch Size
            this.CreateCustomProperty<Int32>("BulkCopyBatchSize", "The number of records processed per batch during the bulk copy process. 500 is the default. 0 is unlimited.", 500, String.Empty, true);

            // These property names contain spaces and are looked up by exact text in
            // SetupForExecute and created again in UpgradeComponent. Renaming one means changing
            // it in all three places.
            this.CreateCustomProperty<string>("Before Script", "The sql script to run before each buffer is processed.", String.Empty, String.Empty, true);
            this.CreateCustomProperty<string>("After Script", "The sql script to run after each buffer is processed.", String.Empty, String.Empty, true);
            this.CreateCustomProperty<bool>("Fail Component If After Script Throws Exception",
                "Set to true if you want the component to fail if the after script throws an exception.",
                false,
                String.Empty,
                true);
            this.CreateCustomProperty<bool>("Fail Component If Before Script Throws Exception",
                "Set to true if you want the component to fail if the before script throws an exception.",
                false,
                String.Empty,
                true);

            // Read into _rebuildIndexes. It decides whether RebuildIndexes does anything after
            // each buffer's truncate.
            this.CreateCustomProperty<bool>("Rebuild Temp Table Indexes",
                "Set to true if you want the component to rebuild temp table indexes after each buffer.",
                false,
                String.Empty,
                true);
        }


        /// <summary>
        /// Obtains the open DbConnection from the connection manager attached to the runtime
        /// connection named OracleConnection. It also records whether the package passed in a
        /// transaction, which later decides whether the component manages its own.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            // Any non-null transaction object means the package owns the transaction scope. The
            // component then never begins, commits or rolls back its own.
            _isPackageUsingTransaction = transaction != null;
            _connection = null;
            Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSRuntimeConnection100 dbRuntimeConn;

            try
            {
                // The indexer throws when no runtime connection with this name exists. The catch
                // turns that into a fired error and an HResult exception.
                dbRuntimeConn = this.ComponentMetaData.RuntimeConnectionCollection["OracleConnection"];
            }
            catch (Exception)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "OracleConnection" });
                throw new PipelineComponentHResultException(-1071611878);
            }

            // A runtime connection can exist without an assigned connection manager. That case is
            // reported with the connection manager ID so the user can find it.
            IDTSConnectionManager100 cm = dbRuntimeConn.ConnectionManager;
            if (cm == null)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { dbRuntimeConn.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);                
            }

            try
            {
                ConnectionManager connMgr = null;
                FireInformation(90, ComponentMetaData.Name, "Getting Connection Manager From IDTSConnectionManager");
                // Wraps the native connection manager interface in the managed ConnectionManager,
                // so that AcquireConnection can return a managed connection object.
                connMgr = DtsConvert.GetWrapper(cm);

                FireInformation(90, ComponentMetaData.Name, "Getting DB Connection Manager From Connection Manager");

                // The acquired object must be a DbConnection. Any other type yields null here and
                // is reported as an error below.
                _connection = connMgr.AcquireConnection(transaction) as DbConnection;

                // The exception thrown here is caught by the catch below, so a null connection
                // fires two errors before the final exception is thrown.
                if (_connection == null)
                {
                    bool cancel;
                    this.ErrorSupport.FireErrorWithArgs(-1071611874, out cancel, new object[] {"DBConnection", "Oracle Upsert Destination", connMgr.CreationName});
                    throw new PipelineComponentHResultException(-1071611876);
                }

            }
            catch (Exception ex)
            {
                // Adds the inner exception's message, when there is one, so provider errors
                // wrapped by the connection manager still reach the error event.
                string message = ex.Message;
                if (ex.InnerException != null) message += "\n\nInner exception:" + ex.InnerException.Message;

                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { message });
                throw new PipelineComponentHResultException(-1071611876);
            }

        }


        /// <summary>
        /// Closes the connection, if there is one, and clears the field so that later calls see no
        /// connection and skip database work.
        /// </summary>
        public override void ReleaseConnections()
        {
            if(_connection != null)
            {
                _connection.Close();
            }
            _connection = null;
        }


        /// <summary>
        /// Checks for changes to the metadata such as renamed columns or new columns
        /// </summary>
        public override void ReinitializeMetaData()
        {
            // Without a connection the destination schema cannot be read, so the metadata is left
            // as it is.
            if (_connection == null)
            {
                return;
            }

            // Resolves the table name the same way Validate and SetupForExecute do. Here, a
            // property with no value leaves the name empty instead of throwing.
            UpsertAccessModeEnum accessModeEnum = (UpsertAccessModeEnum)ComponentMetaData.CustomPropertyCollection["AccessMode"].Value;
            string selectedTableName = string.Empty;

            if (accessModeEnum == UpsertAccessModeEnum.Table)
            {
                var tableNameProperty = ComponentMetaData.CustomPropertyCollection["DestinationTableName"];
                if (Utilities.MetadataHelpers.DoesPropertyHaveValue(tableNameProperty))
                {
                    selectedTableName = tableNameProperty.Value.ToString();
                }
            }
            else
            {
                var openrowsetVariableProperty = ComponentMetaData.CustomPropertyCollection["OpenRowsetVariable"];
                if (Utilities.MetadataHelpers.DoesPropertyHaveValue(openrowsetVariableProperty))
                {
                    // Convert.ToString turns a null variable value into an empty string, which the
                    // check below treats as no table.
                    selectedTableName = Convert.ToString(GetVariableValue(openrowsetVariableProperty.Value.ToString()));
                }
            }

            // No table name means nothing to compare against, so the existing external columns are
            // kept and the base reinitialization is skipped.
            if (string.IsNullOrEmpty(selectedTableName))
            {
                return;
            }

            FireInformation(90, ComponentMetaData.Name, "Creating Oracle Temp Table Helper");

            List<string> columnsToAdd = new List<string>();
            List<string> columnsToRemove = new List<string>();
            // One schema row per destination column. The ColumnName field of each row is matched
            // against external metadata column names below.
            DataTable destinationMetaData = GetDestinationSchemaTable(selectedTableName);
            IDTSInput100 input = ComponentMetaData.InputCollection[0];

            // First pass: it collects destination columns that have no external metadata column.
            // The comparison is lower-cased, so CustomerId and CUSTOMERID count as the same
            // column.
            foreach (string columnName in destinationMetaData.Rows.Cast<DataRow>().Select(a => a["ColumnName"].ToString()).ToList())
            {
                bool foundIt = false;
                foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 metaDataColumn in input.ExternalMetadataColumnCollection)
                {
                    if (metaDataColumn.Name.ToLower() == columnName.ToLower())
                    {
                        foundIt = true;
                        break;
                    }
                }

                if (!foundIt)
                {
                    columnsToAdd.Add(columnName);
                }
            }

            // Second pass: it marks external columns that no longer exist in the destination for
            // removal. For columns that still exist, it updates type, length, precision, scale and
            // code page when they differ.
            foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
            {
                // Single quotes are doubled so that column names containing a quote still form a
                // valid DataTable filter expression.
                DataRow[] results = destinationMetaData.Select("ColumnName = '" + column.Name.Replace("'", "''") + "'");
                if (!results.Any())
                {
                    columnsToRemove.Add(column.Name);
                }
                else
                {
                    DataRow dr = results[0];

                    DataType dt = DataType.DT_WSTR;
                    int len = 0;
                    int precision = 0;
                    int scale = 0;
                    int codepage = 0;
                    bool needToUpdate = false;

                    // Maps the schema row to pipeline type properties. The true argument is passed
                    // through unchanged to the helper.
                    Common.GetDtsTypeFromDataRecord(results[0], true, ref dt, ref len, ref precision, ref scale, ref codepage);

                    // Length counts only for string types, code page only for DT_STR, and
                    // precision and scale only for numeric and decimal types. For example, a DT_I4
                    // column whose stored length differs is left alone. These checks use the
                    // column's current type, not the new one.
                    if (column.DataType != dt) 
                        needToUpdate = true;
                    if (column.Length != len)
                    {
                        if (column.DataType == DataType.DT_STR || column.DataType == DataType.DT_WSTR)
                            needToUpdate = true;
                    }
                    if (column.DataType == DataType.DT_STR && column.CodePage != codepage) 
                        needToUpdate = true;

                    if (column.DataType == DataType.DT_NUMERIC || column.DataType == DataType.DT_DECIMAL)
                    {
                        if (column.Precision != precision || column.Scale != scale)
                            needToUpdate = true;
                    }

                    // When any property differs, all five are overwritten together, so the column
                    // ends up matching the destination exactly.
                    if (needToUpdate)
                    {
                        column.DataType = dt;
                        column.Length = len;
                        column.Precision = precision;
                        column.Scale = scale;
                        column.CodePage = codepage;
                    }
                }
            }

            //is mapped everything to the columns? If not, update the input accordingly
            if (columnsToAdd.Count > 0 || columnsToRemove.Count > 0)
            {
                //First, add any missing external metadata columns
                if (columnsToAdd.Count > 0)
                {
                    foreach (string item in columnsToAdd)
                    {
                        // Looks up the schema row again to get the destination's own spelling of
                        // the name. A name that somehow yields no row is skipped and no column is
                        // created for it.
                        DataRow[] results = destinationMetaData.Select("ColumnName = '" + item.Replace("'", "''") + "'");

                        if (!results.Any())
                        {
                            continue;
                        }

                        DataRow dr = results[0];
                        string colName = dr["ColumnName"].ToString();

                        DataType dt = DataType.DT_EMPTY;
                        int len = 0;
                        int precision = 0;
                        int scale = 0;
                        int codepage = 0;

                        Common.GetDtsTypeFromDataRecord(dr, true, ref dt, ref len, ref precision, ref scale, ref codepage);

                        // New external columns are created with the destination's types. Input
                        // columns are not mapped to them here.
                        IDTSExternalMetadataColumn100 newExtCol = input.ExternalMetadataColumnCollection.New();
                        newExtCol.Name = colName;
                        newExtCol.DataType = dt;
                        newExtCol.Length = len;
                        newExtCol.Precision = precision;
                        newExtCol.Scale = scale;
                        newExtCol.CodePage = codepage;
                    }
                }

                //and finally, remove any unlinked external metadata columns and their paths
                if (columnsToRemove.Count > 0)
                {
                    // Removing an external column first detaches any input column mapped to it and
                    // marks that input column ignored, so no input column is left pointing at an
                    // ID that no longer exists.
                    IDTSVirtualInput100 vInput = input.GetVirtualInput();
                    foreach (string column in columnsToRemove)
                    {
                        // This lookup is case-sensitive, unlike the first pass. The names come
                        // from the same collection, so they match exactly.
                        var extCol = input.ExternalMetadataColumnCollection
                            .OfType<IDTSExternalMetadataColumn100>()
                            .FirstOrDefault(x => x.Name == column);

                        if (extCol != null)
                        {
                            IDTSInputColumn100 inputCol = FindInputColumnByExternalId(extCol.ID);
                            if (inputCol != null)
                            {
                                // Clearing the link before the external column is removed means
                                // the input column never refers to a missing ID.
                                inputCol.ExternalMetadataColumnID = 0;
                                SetUsageType(input.ID, vInput, inputCol.LineageID, DTSUsageType.UT_IGNORED);
                            }

                            // Removed by ID after the mapped input column has been handled.
                            input.ExternalMetadataColumnCollection.RemoveObjectByID(extCol.ID);
                        }
                    }
                }
            }

            // Runs only when a table name was found, after the external columns have been brought
            // in line.
            base.ReinitializeMetaData();
        }

        /// <summary>
        /// Returns the first input column whose ExternalMetadataColumnID equals the given ID, or
        /// null when none is mapped to it. ID 0 marks an unmapped input column.
        /// </summary>
        protected IDTSInputColumn100 FindInputColumnByExternalId(int columnId)
        {
            foreach (IDTSInputColumn100 inputCol in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                if (inputCol.ExternalMetadataColumnID == columnId)
                {
                    return inputCol;
                }
            }

            // else
            return null;
        }


        /// <summary>
        /// Gets the destination schema table for the object name passed in.
        /// </summary>
        /// <param name="tableName"></param>
        /// <returns></returns>
        private DataTable GetDestinationSchemaTable(string tableName)
        {
            // Reads the destination's column schema without fetching rows: the where 1=0 filter
            // returns no data, and SchemaOnly with KeyInfo asks the provider for column and key
            // details only.
            DataTable schemaTable = new DataTable();
            ConnectionManager cm = GetConnectionManager("OracleConnection");

            // Use toggleable get connection
            var ds = new DataSet();

            string sql = string.Format(@"select * from {0} where 1=0", tableName);

            // Runs on the shared _connection with timeout 0. The table name goes into the SQL text
            // as is, so it must already be a valid Oracle object reference.
            DbDataReader dr = Common.GetCommand(cm, sql, _connection, 0).ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo);

            // The returned table has one row per column. Callers read its ColumnName field and
            // pass whole rows to the type mapping helper.
            schemaTable = dr.GetSchemaTable();
            dr.Close();

            return schemaTable;
        }
        
        /// <summary>
        /// Creates the destination schema table. Similar to GetDestinationSchemaTable but it runs an adapter to fill
        /// the table in property.
        /// </summary>
        /// <param name="sql">The SQL.</param>
        /// <returns></returns>
        private bool CreateDestinationSchemaTableFromQuery(string sql)
        {
            // Fills mDestinationMetaDataTable from the query through a data adapter and returns
            // true when a result table came back. Any exception fires an error and returns false,
            // and SetupForExecute then skips temp table creation.
            try
            {
                mDestinationMetaDataTable = new DataTable();
                DataSet ds = new DataSet();
                // The connection comes from GetConnection rather than the _connection field.
                var conn = GetConnection(null, "OracleConnection", false);
                // Create a new command that points to the destination table
                DbCommand cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), sql, conn, 0);
                BulkCopyWrapper bcw = new BulkCopyWrapper(conn);
                // Get the metadata
                bcw.CreateNewNewDataAdapter(cmd).Fill(ds);
                // Set data table to the result
                if (ds.Tables.Count > 0)
                {
                    // With a where 1=0 query the table has columns and no rows.
                    mDestinationMetaDataTable = ds.Tables[0];
                    return true;
                }
            }
            // Something happened while trying to retrieve metadata from the database
            catch (Exception)
            {
                // The exception message is not included. The fired error only says that metadata
                // retrieval failed.
                bool cancelValue = false;
                ComponentMetaData.FireError(50, ComponentMetaData.Name, "Failed to retrieve table metadata", string.Empty, 0, out cancelValue);
            }

            return false;
        }

        /// <summary>
        /// Builds the zero-row select for the table and reports whether the metadata table could be
        /// filled.
        /// </summary>
        private bool CreateDestinationSchemaTable(String tableName)
        {
            // Get the metadata from our dest table
            return CreateDestinationSchemaTableFromQuery(String.Format(@"select * from {0} where 1=0", tableName));
        }

        #endregion

        #region Logic At Runtime



        /// <summary>
        /// Setups for execute.
        /// </summary>
        protected override void SetupForExecute()
        {
            // Each property is read only when both the property and its value are non-null.
            // Otherwise the field keeps its default or its previous value.
            IDTSCustomProperty100 upsertMethod = this.ComponentMetaData.CustomPropertyCollection["UpsertMethod"];
            if (upsertMethod != null)
            {
                if (upsertMethod.Value != null)
                {
                    _upsertMethod = (UpsertMethod)upsertMethod.Value;
                }
            }

            // The mappings are built before the actions are decided, because row flag mode checks
            // them for key columns just below.
            _columnMappings = CreateColumnMappingsFromMetadata();
            _columnUpdateMappings = CreateUpdateMappingsFromMetadata();

            // Row flag mode classifies each row by its flag value, so all three actions are
            // enabled and the ActionInsert and ActionUpdate properties are ignored.
            if (_upsertMethod == UpsertMethod.RowFlagCompare)
            {
                _runInserts = true;
                _runUpdates = true;
                _runDeletes = true;
            }
            else
            {
                IDTSCustomProperty100 actionInsert = this.ComponentMetaData.CustomPropertyCollection["ActionInsert"];
                if (actionInsert != null) if (actionInsert.Value != null) _runInserts = Convert.ToBoolean(actionInsert.Value);

                IDTSCustomProperty100 actionUpdate = this.ComponentMetaData.CustomPropertyCollection["ActionUpdate"];
                if (actionUpdate != null) if (actionUpdate.Value != null) _runUpdates = Convert.ToBoolean(actionUpdate.Value);
            }

            // The cast assumes the stored value is an UpsertUpdateMethod, or a value that converts
            // to one.
            IDTSCustomProperty100 updateMethod = this.ComponentMetaData.CustomPropertyCollection["UpdateMethod"];
            if (updateMethod != null)
            {
                if (updateMethod.Value != null)
                {
                    _updateMethod = (UpsertUpdateMethod)updateMethod.Value;
                }
            }

            // When true, no internal transaction is begun, and the before and after scripts are
            // allowed to run.
            IDTSCustomProperty100 turnOffInternalTransaction = this.ComponentMetaData.CustomPropertyCollection["TurnOffInternalTransaction"];
            if (turnOffInternalTransaction != null)
            {
                if (turnOffInternalTransaction.Value != null)
                {
                    _turnOffInternalTransaction = Convert.ToBoolean(turnOffInternalTransaction.Value);
                }
            }

            IDTSCustomProperty100 commandTimeout = this.ComponentMetaData.CustomPropertyCollection["CommandTimeout"];
            if (commandTimeout != null)
            {
                if (commandTimeout.Value != null)
                {
                    _commandTimeout = Convert.ToInt32(commandTimeout.Value);
                }
            }

            // Row flag settings are built only in RowFlagCompare mode and only when RowFlagColumn
            // has a value. Otherwise _mRowFlagColumnSettings stays null and the Standard paths are
            // used.
            if (_upsertMethod == UpsertMethod.RowFlagCompare)
            {
                IDTSCustomProperty100 rowFlagColumn = this.ComponentMetaData.CustomPropertyCollection["RowFlagColumn"];
                if (rowFlagColumn != null)
                {
                    if (rowFlagColumn.Value != null)
                    {
                        _mRowFlagColumnSettings = new RowFlagColumnSettings();
                        _mRowFlagColumnSettings.RowFlagColumn = rowFlagColumn.Value.ToString();
                        // Updates and deletes in row flag mode need a key to match rows. Later, in
                        // SendDataToDestination, this flag turns both off when no mapping is
                        // marked as a key.
                        _mRowFlagColumnSettings.IsKeyDefined = _columnMappings.ToArray().Count(x => x.IsKey) > 0;

                        // The flag value type follows the input column: signed integer types give
                        // int, and string types give string. If the column is missing, or has any
                        // other type, the exception is swallowed and ValueType is left as set by
                        // RowFlagColumnSettings.
                        try
                        {
                            switch (ComponentMetaData.InputCollection[0].InputColumnCollection[_mRowFlagColumnSettings.RowFlagColumn].DataType)
                            {
                                case DataType.DT_I1:
                                case DataType.DT_I2:
                                case DataType.DT_I4:
                                case DataType.DT_I8:
                                    _mRowFlagColumnSettings.ValueType = typeof(int);
                                    break;
                                case DataType.DT_STR:
                                case DataType.DT_WSTR:
                                    _mRowFlagColumnSettings.ValueType = typeof(string);
                                    break;
                            }
                        }
                        catch (Exception) { }


                        // Each flag value is stored as a string whatever the flag column's type.
                        // The row classification compares these strings against the flag column.
                        IDTSCustomProperty100 insertValue = this.ComponentMetaData.CustomPropertyCollection["RowFlagColumnInsertValue"];
                        if (insertValue != null)
                        {
                            if (insertValue.Value != null)
                            {
                                _mRowFlagColumnSettings.InsertValue = insertValue.Value.ToString();
                            }
                        }

                        IDTSCustomProperty100 updateValue = this.ComponentMetaData.CustomPropertyCollection["RowFlagColumnUpdateValue"];
                        if (updateValue != null)
                        {
                            if (updateValue.Value != null)
                            {
                                _mRowFlagColumnSettings.UpdateValue = updateValue.Value.ToString();
                            }
                        }

                        IDTSCustomProperty100 deleteValue = this.ComponentMetaData.CustomPropertyCollection["RowFlagColumnDeleteValue"];
                        if (deleteValue != null)
                        {
                            if (deleteValue.Value != null)
                            {
                                _mRowFlagColumnSettings.DeleteValue = deleteValue.Value.ToString();
                            }
                        }

                        IDTSCustomProperty100 rejectValue = this.ComponentMetaData.CustomPropertyCollection["RowFlagColumnRejectValue"];
                        if (rejectValue != null)
                        {
                            if (rejectValue.Value != null)
                            {
                                _mRowFlagColumnSettings.RejectValue = rejectValue.Value.ToString();
                            }
                        }
                    }
                }
            }

            // PostUpdateColumn is read the same way for both upsert methods.
            IDTSCustomProperty100 postUpdateColumn = this.ComponentMetaData.CustomPropertyCollection["PostUpdateColumn"];

            if (postUpdateColumn != null)
            {
                if (postUpdateColumn.Value != null)
                {
                    _postUpdateColumn = postUpdateColumn.Value.ToString();
                }
            }
            
            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateOutputSchemaFromProperties", string.Empty, 0, ref _cancel);

            // Unlike ReinitializeMetaData, these reads assume the property values are present, so
            // an empty DestinationTableName or variable property throws here.
            object accessMode = ComponentMetaData.CustomPropertyCollection["AccessMode"].Value;
            UpsertAccessModeEnum accessModeEnum = (UpsertAccessModeEnum)accessMode;

            // Retrieve the option selected
            if (accessModeEnum == UpsertAccessModeEnum.Table)
            {
                var tableNameProperty = ComponentMetaData.CustomPropertyCollection["DestinationTableName"];
                _selectedTableName = tableNameProperty.Value.ToString();
            }
            else
            {
                var openrowsetVariableProperty = ComponentMetaData.CustomPropertyCollection["OpenRowsetVariable"];
                _selectedTableName = GetVariableValue<string>(openrowsetVariableProperty.Value.ToString());
            }

            // The null-conditional operator turns a missing script value into null, and
            // ExecuteBeforeScript and ExecuteAfterScript treat null the same as empty.
            _beforeScript = ComponentMetaData.CustomPropertyCollection["Before Script"].Value?.ToString();
            _afterScript = ComponentMetaData.CustomPropertyCollection["After Script"].Value?.ToString();

            _failIfBeforeScriptFails = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Fail Component If Before Script Throws Exception"].Value);
            _failIfAfterScriptFails = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Fail Component If After Script Throws Exception"].Value);

            // Convert.ToBoolean turns a null property value into false.
            _rebuildIndexes = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Rebuild Temp Table Indexes"].Value);

            // Create the destination schema table
            if (CreateDestinationSchemaTable(_selectedTableName))
            {
                // Create the temp table for dropping the data
                ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateTempTable", string.Empty, 0, ref _cancel);
                // The helper works on the shared connection. Its FireInformation delegate sends
                // its messages through this component's information events.
                _tempTableHelper = new OracleTempTableHelper(_connection, GetConnectionManager("OracleConnection"));
                Delegates.ComponentFireInformation firedelegate = new Delegates.ComponentFireInformation(FireInformation);
                _tempTableHelper.FireInformation = firedelegate;
                // The == binds before &&, so the value is true only for insert-only loads. With
                // ActionInsert true and ActionUpdate false the helper is told to consider the
                // identity column; with both true it is not.
                bool considerIdColumn = _runInserts && _runUpdates == false ? true : false;
                // The temp table is built from the destination table, the mappings and the row
                // flag settings, and its name is read back from the helper just after.
                _tempTableHelper.CreateTempTable(_selectedTableName, _columnMappings, _mRowFlagColumnSettings, considerIdColumn);
                _tempTableName = _tempTableHelper.TempTableName;

                ComponentFireInformation(0, ComponentMetaData.Name, "Temp Table Name: " + _tempTableHelper.TempTableName, string.Empty, 0, ref _cancel);
                
                // Load our data
                // This checks to see if the user manually specified a trans or that the package is using one.
                // If not then it creates it's own transaction
                if (!_isPackageUsingTransaction && _turnOffInternalTransaction == false)
                {
                    ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", string.Empty, 0, ref _cancel);
                    // Begun only when the package has no transaction and the internal transaction
                    // is not turned off. The generated commands are enlisted in it, and
                    // CommitTransaction commits it in PostExecute.
                    _transaction = _connection.BeginTransaction();
                }

                // Stays -1 when the ErrorDescription column cannot be located in the input buffer.
                // The catch below swallows the lookup failure so that setup continues.
                int errorCodeColumn = -1;

                // Don't want this to error out
                try
                {
                    // The ErrorDescription column belongs to the error output added in
                    // SetupComponent. Its position in the input buffer is looked up by lineage ID.
                    errorCodeColumn = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[0].OutputColumnCollection["ErrorDescription"].LineageID);
                }
                catch { }

                ComponentFireInformation(0, ComponentMetaData.Name, "Calling Bulkwriter.Init", string.Empty, 0, ref _cancel);
                _bulkWriter = new OraclePipelineBufferBulkCopyReader();
                // The bulk writer gets this component, the name of the mapping field to use, the
                // row flag settings and the error column index.
                _bulkWriter.Initialize(this, "DestinationColumn", _mRowFlagColumnSettings, errorCodeColumn);
            }
            else
            {
                // When the destination schema cannot be loaded, only an information event is
                // fired. The temp table, transaction and bulk writer are left unset.
                ComponentFireInformation(0, ComponentMetaData.Name, "CreateDestinationSchemaFromProperties returned false", string.Empty, 0, ref _cancel);
            }
        }

        /// <summary>
        /// Validates the settings that are important for Upsert to run using design time bits instead of metadata interface.
        /// Errors may occur during package validation at runtime because of this.
        /// </summary>
        /// <returns>An empty string if the design time settings are valid, otherwise the validation error.</returns>
        private string ValidateDesignTimeSettings()
        {
            // Connection
            ConnectionManager cm = GetConnectionManager("OracleConnection");

            // Reading the connection string can throw when no connection manager is assigned, so
            // that case is reported with the same message as an empty connection string.
            try
            {
                if (string.IsNullOrEmpty(cm.ConnectionString))
                {
                    return "You must select a connection manager.";
                }
            }
            catch
            {
                return "You must select a connection manager.";
            }

            // Table Name
            if ((UpsertAccessModeEnum)ComponentMetaData.CustomPropertyCollection["AccessMode"].Value == UpsertAccessModeEnum.Table)
            {
                // Only the property that matches the access mode is required, so a Table-mode
                // component with an empty variable property still passes.
                if (!Utilities.MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["DestinationTableName"]))
                {
                    return "You must select a destination table";
                }
            }
            else //TableFromVariable
            {
                if (!Utilities.MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["OpenRowsetVariable"]))
                {
                    return "You must select a destination table variable.";
                }
            }

            // Column Mappings
            List<ColumnMapping> colMaps = CreateColumnMappingsFromMetadata();
            // Saved mappings are required in both upsert methods. A component whose mappings were
            // never saved from the UI fails here, before any database check.
            if (colMaps == null || colMaps.Count == 0)
            {
                return "The column mappings where not saved. You must map columns in the UI for Upsert to run.";
            }


            // Defaults to Standard when the property or its value is missing, so the row flag
            // checks below apply only when RowFlagCompare is stored explicitly.
            UpsertMethod upsertMethod = UpsertMethod.Standard;
            var propUpsertMethod = ComponentMetaData.CustomPropertyCollection["UpsertMethod"];
            if (propUpsertMethod != null)
            {
                if (propUpsertMethod.Value != null)
                {
                    upsertMethod = (UpsertMethod)propUpsertMethod.Value;
                }
            }

            if (upsertMethod == UpsertMethod.RowFlagCompare)
            {
                // Column
                IDTSCustomProperty100 rowFlagColumn = ComponentMetaData.CustomPropertyCollection["RowFlagColumn"];
                // The row flag column must be named and must exist among the upstream columns. A
                // flag column that has not been selected as an input column still passes, as long
                // as it is available upstream.
                if (rowFlagColumn == null || string.IsNullOrEmpty(rowFlagColumn.Value.ToString()))
                {
                    return "The Row Flag Column needs to be defined";
                }

                // Column Exists

                IDTSVirtualInputColumn100 vCol = FindUpstreamVirtualInputColumnByName(ComponentMetaData, rowFlagColumn.Value.ToString());
                if (vCol == null)
                {
                    return "The Row Flag Column [" + rowFlagColumn.Value + "] not found in the input columns";
                }
            }

            // An empty string means valid. Validate treats any non-empty result as broken and
            // fires it as the error text.
            return string.Empty;
        }


        public override Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus Validate()
        {
            // The license check runs first, before any metadata is read.
            Licensing.Licensing.CheckLicense("IsOracleUpsertDestinationEnabled");
            bool cancel = false;

            // The component keeps exactly one input, which SetupComponent creates and DeleteInput
            // and InsertInput refuse to change.
            if (this.ComponentMetaData.InputCollection.Count != 1)
            {
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Incorrect number of inputs. Only one is allowed" });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            string message = ValidateDesignTimeSettings();
            if (message.Length > 0)
            {
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { message });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Invalid input columns ask the designer to reinitialize metadata instead of marking
            // the component broken.
            if (!this.ComponentMetaData.AreInputColumnsValid)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            object accessMode = ComponentMetaData.CustomPropertyCollection["AccessMode"].Value;
            UpsertAccessModeEnum accessModeEnum = (UpsertAccessModeEnum)accessMode;
            string selectedTableName = string.Empty;


            // Retrieve the option selected
            if (accessModeEnum == UpsertAccessModeEnum.Table)
            {
                var tableNameProperty = ComponentMetaData.CustomPropertyCollection["DestinationTableName"];
                if (Utilities.MetadataHelpers.DoesPropertyHaveValue(tableNameProperty))
                {
                    selectedTableName = tableNameProperty.Value.ToString();
                }
            }
            else
            {
                var openrowsetVariableProperty = ComponentMetaData.CustomPropertyCollection["OpenRowsetVariable"];
                if (Utilities.MetadataHelpers.DoesPropertyHaveValue(openrowsetVariableProperty))
                {
                    selectedTableName = GetVariableValue<string>(openrowsetVariableProperty.Value.ToString());
                }
            }

            //Get upsert method
            UpsertMethod upsertMethod = UpsertMethod.Standard;
            var propUpsertMethod = ComponentMetaData.CustomPropertyCollection["UpsertMethod"];
            if (propUpsertMethod != null)
            {
                if (propUpsertMethod.Value != null)
                {
                    upsertMethod = (UpsertMethod)propUpsertMethod.Value;
                }
            }

            //Get whether inserting or updating
            var actionInsert = ComponentMetaData.CustomPropertyCollection["ActionInsert"];
            // These reads set the _runInserts and _runUpdates fields, not locals, so validation
            // leaves its values in the component state.
            if (actionInsert != null) if (actionInsert.Value != null) _runInserts = Convert.ToBoolean(actionInsert.Value);

            var actionUpdate = ComponentMetaData.CustomPropertyCollection["ActionUpdate"];
            if (actionUpdate != null) if (actionUpdate.Value != null) _runUpdates = Convert.ToBoolean(actionUpdate.Value);

            // Without a connection the destination metadata cannot be checked
            if (_connection == null)
            {
                // Without a connection the external metadata cannot be compared, so the design
                // time checks above are the only ones applied.
                return DTSValidationStatus.VS_ISVALID;
            }

            OracleTempTableHelper tempTableHelper = new OracleTempTableHelper(_connection, GetConnectionManager("OracleConnection"));

            List<string> metaDataToAdd = new List<string>();
            List<string> metaDataToRemove = new List<string>();

            IDTSInput100 input = ComponentMetaData.InputCollection[0];

            DataTable destinationMetaData = null;

            try
            {
                // A failure to read the destination schema, such as a missing table, marks the
                // component broken and shows the provider's message.
                destinationMetaData = GetDestinationSchemaTable(selectedTableName);
            }
            catch (Exception ex)
            {
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { 
					string.Format("An error occurred while trying to validate the destination table metadata. Error was '{0}'", ex.Message)});
                return DTSValidationStatus.VS_ISBROKEN;
            }

            Boolean okayToRun = false;

            // We must have a unique index or primary key defined when doing full merge updates
            // Otherwise Oracle will thrown an exception.
            if (upsertMethod == UpsertMethod.Standard && _runUpdates == true)
            {
                // In Standard mode with updates on, a destination without a unique index or
                // primary key fires an error. Validation still goes on to the column checks and
                // may still return valid.
                if (!tempTableHelper.DoesDestinationTableHaveUniqueIndexOrPrimaryKey(selectedTableName))
                {
                    this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { 
					        string.Format("Oracle requires any updates using join statements (which upsert uses) to include either a unique index or primary key on the destination table. The table {0} does not have a unique index or primary key and cannot be used for upsert.", selectedTableName)});
                }
            }

            // Compares each external column with the destination schema. Missing columns are
            // collected and reported as an error below; other mismatches only raise warnings.
            foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
            {
                DataRow[] results = destinationMetaData.Select("ColumnName = '" + column.Name.Replace("'", "''") + "'");
                if (!results.Any())
                {
                    metaDataToRemove.Add(column.Name);
                }
                else
                {
                    DataRow dr = results[0];

                    DataType dt = DataType.DT_EMPTY;
                    int len = 0;
                    int precision = 0;
                    int scale = 0;
                    int codepage = 0;
                    
                    Common.GetDtsTypeFromDataRecord(results[0], true, ref dt, ref len, ref precision, ref scale, ref codepage);

                    // A length warning is raised only for string columns whose stored length is
                    // larger than the destination's. For example, 100 stored against 50 in the
                    // table warns, while 50 against 100 is silent.
                    if (column.Length != len)
                    {
                        if (column.DataType == DataType.DT_STR || column.DataType == DataType.DT_WSTR)
                        {
                            if (column.Length > len)
                            {
                                // Set warning
                                base.ComponentMetaData.FireWarning(9, base.ComponentMetaData.Name,
                                String.Format("The external metadata column '{0}' has a length of {1} which does not match the length of {2} for the column in the destination table.", column.Name, column.Length, len),
                                string.Empty, 0);
                            }
                        }
                    }

                    // For numeric and decimal columns, the message parts name whichever of
                    // precision and scale differ. With precision 10 against 12 and scale 2 against
                    // 2, only the precision part appears; when both differ, the scale part is
                    // joined with "and".
                    if (column.DataType == DataType.DT_NUMERIC || column.DataType == DataType.DT_DECIMAL)
                    {
                        if (column.Precision != precision || column.Scale != scale) 
                        {
                            // Set warning
                            string precMessage = string.Empty;
                            string scaleMessage = string.Empty;
                            if (column.Precision != precision)
                            {
                                precMessage = String.Format("has a precision of {0} which does not match the precision of {1}", column.Precision, precision);
                            }
                            if (column.Scale != scale)
                            {
                                scaleMessage = String.Format("has a scale of {0} which does not match the scale of {1}", column.Scale, scale);

                                if (!string.IsNullOrEmpty(precMessage))
                                {
                                    scaleMessage = "and " + scaleMessage;
                                }
                            }

                            base.ComponentMetaData.FireWarning(9, base.ComponentMetaData.Name,
                                String.Format("The external metadata column '{0}' {1} {2} for the column in the destination table.", column.Name, precMessage, scaleMessage),
                                string.Empty, 0);

                        }
                    }
                }
            }
            
            // Columns missing from the destination make the component need new metadata, which
            // ReinitializeMetaData provides by removing them.
            if (metaDataToRemove.Count > 0)
            {
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { 
					string.Format("There are missing columns from the destination table '{0}'. These columns should be removed from the Upsert Destination metadata. The missing column(s) are '{1}'",
                    selectedTableName, 
                    string.Join(",", metaDataToRemove.ToArray()))});
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }


            // New destination columns only raise a warning, because the upsert can still run
            // without them. ReinitializeMetaData adds them when asked.
            foreach (string columnName in destinationMetaData.Rows.Cast<DataRow>().Select(a => a["ColumnName"].ToString()).ToList())
            {
                bool foundIt = false;
                foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 metaDataColumn in input.ExternalMetadataColumnCollection)
                {
                    if (metaDataColumn.Name.ToLower() == columnName.ToLower())
                    {
                        foundIt = true;
                        break;
                    }
                }

                if (!foundIt)
                {
                    metaDataToAdd.Add(columnName);
                }
            }

            if (metaDataToAdd.Count > 0)
            {
                base.ComponentMetaData.FireWarning(9, base.ComponentMetaData.Name, 
                    String.Format("There are new columns from the destination table '{0}' that should to be added to the Upsert Destination. The new column(s) are '{1}'",
                    selectedTableName, 
                    string.Join(",", metaDataToAdd.ToArray())),string.Empty, 0);
            }

            if (okayToRun)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // In row flag mode the identity mapping is compared with the EnabledIdentityInsert
            // setting, and a mismatch either way raises a warning.
            if (upsertMethod == UpsertMethod.RowFlagCompare)
            {
                // Check the column to make sure all the keys are id columns to execute a delete in the future
                List<ColumnMapping> colMaps = CreateColumnMappingsFromMetadata();

                if (colMaps != null)
                {
                    var useIdent = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["EnabledIdentityInsert"].Value);
                    // A column mapped to <ignore> does not count as a mapped identity column.
                    var identCol = colMaps.Where(a => a.IsDestinationIdentity == true
                                            && a.InputColumn != "<ignore>").FirstOrDefault();

                    if (identCol != null)
                    {
                        // A mapped identity column while identity insert is off.
                        if (!useIdent)
                        {
                            ComponentMetaData.FireWarning(9, ComponentMetaData.Name,
                                String.Format("The identity column '{0}' is mapped and 'Enable Identity Insert' set to false. This may cause errors during execution if you have not executed 'SET IDENTITY_INSERT {1} off' before executing Upsert Destination.",
                                identCol.DestinationColumn, selectedTableName), string.Empty, 0);
                        }
                    }
                    else
                    {
                        // Identity insert is on but no identity column is mapped.
                        if (useIdent)
                        {
                            ComponentMetaData.FireWarning(9, ComponentMetaData.Name,
                            String.Format("The 'Enable Identity Insert' property is set to true. This may cause errors during execution if '{0}' has an identity column and have not executed 'SET IDENTITY_INSERT {0} on'  before executing Upsert Destination or do not have an identity column defined on '{0}'.",
                           selectedTableName, selectedTableName), string.Empty, 0);
                        }
                    }

                }
            }

            // Make sure there are No data type issues (this is optional, will not break Oracle unless it is a truncation issue)
            foreach (IDTSVirtualInputColumn100 vCol in this.ComponentMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
            {
                // For each upstream column, this finds the selected input column with the same
                // lineage ID and checks its type against the external column it is mapped to.
                foreach (IDTSInputColumn100 inputCol in this.ComponentMetaData.InputCollection[0].InputColumnCollection)
                {
                    if (inputCol.LineageID == vCol.LineageID)
                    {
                        // An ExternalMetadataColumnID of 0 means the input column is not mapped,
                        // so there is nothing to compare.
                        if (inputCol.ExternalMetadataColumnID > 0)
                        {
                            IDTSExternalMetadataColumn100 theExternalColumn = this.ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.Cast<IDTSExternalMetadataColumn100>().Where(a => a.ID == inputCol.ExternalMetadataColumnID).FirstOrDefault();

                            if (theExternalColumn != null)
                            {
                                // A type warning is raised only when ShouldWarnAboutDataType says
                                // so. Otherwise, for string pairs, the external length is compared
                                // with the input length.
                                if (theExternalColumn.DataType != inputCol.DataType && ShouldWarnAboutDataType(theExternalColumn.DataType, inputCol.DataType))
                                {
                                    // Set warning
                                    base.ComponentMetaData.FireWarning(9, base.ComponentMetaData.Name,
                                    String.Format("The columns for the mapping of {0} to {1} contains different data types. This may cause errors.", inputCol.Name, theExternalColumn.Name),
                                    string.Empty, 0);
                                }
                                // Check to see if the length is bigger in the external component than incoming data
                                else if (theExternalColumn.DataType == DataType.DT_STR || theExternalColumn.DataType == DataType.DT_WSTR)
                                {
                                    if (inputCol.DataType == DataType.DT_STR || inputCol.DataType == DataType.DT_WSTR)
                                    {
                                        // An input of 200 characters into an external column of
                                        // 100 warns of truncation. The reverse is silent.
                                        if (theExternalColumn.Length < inputCol.Length)
                                        {
                                            // Set warning
                                            base.ComponentMetaData.FireWarning(9, base.ComponentMetaData.Name,
                                            String.Format("The length of external metadata column {0} is {1}. This is less than the length of the input column {2} of {3}. This will most likely cause truncation errors.", 
                                            theExternalColumn.Name, theExternalColumn.Length, inputCol.Name, inputCol.Length),
                                            string.Empty, 0);
                                        }
                                    }
                                }
                            }


                        }
                        // Each lineage ID matches at most one input column, so the search stops at
                        // the first match.
                        break;
                    }
                }
            }
            

            // The base validation runs only when none of the checks above has returned early.
            return base.Validate();
        }

        /// <summary>
        /// Returns false when either type is DT_STR or DT_WSTR, and true only when both are
        /// non-string. For example, DT_STR with DT_WSTR gives false, DT_I4 with DT_WSTR gives
        /// false, and DT_I4 with DT_I8 gives true. Validate calls it only for pairs that differ, so
        /// string conversions never cause a warning.
        /// </summary>
        private bool ShouldWarnAboutDataType(DataType dt1, DataType dt2)
        {
            // DT_STR -> DT_WSTR no warning
            if (dt1 == DataType.DT_STR)
            {
                // DT_STR to DT_WSTR.
                if (dt2 == DataType.DT_WSTR)
                    return false;
            }
            else if (dt1 != DataType.DT_STR && dt1 != DataType.DT_WSTR)
            {
                // A non-string external type with a string input.
                if (dt2 == DataType.DT_STR || dt2 == DataType.DT_WSTR)
                    return false;
            }

            if (dt2 == DataType.DT_STR)
            {
                // DT_WSTR to DT_STR.
                if (dt1 == DataType.DT_WSTR)
                    return false;
            }
            else if (dt2 != DataType.DT_STR && dt2 != DataType.DT_WSTR)
            {
                // A string external type with a non-string input.
                if (dt1 == DataType.DT_STR || dt1 == DataType.DT_WSTR)
                    return false;
            }

            // Reached only when neither type is a string type.
            return true;
        }
        #endregion

        #region Overridden SetupComponent process

        /// <summary>
        /// The name of the component that appears in SSIS
        /// </summary>
        protected override string InitialName
        {
            get { return "TF Oracle Upsert Destination"; }
        }


        /// <summary>
        /// The description of the component
        /// </summary>
        protected override string InitialDescription
        {
            get { return "Oracle Upsert provides Upsert functionality into an Oracle table"; }
        }

        /// <summary>
        /// Setup the component inputs, outputs, properties
        /// </summary>
        protected override void SetupComponent()
        {
            // Options
            ComponentMetaData.UsesDispositions = true;

            // Contact Info
            ComponentMetaData.ContactInfo = "TF Oracle Upsert Destination;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example";

            // Create the connection(s)
            IDTSRuntimeConnection100 connMetaData = ComponentMetaData.RuntimeConnectionCollection.New();
            // SetupForExecute, ValidateDesignTimeSettings, AcquireConnections and every command
            // look up the runtime connection by this name, so it must not change.
            connMetaData.Name = "OracleConnection";
            connMetaData.Description = "Connection to the oracle destination database";
            

            // Create the properties
            CreateCustomProperties();

            // Setup the input
            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "Oracle Upsert Input";
            // Marking the input as having side effects matters because the component has no
            // regular outputs of its own and writes to the database.
            input.HasSideEffects = true;
            input.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            // Turns on the external metadata columns that ReinitializeMetaData and Validate
            // compare with the destination schema.
            input.ExternalMetadataColumnCollection.IsUsed = true;

            // Create an error output
            this.AddErrorOutput("Error Output", ComponentMetaData.InputCollection[0].ID, 1);

            // Being the column added to OutputCollection[0], the ErrorDescription column is the
            // one SetupForExecute finds by name to get the error column index for the bulk writer.
            IDTSOutputColumn100 errorColumn = this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorColumn.Name = "ErrorDescription";
            errorColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            ComponentMetaData.UsesDispositions = true;
            // Asks the runtime to validate against the external metadata, which Validate compares
            // with the live destination table.
            ComponentMetaData.ValidateExternalMetadata = true;

        }

        /// <summary>
        /// Used to process an input column after it has been initialized.
        /// </summary>
        /// <param name="currentInputColumn"></param>
        /// <param name="usageType"></param>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Used to validate a particular usage type (eg: cannot convert DT_WSTR to DT_STR)
        /// </summary>
        /// <param name="virtualInputColumn"></param>
        /// <param name="usageType"></param>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Process buffer when default output is connected to downstream component
        /// </summary>
        /// <param name="inputId"></param>
        /// <param name="buffer"></param>
        /// <exception cref="PipelineComponentHResultException"></exception>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // For each buffer: run the before script, stage the rows, merge them into the live
            // table, count them, mark success, then run the after script. Any exception along the
            // way rolls back the internal transaction, clears the temp table and is rethrown.
            try
            {
                // The before script runs outside this method's merge work and only when the
                // internal transaction is turned off. See ExecuteScript.
                ExecuteBeforeScript();

                // Reset for each buffer, so that a failure in this buffer leaves CommitTransaction
                // with nothing to commit.
                _bulkCopySuccessful = false;
                // Without row flag settings the bulk writer gets 0 as the output ID. In row flag
                // mode it gets the ID of the error output.
                if (_mRowFlagColumnSettings == null) _bulkWriter.Run(buffer, 0);
                else
                {
                    _bulkWriter.Run(buffer, ComponentMetaData.OutputCollection[0].ID);
                }

                // At this point the buffer's rows are in the temp table, and the generated
                // statements move them into the live table.
                SendDataToDestination();

                // Log row count increase performance counter
                ComponentMetaData.IncrementPipelinePerfCounter(103U, (uint)buffer.RowCount);

                // Set only after the merge has succeeded. The after script runs after this point.
                _bulkCopySuccessful = true;

                // An after-script failure that is set to stop the component lands in the catch
                // below, like any merge failure.
                ExecuteAfterScript();
            }
            catch (Exception)
            {
                // The upsert failed. We need to make sure any existing transaction rolls back

                // If we have an existing transaction, and the connection is not null, we need to rollback
                if (!_isPackageUsingTransaction && _transaction != null)
                {
                    try
                    {
                        // A failed rollback is only logged, so the original exception is still the
                        // one rethrown.
                        _transaction.Rollback();
                    }
                    catch (Exception ex)
                    {
                        bool cancel = false;
                        ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Could not rollback transaction. Error was {0}", ex.Message), string.Empty, 0, ref cancel);
                    }
                }

                // Truncate swallows its own errors. Dropping the temp table can still fail, and
                // that failure is only logged.
                try
                {
                    // Delete it
                    TruncateTable(_commandTimeout);

                    // The temp table is dropped here on failure. PostExecute drops it again on the
                    // normal path.
                    _tempTableHelper.DeleteTempTable();
                }
                catch (Exception ex)
                {
                    bool cancel = false;

                    ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Could not delete temp table '{0}'. Error was {1}", _tempTableHelper.TempTableName, ex.Message), string.Empty, 0, ref cancel);

                }

                // This will be caught farther up the chain
                throw;
            }
        }

        /// <summary>
        /// Upserts the data to the destination database
        /// </summary>
        private void SendDataToDestination()
        {
            // sqlName records which step is running, so that the wrapped exception names the
            // failed statement. It stays empty while the statements are being built.
            bool cancel = false;
            string sqlName = string.Empty;

            long rowsUpdated = 0;
            long rowsInserted = 0;

            // In row flag mode, updates and deletes run only when at least one mapping is a key.
            // For example, with no key mapped, only the insert runs for every buffer.
            if (_mRowFlagColumnSettings != null)
            {
                _runUpdates = _mRowFlagColumnSettings.IsKeyDefined;
                _runDeletes = _mRowFlagColumnSettings.IsKeyDefined;
            }

            try
            {
                // We have to create the statements because the table name is parameterized

                // Statment for upserting into
                var useIdent = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["EnabledIdentityInsert"].Value);

                // The statements are built again for every buffer from the cached table name,
                // mappings and settings, and each one is logged before it runs.
                string insertStatement = _tempTableHelper.GetTempTableToLiveTableInsertStatement(_selectedTableName, _columnMappings, useIdent, _mRowFlagColumnSettings);
                ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Insert Statement: {0}", insertStatement), string.Empty, 0, ref cancel);
                string updateStatement = _tempTableHelper.GetTempTableToLiveTableUpdateStatement(_selectedTableName, _columnMappings, _columnUpdateMappings, _updateMethod, _postUpdateColumn, _mRowFlagColumnSettings);
                ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Update Statement: {0}", updateStatement), string.Empty, 0, ref cancel);
                string deleteStatement = _tempTableHelper.GetTempTableToLiveTableDeleteStatement(_selectedTableName, _columnMappings, _mRowFlagColumnSettings);
                ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Delete Statement: {0}", deleteStatement), string.Empty, 0, ref cancel);

                // An empty update statement skips the update even when updates are enabled. The
                // single & evaluates both operands, which gives the same result as && here.
                if (updateStatement.Length > 0 & _runUpdates)
                {
                    sqlName = "Update SQL Statement";
                    ComponentFireInformation(0, ComponentMetaData.Name, "Executing Update Statement", string.Empty, 0, ref cancel);
                    // Set our command
                    DbCommand cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), updateStatement, _connection, _commandTimeout);
                    // A command is enlisted in the internal transaction only when the component
                    // began one. Otherwise it runs under the package's transaction scope or with
                    // none.
                    if (!_isPackageUsingTransaction && !_turnOffInternalTransaction)
                    {
                        cmd.Transaction = _transaction;
                    }
                    // The row count returned by the provider becomes this buffer's update count.
                    // SetInsertAndUpdateProperties may not publish it, depending on the update
                    // method.
                    rowsUpdated = cmd.ExecuteNonQuery();
                }

                // The insert runs after the update and before the delete, all from the same temp
                // table contents.
                if (_runInserts)
                {
                    sqlName = "Insert SQL Statement";
                    ComponentFireInformation(0, ComponentMetaData.Name, "Executing Insert Statement", string.Empty, 0, ref cancel);
                    DbCommand cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), insertStatement, _connection, _commandTimeout);
                    if (!_isPackageUsingTransaction && !_turnOffInternalTransaction)
                    {
                        cmd.Transaction = _transaction;
                    }
                    // ExecuteNonQuery's affected row count is added to the running insert total.
                    rowsInserted = cmd.ExecuteNonQuery();
                }
                
                // The delete command is assigned _transaction directly, which is null when the
                // component did not begin a transaction.
                if (_runDeletes)
                {
                    sqlName = "Delete Sql Statement";
                    ComponentFireInformation(0, ComponentMetaData.Name, "Executing Delete Statement", string.Empty, 0, ref cancel);
                    DbCommand cmd1 = Common.GetCommand(GetConnectionManager("OracleConnection"), deleteStatement, _connection, _commandTimeout);
                    cmd1.Transaction = _transaction;
                    cmd1.ExecuteNonQuery();
                }
                

                // Truncate temp table
                sqlName = "Truncate Temp Table";

                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Truncate Temp Table'", string.Empty, 0, ref cancel);

                // The temp table is emptied after the three statements, so the next buffer starts
                // with no staged rows.
                TruncateTable(_commandTimeout);
                sqlName = "Rebuild indexes";
                ComponentFireInformation(0, ComponentMetaData.Name,
                    "Executing 'Rebuild Indexes'",
                    string.Empty, 0, ref cancel);

                // Does nothing unless Rebuild Temp Table Indexes is set.
                RebuildIndexes(_commandTimeout);

                // Set Insert/Update property
                SetInsertAndUpdateProperties(rowsUpdated, rowsInserted);
            }
            catch (Exception ex)
            {
                // Check for some common messages
                if (sqlName.Length > 0)
                {
                    // Replaces the original exception with a plain Exception that keeps only its
                    // message, prefixed with the step name. ProcessBuffer's catch then rolls back
                    // and rethrows it.
                    throw new Exception(
                        "Failed running '" + sqlName + "'. Error message was '" + ex.Message + "'");
                }
                else
                {
                    throw new Exception("Failed during sending data to destination: " + ex.Message);
                }
            }
        }

        /// <summary>
        /// An empty or null script is skipped. A failure stops the component only when its fail
        /// flag is set, and otherwise becomes a warning so the buffer is still processed.
        /// </summary>
        private void ExecuteBeforeScript()
        {
            try
            {
                if (String.IsNullOrEmpty(_beforeScript) == false)
                {
                    ExecuteScript(_beforeScript);
                }
            }

            catch (Exception ex)
            {
                // The error event carries the script text and the provider message. The HResult
                // exception then reaches ProcessBuffer's catch, which rolls back.
                if (_failIfBeforeScriptFails)
                {
                    bool cancel = false;

                    base.ErrorSupport.FireErrorWithArgs(-1073548540,
                        out cancel,
                        new object[] { String.Format(
						"The before script of '{0}' failed with the following error message: {1}", _beforeScript, ex.Message) });

                    throw new PipelineComponentHResultException(-1071607563);
                }
                else
                {
                    // The format arguments are reversed, so placeholder {1} is the script and {0}
                    // is the message.
                    base.FireWarning(String.Format("The before script '{1}' failed with the following error message '{0}'", ex.Message, _beforeScript));
                }
            }
        }

        /// <summary>
        /// Same handling as the before script, using the after script and its own fail flag.
        /// </summary>
        private void ExecuteAfterScript()
        {
            try
            {
                if (String.IsNullOrEmpty(_afterScript) == false)
                {
                    ExecuteScript(_afterScript);
                }
            }

            catch (Exception ex)
            {
                if (_failIfAfterScriptFails)
                {
                    bool cancel = false;

                    base.ErrorSupport.FireErrorWithArgs(-1073548540,
                        out cancel,
                        new object[] { String.Format(
						"The after script of '{0}' failed with the following error message: {1}", _afterScript, ex.Message) });

                    throw new PipelineComponentHResultException(-1071607563);
                }
                else
                {
                    base.FireWarning(String.Format("The after script '{1}' failed with the following error message '{0}'", ex.Message, _afterScript));
                }
            }
        }


        /// <summary>
        /// Scripts run on the shared connection with no transaction assigned. That is why they are
        /// refused while the internal transaction is on: they would run outside the component's
        /// transaction.
        /// </summary>
        private void ExecuteScript(string script)
        {
            // Scripts only run when the internal transaction is turned off
            if(_turnOffInternalTransaction == false)
            {
                ComponentFireInformation(0, ComponentMetaData.Name, String.Format("Transaction are turned on. Will not executing script '{0}'", script), "", 0, ref _cancel);
                return;
            }

            // The script text goes into the information event in full before it is executed.
            ComponentFireInformation(0, ComponentMetaData.Name, String.Format("Executing Script '{0}'", script), "", 0, ref _cancel);

            Common.GetCommand(GetConnectionManager("OracleConnection"),
                script,
                _connection, _commandTimeout).ExecuteNonQuery();
        }

        /// <summary>
        /// Empties the temp table under its name without the schema part, inside the internal
        /// transaction when there is one. Every exception is swallowed, so a failed truncate never
        /// stops the buffer or the cleanup.
        /// </summary>
        private void TruncateTable(int commandTimeout)
        {
            try
            {
                // The local is not used again; the command below reads the name from the helper.
                string stagingTable = _tempTableHelper.TempTableName;

                // GetTableWithoutSchema removes the schema part of the temp table name before it
                // goes into the truncate statement.
                DbCommand truncCommand = Common.GetCommand(GetConnectionManager("OracleConnection"), String.Format(@"truncate table {0}", _tempTableHelper.GetTableWithoutSchema(stagingTable)), _connection, commandTimeout);
                if (!_isPackageUsingTransaction && !_turnOffInternalTransaction)
                {
                    truncCommand.Transaction = _transaction;
                }
                truncCommand.ExecuteNonQuery();
            }
            catch { }
        }

        /// <summary>
        /// Rebuild the temp table indexes
        /// </summary>
        /// <param name="commandTimeout"></param>
        private void RebuildIndexes(int commandTimeout)
        {
            // Index rebuilds are opt-in, because they run after every buffer.
            if (_rebuildIndexes == false)
            {
                return;
            }

            // Each rebuild statement from the helper is logged and then run in order. A failure
            // propagates to SendDataToDestination and is reported as the Rebuild indexes step.
            if (_tempTableHelper.IndexRebuilds.Any())
            {
                foreach (string statement in _tempTableHelper.IndexRebuilds)
                {
                    base.FireInformation(0, ComponentMetaData.Name, statement);

                    DbCommand cmd1 = Common.GetCommand(GetConnectionManager("OracleConnection"), statement, _connection, commandTimeout);
                    if (!_isPackageUsingTransaction && !_turnOffInternalTransaction)
                    {
                        cmd1.Transaction = _transaction;
                    }
                    cmd1.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Sets the insert and update properties
        /// NOTE not useful updated rows using bulk updates
        /// </summary>
        /// <param name="updatedRows">The updated rows.</param>
        /// <param name="insertedRows">The inserted rows.</param>
        private void SetInsertAndUpdateProperties(long updatedRows, long insertedRows)
        {
            // Adds this buffer's counts to the running totals and writes them to the configured
            // variables. Any failure fires an error but does not throw, so the merge that already
            // succeeded stands.
            try
            {
                // Add our rows
                _currentRowsInserted += insertedRows;
                _currentRowsUpdated += updatedRows;

                var insertRowsCounter = ComponentMetaData.CustomPropertyCollection["InsertRowsCountVariable"];
                var updateRowsCounter = ComponentMetaData.CustomPropertyCollection["UpdateRowsCountVariable"];

                // The insert variable is written after every buffer. With 100 rows inserted from
                // the first buffer and 50 from the second, it holds 100 and then 150.
                UpdateCounterVariable(insertRowsCounter, _currentRowsInserted);

                var updateMethod = (UpsertUpdateMethod)ComponentMetaData.CustomPropertyCollection["UpdateMethod"].Value;
                var upsertMethod = (UpsertMethod)ComponentMetaData.CustomPropertyCollection["UpsertMethod"].Value;

                // The update variable is skipped only for BulkUpdate in Standard mode. In row flag
                // mode it is written whatever the update method.
                if (updateMethod != UpsertUpdateMethod.BulkUpdate || upsertMethod == UpsertMethod.RowFlagCompare)
                {
                    UpdateCounterVariable(updateRowsCounter, _currentRowsUpdated);
                }
            }
            catch (Exception ex)
            {
                // The error goes through the shared _cancel flag, not a local one.
                ErrorSupport.FireErrorWithArgs(-1073548540, out _cancel, new object[] { "Could not update insert or update row count property: " + ex.Message });
            }

        }

        /// <summary>
        /// Updates the SSIS counter variable with a new value
        /// </summary>
        /// <param name="rowCounterVariableNameProperty">The row counter variable name property.</param>
        /// <param name="count">The count.</param>
        private void UpdateCounterVariable(IDTSCustomProperty100 rowCounterVariableNameProperty, long count)
        {
            // An empty name and the placeholder text <Select Variable> both mean no variable was
            // chosen, so nothing is set.
            if (!string.IsNullOrEmpty(rowCounterVariableNameProperty.Value.ToString()) && rowCounterVariableNameProperty.Value.ToString() != "<Select Variable>")
            {
                SetVariable(rowCounterVariableNameProperty.Value.ToString(), count);
            }
        }

        /// <summary>
        /// Do not allow Upsert Destination to be de-allocated
        /// </summary>
        /// <param name="inputId"></param>
        protected override void FinalizeInput(int inputId) { }

        #endregion

        #region Overridden Not Implemented Methods

        /// <summary>
        /// Deletes the input.
        /// </summary>
        /// <param name="inputID">The input ID.</param>
        public override void DeleteInput(int inputID)
        {
            // Defers to the base class's PreventDeleteInput. Validate requires the single input
            // that SetupComponent creates.
            PreventDeleteInput();
        }
        /// <summary>
        /// Deletes the output.
        /// </summary>
        /// <param name="outputID">The output ID.</param>
        public override void DeleteOutput(int outputID)
        {
            PreventDeleteOutput();
        }

        /// <summary>
        /// Inserts the input.
        /// </summary>
        /// <param name="insertPlacement">The insert placement.</param>
        /// <param name="inputID">The input ID.</param>
        /// <returns></returns>
        public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputID)
        {
            // Defers to PreventInsertInput. If that returns instead of throwing, null is handed
            // back to the caller.
            PreventInsertInput();
            return null;
        }

        /// <summary>
        /// Inserts the output.
        /// </summary>
        /// <param name="insertPlacement">The insert placement.</param>
        /// <param name="outputID">The output ID.</param>
        /// <returns></returns>
        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            // Defers to PreventInsertOutput and returns null in the same way.
            PreventInsertOutput();
            return null;
        }

        #endregion

        #region Overridden PostExecute process

        /// <summary>
        /// Commits first, then disposes the bulk writer and drops the temp table, so the commit
        /// happens while the staging objects still exist.
        /// </summary>
        public override void PostExecute()
        {
            // Commit our transaction
            CommitTransaction();

            // Clean up buffers
            if (_bulkWriter != null)
            {
                // The writer is null when SetupForExecute could not load the destination schema.
                _bulkWriter.Dispose();
            }

            // Drop the temp table
            _tempTableHelper.DeleteTempTable();

            // The drop statement is logged after the drop, from the helper's
            // DeleteTempTableStatement.
            ComponentFireInformation(0, ComponentMetaData.Name, "Drop Temp Table Statement: " + _tempTableHelper.DeleteTempTableStatement, string.Empty, 0, ref _cancel);

            // Resume base
            base.PostExecute();
        }

        /// <summary>
        /// Commits only the transaction this component began, and only when the last buffer
        /// processed set _bulkCopySuccessful.
        /// </summary>
        private void CommitTransaction()
        {
            bool cancel = false;
            // All three conditions must hold: no package transaction, internal transaction not
            // turned off, and the last buffer merged.
            if (!_isPackageUsingTransaction && _turnOffInternalTransaction == false && _bulkCopySuccessful == true)
            {
                ComponentFireInformation(0, ComponentMetaData.Name, "Committing Transaction", string.Empty, 0, ref cancel);
                _transaction.Commit();
            }
        }

        #endregion


        #region Overridden Upgrade process

        /// <summary>
        /// Upgrades old versions of the component to current version
        /// The version is upgraded for every new release, even if there is no structural change to the component, in order to keep the version of every component the same.
        /// </summary>
        /// <param name="version">The version.</param>
        protected override void UpgradeComponent(int version)
        {
            // get the latest version of the pipeline
            int latestversion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(this.GetType(),
               typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;

            // the version stored in the component metadata
            int currentVersion = this.ComponentMetaData.Version;

            // upgrade to a more recent version of the component
            if (latestversion != currentVersion)
            {
                // version 2 added bulkcopybatchsize
                if (currentVersion <= 1)
                {
                    // Each step adds the properties that versions after the stored one introduced,
                    // and the steps add up. A component stored at version 2 gets the script
                    // properties and the rebuild property; one at version 1 also gets
                    // BulkCopyBatchSize.
                    CreateCustomProperty<Int32>("BulkCopyBatchSize", "The number of records processed per batch during the bulk copy process. 500 is the default. 0 is unlimited.", 500, String.Empty, true);
                }

                // version 3 added before and after script
                if (currentVersion <= 2)
                {
                    // The names and defaults must match CreateCustomProperties, because
                    // SetupForExecute reads these properties by exact name.
                    this.CreateCustomProperty<string>(
                        "Before Script",
                        "The sql script to run before each buffer is processed.",
                        String.Empty,
                        String.Empty,
                        true);

                    this.CreateCustomProperty<string>(
                        "After Script",
                        "The sql script to run after each buffer is processed.",
                        String.Empty,
                        String.Empty,
                        true);
                    this.CreateCustomProperty<bool>("Fail Component If After Script Throws Exception",
                        "Set to true if you want the component to fail if the after script throws an exception.",
                        false,
                        String.Empty,
                        true);
                    this.CreateCustomProperty<bool>("Fail Component If Before Script Throws Exception",
                        "Set to true if you want the component to fail if the before script throws an exception.",
                        false,
                        String.Empty,
                        true);
                }

                // rebuild of temp table indexes
                if (currentVersion <= 3)
                {
                    // Added for components stored at version 3 or lower.
                    this.CreateCustomProperty<bool>("Rebuild Temp Table Indexes",
                        "Set to true if you want the component to rebuild temp table indexes after each buffer.",
                        false,
                        String.Empty,
                        true);
                }
            }

            // Written whether or not any step ran, so the stored version always ends equal to
            // CurrentVersion in the class attribute.
            ComponentMetaData.Version = latestversion;
        }

        #endregion


        /// <summary>
        /// The shared connection is exposed so that code holding this component, such as the bulk
        /// writer given it in Initialize, can reach it.
        /// </summary>
        public DbConnection Connection
        {
            get { return _connection; }
        }

        /// <summary>
        /// Null whenever the component did not begin its own transaction.
        /// </summary>
        public DbTransaction Transaction
        {
            get { return _transaction; }
        }

        public bool UsingExternalTransaction
        {
            get { return _packageUsingTransaction; }
        }

        /// <summary>
        /// Empty until SetupForExecute has created the temp table.
        /// </summary>
        public string TempTableName => _tempTableName;

        #region Wrapper methods

        /// <summary>
        /// Wrapper method to component meta data fire info
        /// </summary>
        public void ComponentFireInformation(int informationCode,
            string subComponent,
            string description,
            string helpFile,
            int helpContext,
            ref bool fireAgain)
        {
            // Public pass-through, so collaborators holding this component can raise information
            // events through its metadata.
            base.ComponentMetaData.FireInformation(informationCode,
                subComponent,
                description,
                helpFile,
                helpContext,
                ref fireAgain);
        }

        /// <summary>
        /// The BufferTypeToDataRecordType method returns the data type of the class that is represented by the data value passed in as a parameter.
        /// </summary>
        public Type BufferTypeToDataRecordType(DataType type)
        {
            // Forwards unchanged to the pipeline's static mapping for callers that hold only this
            // instance.
            return Microsoft.SqlServer.Dts.Pipeline.PipelineComponent.BufferTypeToDataRecordType(type);
        }

        /// <summary>
        /// ConvertBufferDataTypeToFitManaged. This method converts a String from the Buffer Data Type in the IDTSPipeLine interface to the ADO.NET compatible type. 
        /// Use this in your destination to modify the data type so that the value can be parsed with the DataReader object.
        /// </summary>
        public DataType ConvertBufferDataTypeToFitManaged(DataType dt, ref bool isLong)
        {
            // Forwards unchanged. isLong is set by the pipeline method and passed back through the
            // ref parameter.
            return Microsoft.SqlServer.Dts.Pipeline.PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, ref isLong);
        }
        #endregion

        #region Public properties

        /// <summary>
        /// Reads CommandTimeout each time it is called, unlike the _commandTimeout field, which is
        /// cached once in SetupForExecute.
        /// </summary>
        public int Timeout
        {
            get { return Convert.ToInt32(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "CommandTimeout").Value); }
        }

        /// <summary>
        /// Reads BulkCopyBatchSize each time it is called. This class never reads that property
        /// anywhere else.
        /// </summary>
        public int BatchSize
        {
            get { return Convert.ToInt32(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "BulkCopyBatchSize").Value); }
        }

        /// <summary>
        /// Returns the DestinationTableName property as stored, even in TableFromVariable mode,
        /// where the table actually used comes from the variable.
        /// </summary>
        public string DestinationTableName
        {
            get { return Convert.ToString(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "DestinationTableName").Value); }
        }

        #endregion
    }
}
