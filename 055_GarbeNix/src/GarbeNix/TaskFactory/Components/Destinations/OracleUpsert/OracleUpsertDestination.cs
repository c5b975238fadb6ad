/*
 * Upserts pipeline rows into an Oracle table by staging them in a temp table and then running
 * update, insert and delete statements from that temp table against the live table.
 * AcquireConnections opens the shared DbConnection. Validate and ReinitializeMetaData compare the
 * external metadata columns with the destination schema, which they read through a zero-row
 * select. SetupForExecute must run before any buffer arrives: it copies the custom properties into
 * fields, builds the column mappings, creates the temp table through OracleTempTableHelper, may
 * begin an internal transaction and prepares a PipelineBufferDataReader. ProcessBuffer then hands
 * each buffer to that reader, runs the statements, truncates the temp table and updates the row
 * count variables. PostExecute commits the internal transaction and drops the temp table.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    #region Namespaces

    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Data;
    using System.Data.Common;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using InputCaching;
    using System.ComponentModel;

    #endregion


    /// <summary>
    /// OracleUpsertDestination
    /// </summary>
    [DtsPipelineComponent(DisplayName = "TF Oracle Upsert Destination",
                            ComponentType = ComponentType.DestinationAdapter,
                            CurrentVersion = 4,
                            IconResource = "GarbeNix.TaskFactory.Components.Resources.OracleDestination.ico",
                            UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert.OracleUpsertUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
                            LocalizationType = typeof(OracleUpsertDestination))]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class OracleUpsertDestination :
                                                ComponentBase
                                                , IExtendedPipelineComponent
    {
             #region Variables

        /// <summary>
        /// Connection opened by AcquireConnections and used by every command the component builds.
        /// It is null before acquisition and after ReleaseConnections, and ReinitializeMetaData and
        /// Validate skip all database checks while it is null.
        /// </summary>
        DbConnection OracleConn = null;
        /// <summary>
        /// Internal transaction, begun in SetupForExecute only when no external transaction was
        /// passed in and TurnOffInternalTransaction is false. CommitTransaction commits it;
        /// ProcessBuffer rolls it back on failure. Otherwise it stays null.
        /// </summary>
        DbTransaction OracleTrans = null;
        /// <summary>
        /// Returned by UsingExternalTransaction; nothing in this class assigns it, so it keeps its
        /// initial false.
        /// </summary>
        bool bUsingExternalTransaction = false;

        /// <summary>
        /// Built from metadata in SetupForExecute and passed to the temp table helper for the
        /// create, insert, update and delete statements. In RowFlagCompare mode its key flags also
        /// decide FormatOptions.IsEnabled.
        /// </summary>
        List<ColumnMapping> lColumnMappings = null;
        /// <summary>
        /// Mappings passed only to the update statement builder, next to the full column mappings.
        /// </summary>
        List<ColumnMapping> lUpdateMappings = null;

        /// <summary>
        /// Starts as Standard and is overwritten from the UpsertMethod property in SetupForExecute.
        /// It decides whether row-flag options are built.
        /// </summary>
        UpsertMethod upsertMethod = UpsertMethod.Standard;
        /// <summary>
        /// Has no initializer, so until SetupForExecute reads UpdateMethod it holds default value
        /// 0, which matches no named member (BulkUpdate is 1).
        /// </summary>
        UpsertUpdateMethod upsertUpdateMethod;
        /// <summary>
        /// Gates the delete statement in PerformUpsertAgainstLiveTable. The ActionInsert custom
        /// property is read into insertBool, not here. This field only becomes true in
        /// RowFlagCompare mode, or when properties.IsEnabled is true, so in Standard mode it stays
        /// false.
        /// </summary>
        bool ActionInsert = false;
        /// <summary>
        /// When true, no internal transaction is begun, commands run without one, and the before
        /// and after scripts are executed. When false, ExecuteScript skips both scripts.
        /// </summary>
        bool TurnOffInternalTransaction = false;

        /// <summary>
        /// Row-flag settings, created only in RowFlagCompare mode when RowFlagColumn has a value. A
        /// null value means no row-flag handling, and ProcessBuffer then passes output id 0 to the
        /// reader.
        /// </summary>
        FormatOptions properties = null;

        /// <summary>
        /// Reset and filled by GetDestinationTableSchemaAsDataTable. SetupForExecute only acts on
        /// that method's true or false result.
        /// </summary>
        DataTable DestinationTableSchema = null;

        /// <summary>
        /// Shared ref flag for information events. It is also the out cancel argument when the row
        /// count update fails.
        /// </summary>
        bool bRetryTimeout = false;
        /// <summary>
        /// Created in SetupForExecute only when the destination schema query succeeds. It owns the
        /// temp table name, the generated statements and the index rebuild list.
        /// </summary>
        OracleTempTableHelper tthelper;
        /// <summary>
        /// True when AcquireConnections received a non-null transaction. The internal transaction
        /// is then never begun, committed or rolled back, and commands are not bound to
        /// OracleTrans.
        /// </summary>
        bool bTransactionAcquired = false;

        /// <summary>
        /// Reader built in SetupForExecute, given each buffer in ProcessBuffer and disposed in
        /// PostExecute.
        /// </summary>
        PipelineBufferDataReader OracleBulkCopy;

        /// <summary>
        /// Reset to false at the start of each buffer and set to true only after its upsert
        /// succeeds. CommitTransaction commits only when the most recent buffer got that far.
        /// </summary>
        bool bProcessInputExecuted = false;
        /// <summary>
        /// Running total across all buffers, so the variable always receives the cumulative count,
        /// not the count of one buffer.
        /// </summary>
        long InsertRowsAffected = 0;
        /// <summary>
        /// Running total of update counts across buffers; it is written to a variable only under
        /// the conditions checked in FireRowsInsertedAndUpdatedEvent.
        /// </summary>
        long UpdateRowsAffected = 0;
        /// <summary>
        /// Seconds applied to every upsert, truncate, script and index rebuild command; per the
        /// property text, 0 means unlimited.
        /// </summary>
        int CommandTimeout = 0;

        /// <summary>
        /// When true, a failing before script fires an error and stops the buffer. When false, the
        /// failure is only a warning.
        /// </summary>
        bool FailComponentBeforeScriptThrowsException = false;
        /// <summary>
        /// Same choice as the before-script flag, for the script run after each buffer.
        /// </summary>
        bool FailComponentAfterScriptThrowsException = false;

        /// <summary>
        /// Enables RebuildTempTableIndexes after each buffer.
        /// </summary>
        bool RebuildIndexes = false;

        /// <summary>
        /// Gates the insert statement. It starts true and is set from the ActionInsert property by
        /// both Validate and SetupForExecute, except in RowFlagCompare mode, where SetupForExecute
        /// forces it true.
        /// </summary>
        bool insertBool = true;
        /// <summary>
        /// Gates the update statement. In RowFlagCompare mode PerformUpsertAgainstLiveTable
        /// replaces it with properties.IsEnabled on every buffer.
        /// </summary>
        bool updateBool = true;

        /// <summary>
        /// Passed to the update statement builder as the column that receives a value when a row is
        /// updated.
        /// </summary>
        string PostUpdateColumn = string.Empty;

        /// <summary>
        /// Table name resolved at execution time, either directly from DestinationTableName or from
        /// the variable named in OpenRowsetVariable.
        /// </summary>
        string _DestinationTableName = string.Empty;

        /// <summary>
        /// Null or empty means no script; SetupForExecute uses ?. so that an unset property gives
        /// null.
        /// </summary>
        string BeforeScript = string.Empty;
        string AfterScript = string.Empty;

        /// <summary>
        /// Copied from the helper after the temp table is created, and exposed through
        /// TempTableName.
        /// </summary>
        string _TempTableName = string.Empty;
        

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor Method
        /// </summary>
        public OracleUpsertDestination() { }

        /// <summary>
        /// Registers every custom property with its default value; SetupComponent calls it for new
        /// components. The names registered here are the exact keys that the other methods look up
        /// in CustomPropertyCollection, so a renamed or removed property breaks those lookups.
        /// UpgradeComponent adds the later properties (batch size, scripts, index rebuild) to
        /// packages saved at older versions.
        /// </summary>
        void SetupCustomProperties()
        {
            this.CreateCustomProperty("DestinationTableName",
                                                                                "The table where the data will be upserted",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("EnabledIdentityInsert",
                                                                                "Set to true if data will be inserted into the identity column.",
                                                                                false,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("DebugMode",
                                                                                "Set to true if extra debug information should be outputed.",
                                                                                false,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("InsertRowsCountVariable",
                                                                                "The name of the variable that will contain the number of rows inserted into the destination table (Does not work in BulkUpdate mode).",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("UpdateRowsCountVariable",
                                                                                "The name of the variable that will contain the number of rows updated in the destination table (Does not work in BulkUpdateMode).",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            // Read into the CommandTimeout field by SetupForExecute and read directly by the
            // Timeout property.
            this.CreateCustomProperty("CommandTimeout",
                                                                                "The number of seconds before a timeout error will occur in both the BulkCopy and the Merge statement execution. 0 is unlimited.",
                                                                                0,
                                                                                string.Empty,
                                                                                true);
            // Passing the enum's assembly-qualified type name lets the property hold
            // UpsertUpdateMethod values, which SetupForExecute and FireRowsInsertedAndUpdatedEvent
            // cast back to the enum.
            this.CreateCustomProperty("UpdateMethod",
                                                                                "The method in which to update the rows in the destination table.",
                                                                                UpsertUpdateMethod.BulkUpdate,
                                                                                typeof(UpsertUpdateMethod).AssemblyQualifiedName,
                                                                                true);
            this.CreateCustomProperty("ActionUpdate",
                                                                                "Set to true if updates will be executed against the destination table.",
                                                                                true,
                                                                                string.Empty,
                                                                                true);
            // Read into insertBool, not into the ActionInsert field; RowFlagCompare mode ignores
            // it.
            this.CreateCustomProperty("ActionInsert",
                                                                                "Set to true if inserts will be executed against the destination table.",
                                                                                true,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("PostUpdateColumn",
                                                                                "The name of the column that will receive an updated value when the update has occurred.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            // Besides controlling the transaction, this flag is the only switch that lets the
            // before and after scripts run.
            this.CreateCustomProperty("TurnOffInternalTransaction",
                                                                                "Set to true if the upsert internal database transaction should be turned off.",
                                                                                false,
                                                                                string.Empty,
                                                                                true);
            // The column named here must exist upstream; CheckComponent fails validation in
            // RowFlagCompare mode when it is empty or missing.
            this.CreateCustomProperty("RowFlagColumn",
                                                                                "The name of the column that contains the value of the row flag comparison.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            // SetupForExecute stores the four flag values in FormatOptions: insert in Value,
            // update in Prefix, delete in Format and reject in Suffix.
            this.CreateCustomProperty("RowFlagColumnInsertValue",
                                                                                "The value contained in the RowFlagColumn property to indicate an insert.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("RowFlagColumnDeleteValue",
                                                                                "The value contained in the RowFlagColumn property to indicate an update.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("RowFlagColumnRejectValue",
                                                                                "The value contained in the RowFlagColumn property to indicate an rejected row.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("RowFlagColumnUpdateValue",
                                                                                "The value contained in the RowFlagColumn property to indicate an update.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            // Table uses DestinationTableName directly. TableFromVariable reads the table name
            // from the variable named in OpenRowsetVariable.
            this.CreateCustomProperty("AccessMode",
                                                                                "The method in which to retrieve the name of the destination table.",
                                                                                UpsertAccessModeEnum.Table,
                                                                                typeof(UpsertAccessModeEnum).AssemblyQualifiedName,
                                                                                true);
            this.CreateCustomProperty("OpenRowsetVariable",
                                                                                "The name of the variable that contains the name of the destination table.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("UpsertMethod",
                                                                                "The method in which to execute the upsert methods.",
                                                                                UpsertMethod.Standard,
                                                                                typeof(UpsertMethod).AssemblyQualifiedName,
                                                                                true);
            // Read only through the BatchSize property; nothing else in this class uses it.
            this.CreateCustomProperty("BulkCopyBatchSize",
                                                                                "The number of records processed per batch during the bulk copy process. 500 is the default. 0 is unlimited.",
                                                                                500,
                                                                                string.Empty,
                                                                                true);
            // Runs through ExecuteScript, which runs nothing while the internal transaction is on.
            this.CreateCustomProperty("Before Script",
                                                                                "The sql script to run before each buffer is processed.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("After Script",
                                                                                "The sql script to run after each buffer is processed.",
                                                                                string.Empty,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("Fail Component If After Script Throws Exception",
                                                                                "Set to true if you want the component to fail if the after script throws an exception.",
                                                                                false,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("Fail Component If Before Script Throws Exception",
                                                                                "Set to true if you want the component to fail if the before script throws an exception.",
                                                                                false,
                                                                                string.Empty,
                                                                                true);
            this.CreateCustomProperty("Rebuild Temp Table Indexes",
                                                                                "Set to true if you want the component to rebuild temp table indexes after each buffer.",
                                                                                false,
                                                                                string.Empty,
                                                                                true);
            
        }

        /// <summary>
        /// Looks up the runtime connection named "OracleConnection", wraps its manager and acquires
        /// a DbConnection inside the given transaction. The three failure cases (missing runtime
        /// connection, unassigned manager, unusable connection) each fire an error event and throw
        /// an HResult exception, which stops the caller.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {

            // Recorded before any lookup, so the flag reflects this call even when acquisition
            // fails.
            bTransactionAcquired = (transaction != null);
            OracleConn = null;

            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // The collection indexer throws when no runtime connection has that name. The
                // catch turns this into an error event instead of an unexplained exception.
                runtimeConnection = base.ComponentMetaData.RuntimeConnectionCollection["OracleConnection"];
            }
            catch (Exception)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[]
                {
                    "OracleConnection"
                });
                throw new PipelineComponentHResultException(-1071611878);
            }
            IDTSConnectionManager100 connMgr = runtimeConnection.ConnectionManager;
            // A runtime connection can exist without an assigned manager; that case is reported
            // with the manager ID.
            if (connMgr == null)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[]
                {
                    runtimeConnection.ConnectionManagerID
                });
                throw new PipelineComponentHResultException(-1071611877);
            }
            try
            {
                ConnectionManager pmcConnectionManager = null;

                FireInformation(90, base.ComponentMetaData.Name, "Getting Connection Manager From IDTSConnectionManager");
                // DtsConvert.GetWrapper turns the native interface into the managed
                // ConnectionManager, so AcquireConnection can be called with the transaction
                // object.
                pmcConnectionManager = DtsConvert.GetWrapper(connMgr);

                FireInformation(90, base.ComponentMetaData.Name, "Getting DB Connection Manager From Connection Manager");
                // The as cast yields null when the manager returns an object that is not a
                // DbConnection, and that is treated as a failure.
                OracleConn = pmcConnectionManager.AcquireConnection(transaction) as DbConnection;
                if (OracleConn == null)
                {
                    bool cancel;
                    this.ErrorSupport.FireErrorWithArgs(-1071611874, out cancel, new object[] { "DBConnection", "Oracle Upsert Destination", pmcConnectionManager.CreationName });
                    // This throw happens inside the try, so the catch below also handles it. A
                    // null connection therefore fires the specific error and then the generic one.
                    throw new PipelineComponentHResultException(-1071611876);
                }
            }
            catch (Exception ex)
            {
                // Builds the message with the inner exception. Example: "timeout" with inner
                // "socket closed" becomes "timeout\n\nInner exception:socket closed".
                string ErrorMessage = ex.Message;
                if (ex.InnerException != null)
                {
                    ErrorMessage += "\n\nInner exception:" + ex.InnerException.Message;
                }

                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ErrorMessage });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// Closes the connection and then clears the field, so later Validate and
        /// ReinitializeMetaData calls skip their database checks until connections are acquired
        /// again.
        /// </summary>
        public override void ReleaseConnections()
        {
            if (OracleConn != null)
            {
                if (OracleConn != null)
                {
                    OracleConn.Close();
                }
                else
                {
                    this.ComponentMetaData.RuntimeConnectionCollection["OracleConnection"].ConnectionManager.ReleaseConnection(OracleConn);
                }
            }
            OracleConn = null;
        }

        /// <summary>
        /// Brings the input's external metadata columns in line with the destination table. Columns
        /// found only in the table are added as external columns. External columns the table lacks
        /// are removed, and their input columns are unmapped. Columns found in both take the
        /// table's type attributes when they differ. It needs an open connection and a resolvable
        /// table name, and does nothing without them.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            if (OracleConn == null)
                return;

            // The cast assumes AccessMode holds an UpsertAccessModeEnum. Any mode other than Table
            // resolves the name through the variable.
            var accessMode = (UpsertAccessModeEnum)ComponentMetaData.CustomPropertyCollection[@"AccessMode"].Value;
            var tableName = string.Empty;
            if(accessMode == UpsertAccessModeEnum.Table)
            {
                var customProperty = ComponentMetaData.CustomPropertyCollection[@"DestinationTableName"];
                if (MetadataHelpers.DoesPropertyHaveValue(customProperty))
                {
                    tableName = customProperty.Value.ToString();
                }
            }
            else
            {
                var customProperty = ComponentMetaData.CustomPropertyCollection[@"OpenRowsetVariable"];
                if (MetadataHelpers.DoesPropertyHaveValue(customProperty))
                {
                    // Convert.ToString turns a null variable value into an empty string, which the
                    // check below treats as no table.
                    tableName = Convert.ToString(GetVariableValue(customProperty.Value.ToString()));
                }
            }

            // no destination table? no metadata to even test
            if (string.IsNullOrEmpty(tableName))
                return;

            FireInformation(90, ComponentMetaData.Name, "Creating Oracle Temp Table Helper");

            var removedColumns = new List<string>();
            var addedColumns = new List<string>();

            // Schema rows are one per destination column, with ColumnName and the type details
            // used below. A failing query is not caught here.
            var schemaTable = GetDestinationTableSchema(tableName);

            var input = ComponentMetaData.InputCollection[0];

            // process removed columns
            var columnNames = schemaTable.Rows.Cast<DataRow>().Select(r => r["ColumnName"].ToString()).ToList();
            // Despite the list name, this collects destination columns that have no external
            // metadata column of the same name, compared case-insensitively through ToLower. They
            // are added as new external columns further down. Example: table columns ID, NAME,
            // NOTE and external columns Id, Name collect NOTE.
            foreach (var removedColumn in columnNames)
            {
                var columnFound = false;
                foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
                {
                    if (column.Name.ToLower() == removedColumn.ToLower())
                    {
                        columnFound = true;
                        break;
                    }
                }
                if (!columnFound)
                    removedColumns.Add(removedColumn);
            }

            // process added columns
            foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
            {
                // Quotes are doubled so that the name is a valid literal in the DataTable.Select
                // filter. Example: O'Neil becomes 'O''Neil'.
                var schemaRows = schemaTable.Select(
                                                        "ColumnName = '" + column.Name.Replace("'", "''") + "'"
                    );
                // External columns missing from the table go into addedColumns, which are removed
                // from the metadata below.
                if (!schemaRows.Any())
                {
                    addedColumns.Add(column.Name);
                    continue;
                }

                var dataRecord = schemaRows[0];
                // DT_WSTR is only the starting value; GetDtsTypeFromDataRecord overwrites all five
                // values through ref from the schema row.
                DataType dataType = DataType.DT_WSTR;
                var precision = 0;
                var scale = 0;
                var length = 0;
                var codePage = 0;
                var foundDifference = false;
                Common.GetDtsTypeFromDataRecord(dataRecord, true, ref dataType, ref length, ref precision, ref scale, ref codePage);

                // Rules for a difference: a different data type always counts. Length counts only
                // for DT_WSTR and DT_STR. Code page counts only for DT_STR. Precision and scale
                // count only for DT_NUMERIC and DT_DECIMAL. Example: a DT_I4 column whose length
                // differs keeps its metadata.
                if (column.DataType != dataType)
                    foundDifference = true;

                if (column.Length != length)
                {
                    // The test uses the column's current type, so a string length mismatch is
                    // caught even when the type is about to change.
                    if (column.DataType == DataType.DT_WSTR || column.DataType == DataType.DT_STR)
                    {
                        foundDifference = true;
                    }
                }

                if (column.DataType == DataType.DT_STR)
                {
                    if (column.CodePage != codePage)
                        foundDifference = true;
                }

                if (column.DataType == DataType.DT_NUMERIC || column.DataType == DataType.DT_DECIMAL)
                {
                    if (column.Precision != precision || column.Scale != scale)
                        foundDifference = true;
                }

                // On any difference, all five attributes are copied, so the external column then
                // matches the destination exactly.
                if (foundDifference)
                {
                    column.DataType = dataType;
                    column.Length = length;
                    column.Precision = precision;
                    column.Scale = scale;
                    column.CodePage = codePage;
                }
            }

            // modify column metadata
            // add new columns
            if (removedColumns.Count > 0 || addedColumns.Count > 0)
            {
                // remove columns
                if (removedColumns.Count > 0)
                {
                    // Each destination column that the metadata lacks becomes a new external
                    // column with the name and type attributes from its schema row.
                    foreach (var removedColumn in removedColumns)
                    {
                        var schemaRows = schemaTable.Select(
                                                                "ColumnName = '" + removedColumn.Replace("'", "''") + "'"
                            );
                        if (schemaRows.Any())
                        {
                            DataType dataType = DataType.DT_EMPTY;
                            var precision = 0;
                            var scale = 0;
                            var length = 0;
                            var codePage = 0;
                            var dataRecord = schemaRows[0];
                            var columnName = dataRecord["ColumnName"].ToString();
                            Common.GetDtsTypeFromDataRecord(dataRecord, true, ref dataType, ref length, ref precision, ref scale, ref codePage);

                            IDTSExternalMetadataColumn100 column = input.ExternalMetadataColumnCollection.New();
                            column.Name = columnName;
                            column.DataType = dataType;
                            column.Length = length;
                            column.Precision = precision;
                            column.Scale = scale;
                            column.CodePage = codePage;                            
                        }
                    }
                }

                // add columns
                if (addedColumns.Count > 0)
                {
                    // The virtual input is fetched once, because SetUsageType needs it for every
                    // column unmapped below.
                    IDTSVirtualInput100 vInput = input.GetVirtualInput();

                    foreach (var addedColumn in addedColumns)
                    {
                        var externalColumnName = addedColumn;
                        // This match is exact and case-sensitive, unlike the ToLower comparisons
                        // above. It still finds the column, because the names came from this same
                        // collection.
                        var externalColumn = input.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(c => c.Name == externalColumnName);
                        if (externalColumn != null)
                        {
                            // The input column that points at this external column is unmapped and
                            // set to ignored before the external column is removed, so no input
                            // column keeps a deleted external ID.
                            var inputColumn = FindInputColumnByExternalId(externalColumn.ID);
                            if (inputColumn != null)
                            {
                                inputColumn.ExternalMetadataColumnID = 0;
                                var returnCol = SetUsageType(input.ID, vInput, inputColumn.LineageID, DTSUsageType.UT_IGNORED);
                            }
                            input.ExternalMetadataColumnCollection.RemoveObjectByID(externalColumn.ID);
                        }
                    }
                }
            }

            // The base implementation runs after the edits above.
            base.ReinitializeMetaData();
        }

        /// <summary>
        /// Linear scan of the single input's columns; returns the first column mapped to the given
        /// external metadata ID, or null when none is.
        /// </summary>
        protected IDTSInputColumn100 FindInputColumnByExternalId(int columnId)
        {
            foreach (IDTSInputColumn100 col in this.ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                if (col.ExternalMetadataColumnID == columnId)
                    return col;
            }
            return null;
        }

        /// <summary>
        /// Runs a zero-row select against the table through OracleConn and returns the reader's
        /// schema table. The table name is placed into the SQL exactly as given, so it can include
        /// a schema prefix. Exceptions from the query propagate: Validate catches them,
        /// ReinitializeMetaData does not.
        /// </summary>
        private DataTable GetDestinationTableSchema(string tableName)
        {

            DataTable schemaTable = new DataTable();

            var cm = GetConnectionManager("OracleConnection");

            var tQuery = $"select * from {tableName} where 1=0";

            var cmd = Common.GetCommand(cm, tQuery, OracleConn, 0);
            // SchemaOnly with KeyInfo asks the provider for column and key details without
            // fetching data; the where 1=0 also guarantees an empty result.
            var dataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo);

            schemaTable = dataReader.GetSchemaTable();

            // The reader is closed before returning, so the shared connection is free for the next
            // command.
            dataReader.Close();

            return schemaTable;
        }

        /// <summary>
        /// Fills DestinationTableSchema with the result of the query.
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        private bool GetDestinationTableSchemaAsDataTable(string query)
        {
            // Reinitialize DestinationTableSchema
            try
            {
                // Resetting first means that a failed fill leaves an empty table, not the previous
                // schema.
                DestinationTableSchema = new DataTable();
                var ds = new DataSet();

                // Uses a connection from GetConnection instead of the OracleConn field.
                var conn = GetConnection(null, "OracleConnection", false);

                DbCommand cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), query, conn, 0);

                OracleBulkCopyWrapper wrapper = new OracleBulkCopyWrapper(conn);

                var length = wrapper.CreateDataAdapter(cmd).Fill(ds);

                // True only when Fill produced at least one table. Even a zero-row result gives a
                // table with its columns.
                if (ds.Tables.Count > 0)
                {
                    DestinationTableSchema = ds.Tables[0];
                    return true;
                }

            }
            catch (Exception)
            {
                // Any failure becomes one error event and a false return, which makes
                // SetupForExecute skip the temp table and reader setup.
                bool cancel = false;
                ComponentMetaData.FireError(50, ComponentMetaData.Name, "Failed to retrieve table metadata", string.Empty, 0, out cancel);
            }

            return false;
        }

        private bool GetDestinationTableSchemaByTableName(string tableName)
        {
            // Example: table HR.EMP gives "select * from HR.EMP where 1=0".
            return GetDestinationTableSchemaAsDataTable(string.Format("select * from {0} where 1=0", tableName));
        }

        /// <summary>
        /// Occurs prepare for execute. Creates temp table.
        /// </summary>
        /// <remarks>
        /// Creates temp table
        /// </remarks>
        protected override void SetupForExecute()
        {

            // Read first, because the action flags and row-flag setup below depend on it.
            IDTSCustomProperty100 ProxUpMethod = ComponentMetaData.CustomPropertyCollection[@"UpsertMethod"];
            if (ProxUpMethod != null)
                if (ProxUpMethod.Value != null)
                    upsertMethod = (UpsertMethod)ProxUpMethod.Value;         

            // Mappings are built before the row-flag setup, because IsEnabled is derived from
            // their key flags.
            lColumnMappings = CreateColumnMappingsFromMetadata();
            lUpdateMappings = CreateUpdateMappingsFromMetadata();

            // RowFlagCompare forces inserts, updates and the delete gate on and ignores the
            // ActionInsert and ActionUpdate properties. Standard mode takes both from the
            // properties.
            if (upsertMethod == UpsertMethod.RowFlagCompare)
            {
                insertBool = true;
                updateBool = true;
                ActionInsert = true;
            }
            else
            {
                IDTSCustomProperty100 ProxActIns = ComponentMetaData.CustomPropertyCollection[@"ActionInsert"];
                if (ProxActIns != null)
                    if (ProxActIns.Value != null)
                        insertBool = Convert.ToBoolean(ProxActIns.Value);

                IDTSCustomProperty100 ProxActUp = ComponentMetaData.CustomPropertyCollection[@"ActionUpdate"];
                if (ProxActUp != null)
                    if (ProxActUp.Value != null)
                        updateBool = Convert.ToBoolean(ProxActUp.Value);
            }


            // Left at 0 when the property is missing or null.
            IDTSCustomProperty100 UpMethod = ComponentMetaData.CustomPropertyCollection[@"UpdateMethod"];
            if (UpMethod != null)
                if (UpMethod.Value != null)
                    upsertUpdateMethod = (UpsertUpdateMethod)UpMethod.Value;

            IDTSCustomProperty100 InternalTransaction = ComponentMetaData.CustomPropertyCollection[@"TurnOffInternalTransaction"];
            if (InternalTransaction != null)
                if (InternalTransaction.Value != null)
                    TurnOffInternalTransaction = Convert.ToBoolean(InternalTransaction.Value);

            // Convert.ToInt32 accepts the stored integer or its text; the value goes to every
            // command built later.
            IDTSCustomProperty100 proxy4 = ComponentMetaData.CustomPropertyCollection[@"CommandTimeout"];
            if (proxy4 != null)
                if (proxy4.Value != null)
                    CommandTimeout = Convert.ToInt32(proxy4.Value);

            if (upsertMethod == UpsertMethod.RowFlagCompare)
            {
                IDTSCustomProperty100 RowFlagColumnProp = ComponentMetaData.CustomPropertyCollection[@"RowFlagColumn"];
                if (RowFlagColumnProp != null)
                {
                    if (RowFlagColumnProp.Value != null)
                    {
                        properties = new FormatOptions();
                        properties.Key = RowFlagColumnProp.Value.ToString();
                        // IsEnabled is true when at least one mapping is a key.
                        // PerformUpsertAgainstLiveTable copies it into updateBool and ActionInsert
                        // on each buffer, so with no key mapped, the update and delete are skipped
                        // while the insert still runs.
                        properties.IsEnabled = lColumnMappings.ToArray().Where(t => t.IsKey == true).Count() > 0;

                        try
                        {
                            // Chooses the flag value type from the input column: all integer
                            // widths map to int and both string types to string. Other types leave
                            // ValueType unset. A missing column throws in the indexer, and the
                            // empty catch also leaves it unset.
                            switch (ComponentMetaData.InputCollection[0].InputColumnCollection[properties.Key].DataType)
                            {
                                case DataType.DT_I2:
                                case DataType.DT_I4:
                                case DataType.DT_I1:
                                case DataType.DT_I8:
                                    properties.ValueType = typeof(int);
                                    break;
                                case DataType.DT_STR:
                                case DataType.DT_WSTR:
                                    properties.ValueType = typeof(string);
                                    break;
                                default:
                                    break;
                            }
                        }
                        catch (Exception)
                        {
                        }
                             

                        // Each flag value is stored only when its property is non-null; any that
                        // is unset leaves its FormatOptions member unchanged.
                        IDTSCustomProperty100 RowFlagInsertProp = ComponentMetaData.CustomPropertyCollection[@"RowFlagColumnInsertValue"];
                        if (RowFlagInsertProp != null)
                            if (RowFlagInsertProp.Value != null)
                                properties.Value = RowFlagInsertProp.Value.ToString();

                        IDTSCustomProperty100 RowFlagUpdateProp = ComponentMetaData.CustomPropertyCollection[@"RowFlagColumnUpdateValue"];
                        if (RowFlagUpdateProp != null)
                            if (RowFlagUpdateProp.Value != null)
                                properties.Prefix = RowFlagUpdateProp.Value.ToString();

                        IDTSCustomProperty100 RowFlagDeleteProp = ComponentMetaData.CustomPropertyCollection[@"RowFlagColumnDeleteValue"];
                        if (RowFlagDeleteProp != null)
                            if (RowFlagDeleteProp.Value != null)
                                properties.Format = RowFlagDeleteProp.Value.ToString();

                        IDTSCustomProperty100 RowFlagRejectProp = ComponentMetaData.CustomPropertyCollection[@"RowFlagColumnRejectValue"];
                        if (RowFlagRejectProp != null)
                            if (RowFlagRejectProp.Value != null)
                                properties.Suffix = RowFlagRejectProp.Value.ToString();         
                    }
                }
            }

            // Left empty when the property is null; the empty string goes to the update builder.
            IDTSCustomProperty100 ProxPostUpdateCPFlag = ComponentMetaData.CustomPropertyCollection[@"PostUpdateColumn"];
            if (ProxPostUpdateCPFlag != null)
                if (ProxPostUpdateCPFlag.Value != null)
                    PostUpdateColumn = ProxPostUpdateCPFlag.Value.ToString();


            ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateOutputSchemaFromProperties", string.Empty, 0, ref bRetryTimeout);
            // Get our **destination table** name. If we are getting it via a variable, we need to get the current value of that variable.

            var accessMode = (UpsertAccessModeEnum)ComponentMetaData.CustomPropertyCollection[@"AccessMode"].Value;
            // The name is resolved here, at execution time, so in TableFromVariable mode the
            // variable's run-time value is used. Table mode calls ToString on the value without a
            // null check; CheckComponent rejects an empty table name during validation.
            if (accessMode == UpsertAccessModeEnum.Table)
            {
                IDTSCustomProperty100 targetTableNameProp = ComponentMetaData.CustomPropertyCollection[@"DestinationTableName"];
                _DestinationTableName = targetTableNameProp.Value.ToString();
            }
            else
            {
                IDTSCustomProperty100 openRowsetTableNameProp = ComponentMetaData.CustomPropertyCollection[@"OpenRowsetVariable"];
                _DestinationTableName = GetVariableValue<string>(openRowsetTableNameProp.Value.ToString());
            }


            // ?. gives null for an unset script; the Execute methods treat null and empty alike.
            BeforeScript = ComponentMetaData.CustomPropertyCollection["Before Script"].Value?.ToString();
            AfterScript = ComponentMetaData.CustomPropertyCollection["After Script"].Value?.ToString();
            // Convert.ToBoolean returns false for a null value, so unset flags mean a warning
            // instead of a failure.
            FailComponentBeforeScriptThrowsException = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Fail Component If Before Script Throws Exception"].Value);
            FailComponentAfterScriptThrowsException = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Fail Component If After Script Throws Exception"].Value);
            RebuildIndexes = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Rebuild Temp Table Indexes"].Value);

            // All execution setup depends on this query. On failure only an information message is
            // logged, and tthelper and OracleBulkCopy stay unassigned.
            if (GetDestinationTableSchemaByTableName(_DestinationTableName) == true)
            {
   
                ComponentFireInformation(0, ComponentMetaData.Name, "Calling CreateTempTable", string.Empty, 0, ref bRetryTimeout);

                // The helper gets the shared connection, so the temp table lives on the same
                // session as the upsert statements.
                tthelper = new OracleTempTableHelper(OracleConn, GetConnectionManager("OracleConnection"));
                tthelper.FireInformation = new GarbeNix.TaskFactory.Components.Delegates.ComponentFireInformation(FireInformation);
                
                // True only when inserting without updating. Example: ActionInsert true and
                // ActionUpdate false gives true, while RowFlagCompare, which forces both on, gives
                // false.
                var updateTargetRecords = insertBool && !updateBool;
                tthelper.CreateTempTable(_DestinationTableName, lColumnMappings, properties, updateTargetRecords);
                _TempTableName = tthelper.TempTableName;

                ComponentFireInformation(0, ComponentMetaData.Name, "Temp Table Name: " + tthelper.TempTableName, string.Empty, 0, ref bRetryTimeout);

                // The transaction begins after the temp table is created, and uses the same
                // condition that later decides whether each command is bound to OracleTrans.
                if (bTransactionAcquired == false && TurnOffInternalTransaction == false)
                {
                    ComponentFireInformation(0, ComponentMetaData.Name, "Beginning Transaction", string.Empty, 0, ref bRetryTimeout);
                    OracleTrans = OracleConn.BeginTransaction();
                }


                // Stays -1 when the ErrorDescription output column cannot be found, because the
                // lookup's exception is swallowed.
                int OutputErrorColIndex = -1;
                try
                {
                    OutputErrorColIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[0].OutputColumnCollection["ErrorDescription"].LineageID);
                }
                catch { }

                ComponentFireInformation(0, ComponentMetaData.Name, "Calling Bulkwriter.Init", string.Empty, 0, ref bRetryTimeout);

                OracleBulkCopy = new PipelineBufferDataReader();
                // The reader gets this component, the "DestinationColumn" key, the row-flag
                // options (null in Standard mode) and the error column index from above.
                OracleBulkCopy.Initialize(this, "DestinationColumn", properties, OutputErrorColIndex);

                return;
            }
            ComponentFireInformation(0, ComponentMetaData.Name, "CreateDestinationSchemaFromProperties returned false", string.Empty, 0, ref bRetryTimeout);
        }

        /// <summary>
        /// Checks configuration only, with no database access. It returns the first problem found,
        /// or an empty string when there is none. The order is connection manager, table or
        /// variable property, saved column mappings and, in RowFlagCompare mode, the flag column.
        /// </summary>
        private string CheckComponent()
        {
            // Setup our check methods
            var cm = GetConnectionManager("OracleConnection");
            try
            {
                // Any exception while reading the manager's connection string gives the same
                // message as an empty one.
                if (string.IsNullOrEmpty(cm.ConnectionString))
                {
                    return "You must select a connection manager.";
                }
            }
            catch
            {
                return "You must select a connection manager.";
            }

            // Table or Variable?
            UpsertAccessModeEnum accessMode = (UpsertAccessModeEnum)ComponentMetaData.CustomPropertyCollection[@"AccessMode"].Value;
            if (accessMode == UpsertAccessModeEnum.Table)
            {
                // Check to see if Dest Table is set
                if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection[@"DestinationTableName"]))
                    return "You must select a destination table";
            }
            else
            {
                if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection[@"OpenRowsetVariable"]))
                    return "You must select a destination table variable.";
            }

            // Are our column mappings set?
            var columnMappings = CreateColumnMappingsFromMetadata();
            // Null and empty mappings both fail, because the upsert statements are generated from
            // them.
            if (columnMappings == null || columnMappings.Count == 0)
                return "The column mappings where not saved. You must map columns in the UI for Upsert to run.";

            // A local is used, so validation does not change the field that SetupForExecute sets
            // for execution.
            var upsertMethod = UpsertMethod.Standard;
            IDTSCustomProperty100 upsertMethodProperty = ComponentMetaData.CustomPropertyCollection[@"UpsertMethod"];
            if (upsertMethodProperty != null)
                if (upsertMethodProperty.Value != null)
                    upsertMethod = (UpsertMethod)upsertMethodProperty.Value;

            if (upsertMethod == UpsertMethod.RowFlagCompare)
            {
                IDTSCustomProperty100 rowFlagColumnProperty = ComponentMetaData.CustomPropertyCollection[@"RowFlagColumn"];
                // rowFlagColumnProperty.Value is converted with ToString without a null check.
                if (rowFlagColumnProperty == null || String.IsNullOrEmpty(rowFlagColumnProperty.Value.ToString()))
                    return "The Row Flag Column needs to be defined";
                else
                {
                    // The flag column is searched among the upstream virtual input columns, so it
                    // must exist upstream under that exact name.
                    if (ComponentBase.FindUpstreamVirtualInputColumnByName(ComponentMetaData, rowFlagColumnProperty.Value.ToString()) == null)
                        return "The Row Flag Column [" + rowFlagColumnProperty.Value + "] not found in the input columns";
                }
            }

            // An empty string means the configuration passed; Validate tests its length.
            return string.Empty;
        }

        /// <summary>
        /// Validates in stages, from cheap checks to database checks. It returns VS_ISBROKEN for
        /// configuration errors and VS_NEEDSNEWMETADATA for invalid input columns or external
        /// columns missing from the table. Differences in type, length and precision, new table
        /// columns and identity settings only raise warnings. Without an open connection it stops
        /// as valid after the configuration checks.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            // Called before every other check.
            Licensing.CheckLicense("IsOracleUpsertDestinationEnabled");
            bool pbCancel = false;

            // Setup Component Information and Pre Checks
            // One Input Only
            if (ComponentMetaData.InputCollection.Count != 1)
            {
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel, new object[] { "Incorrect number of inputs. Only one is allowed" });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Check our component to make sure everything is setup
            var errorMessage = CheckComponent();
            if (errorMessage.Length > 0)
            {
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel, new object[] { errorMessage });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // VS_NEEDSNEWMETADATA tells the designer that the metadata must be refreshed.
            if (!ComponentMetaData.AreInputColumnsValid)
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;

            var accessMode = (UpsertAccessModeEnum)ComponentMetaData.CustomPropertyCollection[@"AccessMode"].Value;
            var DestinationTableName = string.Empty;
            if (accessMode == UpsertAccessModeEnum.Table)
            {
                IDTSCustomProperty100 tableNameProperty = ComponentMetaData.CustomPropertyCollection[@"DestinationTableName"];
                if (MetadataHelpers.DoesPropertyHaveValue(tableNameProperty))
                {
                    DestinationTableName = tableNameProperty.Value.ToString();
                }
            }
            else
            {
                IDTSCustomProperty100 tableNameVariableProperty = ComponentMetaData.CustomPropertyCollection[@"OpenRowsetVariable"];
                if (MetadataHelpers.DoesPropertyHaveValue(tableNameVariableProperty))
                {
                    DestinationTableName = GetVariableValue<string>(tableNameVariableProperty.Value.ToString());
                }
            }

            IDTSCustomProperty100 upsertMethodProperty = ComponentMetaData.CustomPropertyCollection[@"UpsertMethod"];
            var upsertMethod = UpsertMethod.Standard;
            if (upsertMethodProperty != null)
                if (upsertMethodProperty.Value != null)
                    upsertMethod = (UpsertMethod)upsertMethodProperty.Value;

            // Unlike upsertMethod, these write the insertBool and updateBool fields.
            IDTSCustomProperty100 propActIns = ComponentMetaData.CustomPropertyCollection[@"ActionInsert"];
            if (propActIns != null)
                if (propActIns.Value != null)
                    insertBool = Convert.ToBoolean(propActIns.Value);


            IDTSCustomProperty100 propActUp = ComponentMetaData.CustomPropertyCollection[@"ActionUpdate"];
            if (propActUp != null)
                if (propActUp.Value != null)
                    updateBool = Convert.ToBoolean(propActUp.Value);

            // Offline validation, for example at design time with no connection, ends here as
            // valid.
            if (OracleConn == null)
                return DTSValidationStatus.VS_ISVALID;

            // Check to see if our temp table will be created successfully.
            var tempTableHelper = new OracleTempTableHelper(OracleConn, GetConnectionManager("OracleConnection"));

            var missingColumns = new List<string>();
            var newColumns = new List<string>();

            IDTSInput100 input = ComponentMetaData.InputCollection[0];

            DataTable schemaTable = null;
            try
            {
                // Any failure reading the schema, such as a missing table or a bad variable value,
                // marks the component broken with the provider's message.
                schemaTable = GetDestinationTableSchema(DestinationTableName);
            }
            catch (Exception ex)
            {
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel
                    , new object[] { $"An error occurred while trying to validate the destination table metadata. Error was '{ex.Message}'" }
                      );
                return DTSValidationStatus.VS_ISBROKEN;
            }

            var needsNewMetaData = false;
            // Checked only for Standard mode with updates on. The error is fired but validation
            // continues, so the method does not return VS_ISBROKEN here.
            if (upsertMethod == UpsertMethod.Standard && updateBool)
            {
                if (!tempTableHelper.DoesDestinationTableHaveUniqueIndexOrPrimaryKey(DestinationTableName))
                {
                    this.ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel
                        , new object[] { $"Oracle requires any updates using join statements (which upsert uses) to include either a unique index or primary key on the destination table. The table {DestinationTableName} does not have a unique index or primary key and cannot be used for upsert." }
                        );
                }
            }
            // For each external column: a column missing from the table is collected; a string
            // column longer than the table's gives a warning, while a shorter one does not; a
            // precision or scale mismatch on a numeric or decimal column gives a warning.
            foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
            {
                var schemaRows = schemaTable.Select(
                                                        "ColumnName = '" + column.Name.Replace("'", "''") + "'"
                    );
                if (!schemaRows.Any())
                {
                    missingColumns.Add(column.Name);
                    continue;
                }

                var dataRecord = schemaRows[0];
                DataType dataType = DataType.DT_EMPTY;
                var precision = 0;
                var scale = 0;
                var length = 0;
                var codePage = 0;
                Common.GetDtsTypeFromDataRecord(dataRecord, true, ref dataType, ref length, ref precision, ref scale, ref codePage);

                if (column.Length != length)
                {
                    if ((column.DataType == DataType.DT_WSTR || column.DataType == DataType.DT_STR))
                    {
                        if (column.Length > length)
                        {
                            //This is a warning, the buffer should be large enough to handle the data
                            ComponentMetaData.FireWarning(9
                                , ComponentMetaData.Name
                                , $"The external metadata column '{column.Name}' has a length of {column.Length} which does not match the length of {length} for the column in the destination table."
                                , string.Empty
                                , 0);
                        }
                    }
                }

                if (column.DataType == DataType.DT_NUMERIC || column.DataType == DataType.DT_DECIMAL)
                {
                    if (column.Precision != precision || column.Scale != scale)
                    {
                        var precisionMessage = string.Empty;
                        var scaleMessage = string.Empty;

                        // The message parts are joined with "and" when both differ. Example:
                        // precision 10 against 12 and scale 2 against 3 gives "has a precision of
                        // 10 which does not match the precision of 12 and has a scale of 2 which
                        // does not match the scale of 3".
                        if (column.Precision != precision)
                            precisionMessage = $"has a precision of {column.Precision} which does not match the precision of {precision}";

                        if (column.Scale != scale)
                        {
                            scaleMessage = $"has a scale of {column.Scale} which does not match the scale of {scale}";
                            if (!string.IsNullOrEmpty(precisionMessage))
                                scaleMessage = $"and {scaleMessage}";
                        }

                        //This is a warning, the buffer should be large enough to handle the data
                        ComponentMetaData.FireWarning(9
                            , ComponentMetaData.Name
                            , $"The external metadata column '{column.Name}' {precisionMessage} {scaleMessage} for the column in the destination table."
                            , string.Empty
                            , 0);
                    }
                }
            }

            // check for mising columns
            if (missingColumns.Count > 0)
            {
                // Missing columns return VS_NEEDSNEWMETADATA. ReinitializeMetaData then removes
                // those external columns and unmaps their inputs.
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel
                    , new object[] { $"There are missing columns from the destination table '{DestinationTableName}'. These columns should be removed from the Upsert Destination metadata. The missing column(s) are '{string.Join(",", missingColumns.ToArray())}'" }
                    );
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // check for new columns from the destination table
            // not counted as invalid status, but warning to the developer
            var schemaColumnNames = schemaTable.Rows.Cast<DataRow>().Select(r => r["ColumnName"].ToString()).ToList();
            // Same case-insensitive search as in ReinitializeMetaData; new table columns only give
            // a warning.
            foreach (var schemaColumnName in schemaColumnNames)
            {
                var foundColumn = false;
                foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
                {
                    if (column.Name.ToLower() == schemaColumnName.ToLower())
                    {
                        foundColumn = true;
                        break;
                    }
                }
                if (!foundColumn)
                    newColumns.Add(schemaColumnName);
            }

            if (newColumns.Count > 0)
            {
                ComponentMetaData.FireWarning(9
                    , ComponentMetaData.Name
                    , $"There are new columns from the destination table '{DestinationTableName}' that should to be added to the Upsert Destination. The new column(s) are '{string.Join(",", newColumns.ToArray())}'"
                    , string.Empty
                    , 0);
            }

            if (needsNewMetaData)
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;

            // Identity warnings are given only in RowFlagCompare mode.
            if (upsertMethod == UpsertMethod.RowFlagCompare)
            {//If identity column is mapped make sure that the property 
                IDTSCustomProperty100 IdentityColumnSettingProperty = ComponentMetaData.CustomPropertyCollection[@"EnabledIdentityInsert"];
                var columnMappings = CreateColumnMappingsFromMetadata();
                if (columnMappings != null)
                {
                    // The value must be convertible to bool; Convert.ToBoolean treats null as
                    // false.
                    bool blnIsIdentity = Convert.ToBoolean(IdentityColumnSettingProperty.Value);
                    // Mappings whose input is "<ignore>" do not count as a mapped identity column.
                    var columnInfo = columnMappings.Where(m => m.IsDestinationIdentity && m.InputColumn != "<ignore>").FirstOrDefault();
                    if (columnInfo != null)
                    {
                        if (blnIsIdentity == false)
                        {
                            ComponentMetaData.FireWarning(9
                                , ComponentMetaData.Name
                                , $"The identity column '{columnInfo.DestinationColumn}' is mapped and 'Enable Identity Insert' set to false. This may cause errors during execution if you have not executed 'SET IDENTITY_INSERT {DestinationTableName} off' before executing Upsert Destination."
                                , string.Empty
                                , 0);
                        }
                    }
                    else
                    {
                        //If identity insert enabled but there isn't an identity column mapped fire warning
                        if (blnIsIdentity == true)
                        {
                            ComponentMetaData.FireWarning(9
                                , ComponentMetaData.Name
                                , $"The 'Enable Identity Insert' property is set to true. This may cause errors during execution if '{DestinationTableName}' has an identity column and have not executed 'SET IDENTITY_INSERT {DestinationTableName} on'  before executing Upsert Destination or do not have an identity column defined on '{DestinationTableName}'."
                                , string.Empty
                                , 0);
                        }
                    }
                }
            }

            // Compares each used input column with the external column it maps to. The inner loop
            // stops at the matching input column after at most one warning, and unmapped columns
            // or stale external IDs are skipped. Example: a DT_WSTR input of length 100 mapped to
            // a DT_STR column of length 50 passes the type test and warns about truncation.
            foreach (IDTSVirtualInputColumn100 vInput in ComponentMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
            {
                foreach (IDTSInputColumn100 iInput in ComponentMetaData.InputCollection[0].InputColumnCollection)
                {
                    if (iInput.LineageID == vInput.LineageID)
                    {
                        if (iInput.ExternalMetadataColumnID <= 0)
                        {
                            break;
                        }

                        var eMeta = (from m in ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.Cast<IDTSExternalMetadataColumn100>() where m.ID == iInput.ExternalMetadataColumnID select m).FirstOrDefault();
                        if (eMeta == null)
                        {
                            break;
                        }

                        if (eMeta.DataType != iInput.DataType)
                        {
                            // Called only when the types differ, so with the rules of
                            // AreDataTypesDifferent this warns only for two different non-string
                            // types.
                            if (AreDataTypesDifferent(eMeta.DataType, iInput.DataType))
                            {
                                ComponentMetaData.FireWarning(9
                                    , ComponentMetaData.Name
                                    , $"The columns for the mapping of {iInput.Name} to {eMeta.Name} contains different data types. This may cause errors."
                                    , string.Empty
                                    , 0);
                                break;
                            }
                        }

                        if (eMeta.DataType == DataType.DT_STR || eMeta.DataType == DataType.DT_WSTR)
                        {
                            if (iInput.DataType == DataType.DT_STR || iInput.DataType == DataType.DT_WSTR)
                            {
                                if (eMeta.Length < iInput.Length)
                                {
                                    //This is a warning, the buffer should be large enough to handle the data
                                    ComponentMetaData.FireWarning(9
                                        , ComponentMetaData.Name
                                        , $"The length of external metadata column {eMeta.Name} is {eMeta.Length}. This is less than the length of the input column {iInput.Name} of {iInput.Length}. This will most likely cause truncation errors."
                                        , string.Empty
                                        , 0);
                                    break;
                                }
                            }
                        }
                        break;
                    }
                }
            }

            // The base validation result is returned when none of the checks above returned first.
            return base.Validate();
        }

        /// <summary>
        /// Returns false whenever exactly one side is a string type, or when one is DT_STR and the
        /// other DT_WSTR. Otherwise it returns true: when neither is a string, or when both are the
        /// same string type. Examples: DT_STR and DT_WSTR give false, DT_I4 and DT_WSTR give false,
        /// DT_I4 and DT_I8 give true.
        /// </summary>
        private bool AreDataTypesDifferent(DataType destType, DataType sourceType)
        {
            if (destType == DataType.DT_STR)
            {
                if (sourceType == DataType.DT_WSTR)
                {
                    return false;
                }
            }
            else if (destType != DataType.DT_STR && destType != DataType.DT_WSTR)
            {
                if (sourceType == DataType.DT_STR || sourceType == DataType.DT_WSTR)
                {
                    return false;
                }
            }

            if (sourceType == DataType.DT_STR)
            {
                if (destType == DataType.DT_WSTR)
                {
                    return false;
                }
            }
            else if (sourceType != DataType.DT_STR && sourceType != DataType.DT_WSTR)
            {
                if (destType == DataType.DT_STR || destType == DataType.DT_WSTR)
                {
                    return false;
                }
            }

            return true;
        }
        #endregion

        #region Base Overrides

        protected override string InitialName
        {
            get { return "TF Oracle Upsert Destination"; }
        }

        protected override string InitialDescription
        {
            get { return "Oracle Upsert provides Upsert functionality into an Oracle table"; }
        }

        /// <summary>
        /// Builds a new component: the "OracleConnection" runtime connection that
        /// AcquireConnections looks up, all custom properties, one input with external metadata,
        /// and an error output with an ErrorDescription column.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ContactInfo = "TF Oracle Upsert Destination;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";
            IDTSRuntimeConnection100 optional = ComponentMetaData.RuntimeConnectionCollection.New();
            optional.Name = "OracleConnection";
            optional.Description = "Connection to the oracle destination database";

            SetupCustomProperties();

            var input = ComponentMetaData.InputCollection.New();
            input.Name = "Oracle Upsert Input";
            // The input has side effects and no outputs carry rows downstream, so the data flow
            // must not drop the component as unused.
            input.HasSideEffects = true;
            input.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            input.ExternalMetadataColumnCollection.IsUsed = true;

            // The error output is attached to the single input's ID; SetupForExecute later finds
            // its ErrorDescription column by name.
            AddErrorOutput("Error Output", this.ComponentMetaData.InputCollection[0].ID, 1);

            var errorDescriptionColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorDescriptionColumn.Name = "ErrorDescription";
            // DT_WSTR of length 1024; the reader receives this column's buffer index.
            errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ValidateExternalMetadata = true;
        }


        #endregion


        #region Overrides

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }
        #endregion

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Handles one buffer: runs the before script, gives the buffer to the reader, runs the
        /// upsert statements, counts the rows and runs the after script. Any exception, from the
        /// scripts too, rolls back the internal transaction, truncates and drops the temp table,
        /// and is rethrown.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {            
            try
            {
                ExecuteBeforeScript();
                // Cleared before any work, so if this buffer fails PostExecute does not commit.
                bProcessInputExecuted = false;

                // Without row-flag options, output id 0 is passed; otherwise the reader gets the
                // ID of output 0, the error output created in SetupComponent.
                if (properties == null)
                {
                    OracleBulkCopy.SetBuffer(buffer, 0);
                }
                else
                    OracleBulkCopy.SetBuffer(buffer, ComponentMetaData.OutputCollection[0].ID);


                PerformUpsertAgainstLiveTable();               

                // Raises the pipeline performance counter by the buffer's row count.
                ComponentMetaData.IncrementPipelinePerfCounter(103, Convert.ToUInt32(buffer.RowCount));
                bProcessInputExecuted = true;

                ExecuteAfterScript();
            }
            catch (Exception)
            {
                // Rolls back only a transaction this component began; an external transaction is
                // left to its owner.
                if (bTransactionAcquired == false && OracleTrans != null)
                {
                    try
                    {
                        OracleTrans.Rollback();
                    }
                    catch (Exception innerEx)
                    {
                        bool fireAgain = false;
                        ComponentFireInformation(0, ComponentMetaData.Name, $"Could not rollback transaction. Error was {innerEx.Message}", string.Empty, 0, ref fireAgain);
                    }
                }

                // Cleanup failures are only logged, so the rethrown exception is the one that
                // stopped the buffer.
                try
                {
                    TruncateTempTable(CommandTimeout);
                    this.tthelper.DeleteTempTable();
                }
                catch(Exception innerEx)
                {
                    bool fireAgain = false;
                    ComponentFireInformation(0, ComponentMetaData.Name, $"Could not delete temp table '{this.tthelper.TempTableName}'. Error was {innerEx.Message}", string.Empty, 0, ref fireAgain);
                }

                // A bare throw keeps the original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Builds the insert, update and delete statements from the temp table for the current
        /// buffer. It runs them in the order update, insert, delete, then truncates the temp table,
        /// rebuilds indexes if enabled and publishes the row counts. CommandText names the step in
        /// progress, so a failure is rethrown as, for example, "Failed running 'Insert SQL
        /// Statement'. Error message was '...'".
        /// </summary>
        private void PerformUpsertAgainstLiveTable()
        {
            var fireAgain = false;

            var CommandText = string.Empty;
            var InsertCommand = string.Empty;
            var DeleteCommand = string.Empty;
            var UpdateCommand = string.Empty;

            long rowsAffected1 = 0;
            long rowsAffected2 = 0;

            // In RowFlagCompare mode the key check decides the update and delete gates on every
            // buffer, overriding the values set up earlier.
            if (properties != null)
            {
                updateBool = properties.IsEnabled;
                ActionInsert = properties.IsEnabled;
            }

            // Generate our update and insert statements and fire that against the database.
            try
            {
                // Read on each buffer from the property, not cached during setup.
                var enableIdentityInsert = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection[@"EnabledIdentityInsert"].Value);

                InsertCommand = tthelper.GetTempTableToLiveTableInsertStatement(
                                                _DestinationTableName
                                                , lColumnMappings
                                                , enableIdentityInsert
                                                , properties
                                                );

                ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Insert Statement: {0}", InsertCommand), string.Empty, 0, ref fireAgain);

                UpdateCommand = tthelper.GetTempTableToLiveTableUpdateStatement(
                                                _DestinationTableName
                                                , lColumnMappings
                                                , lUpdateMappings
                                                , upsertUpdateMethod
                                                , PostUpdateColumn
                                                , properties
                                                );

                ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Update Statement: {0}", UpdateCommand), string.Empty, 0, ref fireAgain);

                DeleteCommand = tthelper.GetTempTableToLiveTableDeleteStatement(
                                    _DestinationTableName,
                                    lColumnMappings,
                                    properties
                                    );

                ComponentFireInformation(0, ComponentMetaData.Name, string.Format("Delete Statement: {0}", DeleteCommand), string.Empty, 0, ref fireAgain);

                // Runs only when the builder returned a statement and updates are enabled;
                // rowsAffected1 becomes the update count.
                if (UpdateCommand.Length > 0 && updateBool == true)
                {
                    CommandText = "Update SQL Statement";
                    ComponentFireInformation(0, ComponentMetaData.Name, "Executing Update Statement", string.Empty, 0, ref fireAgain);

                    var cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), UpdateCommand, OracleConn, CommandTimeout);
                    // This binding condition is repeated for every command, so all statements
                    // share the internal transaction when one exists.
                    if (bTransactionAcquired == false && TurnOffInternalTransaction == false)
                        cmd.Transaction = OracleTrans;

                    rowsAffected1 = cmd.ExecuteNonQuery();
                }

                // Gated only by insertBool, whatever the statement's length; rowsAffected2 becomes
                // the insert count.
                if (insertBool == true)
                {
                    CommandText = "Insert SQL Statement";
                    ComponentFireInformation(0, ComponentMetaData.Name, "Executing Insert Statement", string.Empty, 0, ref fireAgain);

                    var cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), InsertCommand, OracleConn, CommandTimeout);
                    if (bTransactionAcquired == false && TurnOffInternalTransaction == false)
                        cmd.Transaction = OracleTrans;
                    rowsAffected2 = cmd.ExecuteNonQuery();
                }

                // Gated by the ActionInsert field, so in Standard mode, where the field stays
                // false, the delete statement never runs.
                if (ActionInsert == true)
                {
                    CommandText = "Delete Sql Statement";
                    ComponentFireInformation(0, ComponentMetaData.Name, "Executing Delete Statement", string.Empty, 0, ref fireAgain);                       

                    var cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), DeleteCommand, OracleConn, CommandTimeout);
                    // Bound to OracleTrans unconditionally, which is null when no internal
                    // transaction was begun; its row count is not added to the totals.
                    cmd.Transaction = OracleTrans;
                    var x = cmd.ExecuteNonQuery();
                }

                CommandText = "Truncate Temp Table";
                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Truncate Temp Table'", string.Empty, 0, ref fireAgain);

                // Emptying the temp table after each buffer keeps rows from one buffer out of the
                // next; truncate errors are swallowed inside.
                TruncateTempTable(CommandTimeout);

                CommandText = "Rebuild indexes";
                ComponentFireInformation(0, ComponentMetaData.Name, "Executing 'Rebuild Indexes'", string.Empty, 0, ref fireAgain);
                RebuildTempTableIndexes(CommandTimeout);
                // Arguments are in the order (update count, insert count), matching the parameters
                // of FireRowsInsertedAndUpdatedEvent.
                FireRowsInsertedAndUpdatedEvent(rowsAffected1, rowsAffected2);                
            }
            catch (Exception ex)
            {
                // An empty CommandText means the failure happened while the statements were being
                // built, before any had run.
                if (CommandText.Length > 0)
                    throw new Exception("Failed running '" + CommandText + "'. Error message was '" + ex.Message + "'");
                else
                    throw new Exception("Failed during sending data to destination: " + ex.Message);
            }
        }

        #region BEFORE AFTER SCRIPTS

        /// <summary>
        /// Runs the before script if one is set. On failure it either fires an error and throws,
        /// stopping the buffer, or logs a warning and lets the buffer proceed, as the fail flag
        /// decides.
        /// </summary>
        private void ExecuteBeforeScript()
        {
            try
            {
                if (!String.IsNullOrEmpty(BeforeScript))
                {
                    ExecuteScript(BeforeScript);
                }
            }
            catch(Exception ex)
            {
                if (FailComponentBeforeScriptThrowsException)
                {
                    bool cancel = false;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { $"The before script of '{BeforeScript}' failed with the following error message: {ex.Message}" });
                    throw new PipelineComponentHResultException(-1071607563);
                }
                // The format places the script at {1} and the message at {0}. Example: script "X"
                // failing with "E" gives "The before script 'X' failed with the following error
                // message 'E'".
                FireWarning(string.Format("The before script '{1}' failed with the following error message '{0}'", ex.Message, BeforeScript));
            }
        }

        /// <summary>
        /// Same policy as the before script, applied after the buffer's upsert succeeded.
        /// </summary>
        private void ExecuteAfterScript()
        {
            try
            {
                if (!string.IsNullOrEmpty(AfterScript))
                {
                    ExecuteScript(AfterScript);
                }
            }
            catch (Exception ex)
            {
                if (FailComponentAfterScriptThrowsException)
                {
                    bool cancel = false;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { $"The after script of '{AfterScript}' failed with the following error message: {ex.Message}" });
                    throw new PipelineComponentHResultException(-1071607563);
                }
                FireWarning(string.Format("The after script '{1}' failed with the following error message '{0}'", ex.Message, AfterScript));
            }
        }
        /// <summary>
        /// Scripts run only when the internal transaction is turned off; otherwise an information
        /// message is logged and nothing runs. The command is not bound to any transaction and uses
        /// the configured timeout.
        /// </summary>
        private void ExecuteScript(string script)
        {
            if (!TurnOffInternalTransaction)
            {
                ComponentFireInformation(0, ComponentMetaData.Name, $"Transaction are turned on. Will not executing script '{script}'", "", 0, ref bRetryTimeout);
                return;
            }
            ComponentFireInformation(0, ComponentMetaData.Name, $"Executing Script '{script}'", "", 0, ref bRetryTimeout);
            var cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), script, OracleConn, CommandTimeout);
            cmd.ExecuteNonQuery();
        }
        #endregion

        /// <summary>
        /// Empties the temp table, addressing it by its name without the schema part and binding it
        /// to the internal transaction under the usual condition. Every exception is swallowed, so
        /// both the normal path and the failure cleanup continue.
        /// </summary>
        private void TruncateTempTable(int positiveSecondsBeforeTimeout)
        {
            try
            {
                var TableName = tthelper.TempTableName;

                var cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), string.Format("truncate table {0}", tthelper.GetTableWithoutSchema(TableName)), OracleConn, positiveSecondsBeforeTimeout);
                if (bTransactionAcquired == false && TurnOffInternalTransaction == false)
                    cmd.Transaction = OracleTrans;
                
                cmd.ExecuteNonQuery();
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Runs the helper's index rebuild statements in list order, each logged first, only when
        /// Rebuild Temp Table Indexes is on. A failure propagates, so PerformUpsertAgainstLiveTable
        /// reports it as "Rebuild indexes".
        /// </summary>
        private void RebuildTempTableIndexes(int positiveSecondsBeforeTimeout)
        {
            if (!RebuildIndexes)
                return;
            if (tthelper.IndexRebuilds.Any())
            {
                foreach (var post in tthelper.IndexRebuilds)
                {
                    FireInformation(0, ComponentMetaData.Name, post);

                    var cmd = Common.GetCommand(GetConnectionManager("OracleConnection"), post, OracleConn, positiveSecondsBeforeTimeout);
                    if (bTransactionAcquired == false && TurnOffInternalTransaction == false)
                        cmd.Transaction = OracleTrans;

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Adds in the RowsInserted and RowsUpdated variables (based off of the properties) the value of the agrument. Also
        /// adds in the value to the total for that buffer execution.
        /// </summary>
        private void FireRowsInsertedAndUpdatedEvent(long upCount, long inCount)
        {
            try
            {
                
                // Totals accumulate across buffers. Example: buffers inserting 100 and then 50
                // rows set the insert variable to 100 and then to 150.
                InsertRowsAffected += inCount;
                UpdateRowsAffected += upCount;

                IDTSCustomProperty100 ProxInsertRowCountVariable = ComponentMetaData.CustomPropertyCollection[@"InsertRowsCountVariable"];
                IDTSCustomProperty100 ProxUpdateRowCountVariable = ComponentMetaData.CustomPropertyCollection[@"UpdateRowsCountVariable"];

                UpdateVariable(ProxInsertRowCountVariable, InsertRowsAffected);
                OracleUpsertDestination.UpsertUpdateMethod mthdUpdate = (OracleUpsertDestination.UpsertUpdateMethod)ComponentMetaData.CustomPropertyCollection["UpdateMethod"].Value;
                OracleUpsertDestination.UpsertMethod mthdUpsert = (OracleUpsertDestination.UpsertMethod)ComponentMetaData.CustomPropertyCollection["UpsertMethod"].Value;
                // The update count is written only when UpdateMethod is not BulkUpdate, or in
                // RowFlagCompare mode, in line with the BulkUpdate text that says no update row
                // count is available.
                if (mthdUpdate != OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate || mthdUpsert == OracleUpsertDestination.UpsertMethod.RowFlagCompare)
                {
                    UpdateVariable(ProxUpdateRowCountVariable, UpdateRowsAffected);
                }
            }
            catch (System.Exception ex)
            {
                // Failures are reported as an error event rather than thrown, so the buffer's data
                // work still counts as done.
                ErrorSupport.FireErrorWithArgs(-1073548540, out bRetryTimeout, new object[] { "Could not update insert or update row count property: " + ex.Message });
            }
            
        }

        /// <summary>
        /// Updates the value of the variable.
        /// </summary>
        private void UpdateVariable(IDTSCustomProperty100 prop, long value)
        {
            // Skips properties left empty or still holding the "<Select Variable>" placeholder;
            // Value must be non-null for ToString.
            if (!String.IsNullOrEmpty(prop.Value.ToString())
                && prop.Value.ToString() != "<Select Variable>")
            {
                SetVariable(prop.Value.ToString(), value);
            }
        }

        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Routed to PreventDeleteInput; Validate accepts only a single input.
        /// </summary>
        public override void DeleteInput(int inputID)
        {
            PreventDeleteInput();
        }

        public override void DeleteOutput(int outputID)
        {
            PreventDeleteOutput();
        }

        public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputID)
        {
            // Routed to PreventInsertInput; null is returned when that call returns.
            PreventInsertInput();
            return null;
        }
        
        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            PreventInsertOutput();
            return null;
        }

        /// <summary>
        /// Commits first, then disposes the reader and drops the temp table, so the drop runs after
        /// the upsert work has been committed.
        /// </summary>
        public override void PostExecute()
        {
            this.CommitTransaction();
            if(OracleBulkCopy !=null)
                OracleBulkCopy.Dispose();
            this.tthelper.DeleteTempTable();

            ComponentFireInformation(0, ComponentMetaData.Name, "Drop Temp Table Statement: " + this.tthelper.DeleteTempTableStatement, string.Empty, 0, ref bRetryTimeout);

            base.PostExecute();
        }

        /// <summary>
        /// Commits only a transaction this component began, and only when the last buffer
        /// completed. Example: a run with no buffers leaves bProcessInputExecuted false, so nothing
        /// is committed.
        /// </summary>
        void CommitTransaction()
        {
            bool fireAgain = false;
            if (bTransactionAcquired == false)
            {
                if (TurnOffInternalTransaction == false && bProcessInputExecuted == true)
                {
                    ComponentFireInformation(0, ComponentMetaData.Name, "Committing Transaction", string.Empty, 0, ref fireAgain);
                    OracleTrans.Commit();
                }
            }
        }

        /// <summary>
        /// Upgrades the component to the current version.
        /// </summary>
        protected  override void UpgradeComponent(int version)
        {
            // The target version is read from this class's DtsPipelineComponent attribute,
            // currently 4, instead of the method argument.
            var componentAttribute = (DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false);
            int currentVersion = componentAttribute.CurrentVersion;
            int metadataVersion = ComponentMetaData.Version;
            if (currentVersion != metadataVersion)
            {
                // The steps are cumulative: version 1 or lower gets every later property, version
                // 2 gets the script properties and the index rebuild flag, and version 3 gets only
                // the flag.
                if (metadataVersion <= 1)
                {
                    //New Properties Added
                    this.CreateCustomProperty("BulkCopyBatchSize",
                                                                                "The number of records processed per batch during the bulk copy process. 500 is the default. 0 is unlimited.",
                                                                                500,
                                                                                string.Empty,
                                                                                true);
                }
                if (metadataVersion <= 2)
                {
                    this.CreateCustomProperty("Before Script",
                                                                                    "The sql script to run before each buffer is processed.",
                                                                                    string.Empty,
                                                                                    string.Empty,
                                                                                    true);
                    this.CreateCustomProperty("After Script",
                                                                                    "The sql script to run after each buffer is processed.",
                                                                                    string.Empty,
                                                                                    string.Empty,
                                                                                    true);
                    this.CreateCustomProperty("Fail Component If After Script Throws Exception",
                                                                                    "Set to true if you want the component to fail if the after script throws an exception.",
                                                                                    false,
                                                                                    string.Empty,
                                                                                    true);
                    this.CreateCustomProperty("Fail Component If Before Script Throws Exception",
                                                                                    "Set to true if you want the component to fail if the before script throws an exception.",
                                                                                    false,
                                                                                    string.Empty,
                                                                                    true);
                }
                // The attribute's CurrentVersion is 4, so a package saved at version 3 before this
                // property existed gets it here; one that already has it keeps it.
                if (metadataVersion <= 3)
                {
                    this.CreateCustomProperty("Rebuild Temp Table Indexes",
                                                                                    "Set to true if you want the component to rebuild temp table indexes after each buffer.",
                                                                                    false,
                                                                                    string.Empty,
                                                                                    true);
                }
            }
            //This needs to be executed or you may never know the component was upgraded.
            ComponentMetaData.Version = currentVersion;
        }

        /// <summary>
        /// Read-only access to the shared connection and to the internal transaction, which is null
        /// when none was begun.
        /// </summary>
        public DbConnection Connection { get { return OracleConn; } }
        public DbTransaction Transaction { get { return OracleTrans; } }
        /// <summary>
        /// Holds the temp table name only after SetupForExecute created the table; otherwise empty.
        /// </summary>
        public string TempTableName { get { return _TempTableName; } }

        /// <summary>
        /// Passes straight through to ComponentMetaData.FireInformation with the caller's fireAgain
        /// flag.
        /// </summary>
        public void ComponentFireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain)
        {
            ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, ref fireAgain);
        }

        /// <summary>
        /// Instance wrapper over the static PipelineComponent helper, callable through an object
        /// reference.
        /// </summary>
        public Type BufferTypeToDataRecordType(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType type)
        {
            return Microsoft.SqlServer.Dts.Pipeline.PipelineComponent.BufferTypeToDataRecordType(type);
        }

        public DataType ConvertBufferDataTypeToFitManaged(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dt, ref bool isLong)
        {
            return Microsoft.SqlServer.Dts.Pipeline.PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, ref isLong);
        }

        /// <summary>
        /// Returns the field that nothing in this class sets, so it stays false.
        /// </summary>
        public bool UsingExternalTransaction 
        {
            get
            {
                return this.bUsingExternalTransaction;
            }
        }

        /// <summary>
        /// Reads the property on each call; SetupForExecute caches the same value in the
        /// CommandTimeout field.
        /// </summary>
        public int Timeout
        { get { return Convert.ToInt32(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "CommandTimeout").Value); } }

        /// <summary>
        /// Reads BulkCopyBatchSize on each call; its default is 500 and 0 is described as
        /// unlimited.
        /// </summary>
        public int BatchSize
        { get { return Convert.ToInt32(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "BulkCopyBatchSize").Value); } }

        /// <summary>
        /// Returns the raw property, not the name resolved at execution time, so in
        /// TableFromVariable mode it can differ from the table actually used.
        /// </summary>
        public string DestinationTableName
        { get { return Convert.ToString(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "DestinationTableName").Value); } }
                               
        #region Enums

        /// <summary>
        /// Standard takes the insert and update switches from the properties. RowFlagCompare forces
        /// them on, builds FormatOptions from the flag properties and lets key mappings decide
        /// updates and deletes.
        /// </summary>
        [Serializable]
        public enum UpsertMethod
        {
            [Description("The standard Upsert method without a flag column")]
            Standard,
            [Description("Row Flag Compare - Upsert based on a column flag data")]
            RowFlagCompare
        }

        /// <summary>
        /// Values are 1, 2 and 4, so 0 (the uninitialized field value) matches no member; only
        /// BulkUpdate gets special treatment here, in the row count logic.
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

        /// <summary>
        /// Table reads DestinationTableName; every other value reads the table name from the
        /// variable named in OpenRowsetVariable.
        /// </summary>
        [Serializable]
        public enum UpsertAccessModeEnum
        {
            Table,
            TableFromVariable
        }
        #endregion

    }
}
