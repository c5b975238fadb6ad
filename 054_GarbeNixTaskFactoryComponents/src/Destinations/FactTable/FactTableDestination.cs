/*
 * Writes rows from a data flow pipeline into a SQL Server fact table, resolving dimension keys
 * through configured lookups on the way. At design time the component creates its custom
 * properties, one input, an error output and a named runtime connection. It validates the mappings
 * against the destination table's schema and upgrades older metadata step by step. At run time the
 * connection is acquired first, then the run is prepared: lookup criteria are resolved from
 * lineage-ID tokens to [Upstream].[Column] references, hash-based lookup mappings are merged into
 * the column mappings, and a controller from a factory is configured and its temp table created.
 * Each buffer then goes through the same sequence: before script, bulk copy into the temp table,
 * lookup updates, merge into the fact table, truncate, after script. Insert and update counts are
 * summed across buffers and reported in PostExecute.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline;
using GarbeNix.TaskFactory.Components;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text.RegularExpressions;
using System.Data.OleDb;
using System.Data.Common;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController;
using System.Reflection;
using System.Data.Odbc;
using Dts = Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    /// <summary>
    /// Pipeline destination adapter whose metadata version is 5; UpgradeComponent reads
    /// CurrentVersion back from this attribute, so raising it must come with a new upgrade step.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [System.Runtime.InteropServices.ComVisible(false)]
    [DtsPipelineComponent(
          ComponentType = ComponentType.DestinationAdapter,
        CurrentVersion = 5,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.FactTableDestination.ico",
        LocalizationType = typeof(FactTableDestination),
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.FactTable.FactTableDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        DisplayName = "TF Fact Table Destination"
        )]
    public class FactTableDestination : ComponentBase, IExtendedPipelineComponent
    {
        #region Private Members

        /// <summary>
        /// Set by AcquireConnections and cleared by ReleaseConnections; the controller and the
        /// schema check during validation both use it.
        /// </summary>
        private DbConnection _connection;
        private string _destinationTable = string.Empty;
        private string _tempTableName = string.Empty;
        private bool _packageUsingTransaction;
        /// <summary>
        /// Built in SetupForExecute from the metadata and then extended with the hash-based lookup
        /// mappings before it is handed to the controller.
        /// </summary>
        private List<ColumnMapping> _columnMappings;
        /// <summary>
        /// Deserialized from the "Lookups" property in SetupForExecute; its criteria are rewritten
        /// in place from lineage-ID tokens to bracketed column references.
        /// </summary>
        private List<DimensionLookup> _lookups;
        /// <summary>
        /// Created in SetupForExecute; ProcessBuffer and both script runners depend on it, so it
        /// must be set before any buffer arrives.
        /// </summary>
        private FactTableController.FactTableControllerBase _factTableController;
        /// <summary>
        /// Running totals across all buffers, increased after each merge and reported in
        /// PostExecute.
        /// </summary>
        private UInt32 _totalInserts;
        private UInt32 _totalUpdates;
        /// <summary>
        /// The two flags decide whether a SqlException from the matching script fails the component
        /// or only raises a warning.
        /// </summary>
        private Boolean _failIfBeforeScriptFails;
        private Boolean _failIfAfterScriptFails;
        private String _afterScript;
        private String _beforeScript;

        #endregion

        #region IExtendedPipelineComponent
        public DbConnection Connection
        {
            get { return _connection; }
        }

        /// <summary>
        /// Always null, so callers through the extended interface get no transaction object from
        /// this component.
        /// </summary>
        public DbTransaction Transaction
        {
            get { return null; }
        }

        public bool UsingExternalTransaction
        {
            get { return _packageUsingTransaction; }
        }

        public string TempTableName
        {
            get { return _tempTableName; }
        }

        public void ComponentFireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain)
        {
            ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, ref fireAgain);
        }

        /// <summary>
        /// Falls back to the component name when no sub-component is given, and discards the
        /// fireAgain result the host returns.
        /// </summary>
        public void ComponentFireInformationShort(int informationCode, string subComponent, string description)
        {
            if (string.IsNullOrEmpty(subComponent)) subComponent = ComponentMetaData.Name;
            bool temp = false;
            ComponentFireInformation(informationCode, subComponent, description, string.Empty, 0, ref temp);
        }

        /// <summary>
        /// The next two members pass straight to the pipeline's static conversions, which
        /// GetDataRecordTypeFromInputColumn chains to map a buffer type to a managed type.
        /// </summary>
        public Type BufferTypeToDataRecordType(Dts.DataType type)
        {
            return PipelineComponent.BufferTypeToDataRecordType(type);
        }

        public Dts.DataType ConvertBufferDataTypeToFitManaged(Dts.DataType dt, ref bool isLong)
        {
            return PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, ref isLong);
        }

        /// <summary>
        /// Always 0.
        /// </summary>
        public int BatchSize
        {
            get { return 0; }
        }
        #endregion
        #region Design Time

        /// <summary>
        /// The property names created here are the keys that SetupForExecute, Validate and
        /// UpgradeComponent later index by string, so renaming one breaks those lookups. ContainsID
        /// on "Lookups" tells the runtime that its value holds lineage IDs in "#id" form, which the
        /// runtime keeps in step when IDs change.
        /// </summary>
        private void CreateCustomProperties()
        {
            CreateCustomProperty<string>("DestinationTableName", "The table where the data will be upserted", string.Empty, string.Empty, true);
            CreateCustomProperty<string>("Lookups", "Lookups that are defined in the UI", string.Empty, string.Empty, true).ContainsID = true;
            CreateCustomProperty<string>("Temporary Table Debug File Path", "Set this path if you would like to see the data in the temp table after all of the lookups have been executed", string.Empty, string.Empty, true);
            CreateCustomProperty<bool>("Execute Inserts", "Execute inserts into the fact table", true, string.Empty, true);
            CreateCustomProperty<bool>("Execute Updates", "Execute updates into the fact table", true, string.Empty, true);
            CreateCustomProperty<string>("Before Script", "The sql script to run before each buffer is processed.", string.Empty, string.Empty, true);
            CreateCustomProperty<string>("After Script", "The sql script to run after each buffer is processed.", string.Empty, string.Empty, true);
            CreateCustomProperty<bool>("Fail Component If After Script Throws Exception", "Set to true if you want the component to fail if the after script throws an exception.", false, string.Empty, true);
            CreateCustomProperty<bool>("Fail Component If Before Script Throws Exception", "Set to true if you want the component to fail if the before script throws an exception.", false, string.Empty, true);
        }

        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failure below cannot leave an earlier connection in the
            // field.
            _connection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            Dts.IDTSConnectionManager100 connectionManager;
            try
            {
                // The collection indexer throws when no runtime connection has this name, which is
                // reported as a missing connection. The name must match the one created in
                // SetupComponent.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["FactTableDestinationConnection"];
            }
            catch (Exception)
            {
                bool fireAgain;
                ErrorSupport.FireErrorWithArgs(-1071611878, out fireAgain, "FactTableDestinationConnection");
                throw new PipelineComponentHResultException(-1071611878);
            }

            connectionManager = runtimeConnection.ConnectionManager;
            if (null == connectionManager)
            {
                bool fireAgain;
                ErrorSupport.FireErrorWithArgs(-1071611877, out fireAgain, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                ConnectionManager connectMgr = null;
                FireInformation(90, ComponentMetaData.Name, "Getting Connection Manager From IDTSConnectionManager");
                connectMgr = DtsConvert.GetWrapper(connectionManager);

                FireInformation(90, ComponentMetaData.Name, "Getting DB Connection Manager From Connection Manager");

                // The "as" cast yields null when the connection manager hands back something other
                // than a DbConnection, which is reported as the wrong connection type.
                _connection = connectMgr.AcquireConnection(transaction) as DbConnection;
                if (_connection == null)
                {
                    bool fireAgain;
                    ErrorSupport.FireErrorWithArgs(-1071611874, out fireAgain, connectMgr.Name, "ADO.NET with a connection to SQL Server 2008 or above", connectMgr.CreationName);
                    throw new PipelineComponentHResultException(-1071611876);
                }

                // make sure we are using sql server
                if (!CheckSqlServerVersion(10, _connection))
                {
                    bool fireAgain;
                    ErrorSupport.FireErrorWithArgs(-1071611874, out fireAgain, connectMgr.Name, "ADO.NET with a connection to SQL Server 2008 or above", "The minimum version of SQL Server required for Fact Table Destination is 2008.");
                    throw new PipelineComponentHResultException(-1071611876);
                }
            }
            catch (Exception ex)
            {
                string errorMsg = ex.Message;
                if (ex.InnerException != null)
                {
                    // The inner exception's message is appended because it often holds the
                    // provider's real reason for the failure.
                    errorMsg = errorMsg + "\n\nInner exception:" + ex.InnerException.Message;
                }
                bool fireAgain;
                ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, errorMsg);
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        public override void ReleaseConnections()
        {
            if (_connection != null)
            {
                // The connection is closed and then handed back to the same named connection
                // manager that AcquireConnections took it from.
                _connection.Close();
                ComponentMetaData.RuntimeConnectionCollection["FactTableDestinationConnection"].ConnectionManager.ReleaseConnection(_connection);
            }
            _connection = null;
        }

        public override void ReinitializeMetaData()
        {
            // Intentionaly left blank
        }
        #endregion

        #region Post Execute Methods
        protected override string InitialName
        {
            get { return "TF Fact Table Destination"; }
        }

        protected override string InitialDescription
        {
            get { return "Fact Table Destination provides functionality to insert data into fact tables using source data and dimension table lookups."; }
        }

        /// <summary>
        /// Builds the component shape once when it is added: the runtime connection, the custom
        /// properties, a single input with external metadata, and an error output.
        /// </summary>
        protected override void SetupComponent()
        {
            // set component level properties
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ContactInfo = string.Format("TF Fact Table Destination;Example Software Ltd; Task Factory (c) 2009 - 2016 Example Software Ltd; http://www.vendor.example;support@vendor.example");

            // create a new destination connection point
            IDTSRuntimeConnection100 destinationConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            // Looked up by this exact name in AcquireConnections, ReleaseConnections and
            // ValidateColumns.
            destinationConnection.Name = "FactTableDestinationConnection";
            destinationConnection.Description = "Connection to the fact table destination database";

            CreateCustomProperties();


            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "Fact Table Destination Input";
            // HasSideEffects keeps the pipeline from removing this input as unused even though it
            // has no downstream outputs.
            input.HasSideEffects = true;
            input.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;

            // enable external metadata
            input.ExternalMetadataColumnCollection.IsUsed = true;

            // setup error outputs
            AddErrorOutput("Error Output", ComponentMetaData.InputCollection[0].ID, 1);
            // The error output created just above is the only output, so index 0 reaches it. Its
            // ErrorDescription column is a Unicode string of length 1024.
            IDTSOutputColumn100 errorDescription = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorDescription.Name = "ErrorDescription";
            errorDescription.SetDataTypeProperties(Dts.DataType.DT_WSTR, 1024, 0, 0, 0);

            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ValidateExternalMetadata = true;
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            // no special post processing needed after columns are added
            return;
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            // no special validation of virtual columns is necessary by this component
            return;
        }

        /// <summary>
        /// Runs the per-buffer sequence. A final empty end-of-rowset buffer skips all database
        /// work, while a final buffer that still carries rows is processed like any other before
        /// cleanup.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // A buffer flagged EndOfRowset still has its rows processed, and then the temp table
            // is dropped if the controller supports it.
            if (!buffer.EndOfRowset || buffer.RowCount > 0)
            {
                ExecuteBeforeScript();
                try
                {
                    // Bulk copies the buffer rows into the temp table, starting at row 0, using
                    // the mappings built in SetupForExecute.
                    _factTableController.SendBufferDataToTempTable(buffer, 0);
                }
                catch (InvalidOperationException ex)
                {
                    // This message text comes from the bulk copy when a value cannot be converted
                    // to the column type, so it is rethrown with a hint about mismatched mappings.
                    // Any other InvalidOperationException propagates unchanged through "throw;".
                    if (ex.Message.Contains("The given value of type"))
                    {
                        throw new InvalidOperationException($"An error was detected while copying data to the temp table that is usually caused by mapping source / lookup columns to destination columns with different data types (e.g. string to int). Here is the full error message '{ex.Message}'");
                    }

                    throw;
                }

                // The lookups run against the temp table only after it is loaded and before the
                // merge, so merged rows carry the resolved dimension keys.
                _factTableController.RunLookupUpdates();

                try
                {
                    _factTableController.MergeDataToFactTable();
                }
                catch (SqlException ex)
                {
                    // Only foreign key failures are reworded. The new exception carries the
                    // original message text but not the original exception as its inner exception.
                    if (ex.Message.Contains("FOREIGN KEY constraint"))
                    {
                        throw new Exception($"A foreign key violation was detected. This is usually caused by an invalid lookup configuration or inserting a default value into a column where a foreign key exists. Full error message: '{ex.Message}'");
                    }

                    throw;
                }

                // The controller's counts describe the merge just run, so they are added here for
                // each buffer before the temp table is truncated.
                _totalInserts += _factTableController.RecordsInserted;
                _totalUpdates += _factTableController.RecordsUpdated;

                if (DebugMode)
                {
                    FireInformation(0, ComponentMetaData.Name, $"Inserts: {_factTableController.RecordsInserted}, Updates: {_factTableController.RecordsUpdated}");
                }

                // Counter 103 is increased by the rows inserted plus the rows updated by this
                // merge.
                ComponentMetaData.IncrementPipelinePerfCounter(103u, _factTableController.RecordsInserted + _factTableController.RecordsUpdated);
                // Emptying the temp table after each merge leaves it holding only the current
                // buffer's rows when the next buffer is loaded.
                _factTableController.TruncateTempTable();

                ExecuteAfterScript();
            }

            // Cleanup runs only when the controller implements IDoesCleanupTempTable; the
            // null-conditional call skips it for other controllers.
            if (buffer.EndOfRowset)
            {
                (_factTableController as IDoesCleanupTempTable)?.CleanupTempTable();
            }
        }

        /// <summary>
        /// Does nothing for an empty or null script. Only a SqlException is handled, and any other
        /// exception type propagates.
        /// </summary>
        private void ExecuteBeforeScript()
        {
            if (string.IsNullOrEmpty(_beforeScript)) return;

            try
            {
                _factTableController.ExecuteScript(_beforeScript);
            }
            catch (SqlException ex)
            {
                // With the fail flag set, an error is fired and the component stops. Otherwise a
                // warning is raised and the buffer is still processed.
                if (_failIfBeforeScriptFails)
                {
                    bool fireAgain;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, $"The before script of '{_beforeScript}' failed with the following error message: {ex.Message}");
                    throw new PipelineComponentHResultException(-1071607563);
                }
                FireWarning($"The before script '{_beforeScript}' failed with the following error message '{ex.Message}'");
            }
        }

        /// <summary>
        /// Same handling as the before script, but it runs after the temp table has been truncated
        /// for the current buffer.
        /// </summary>
        private void ExecuteAfterScript()
        {
            if (string.IsNullOrEmpty(_afterScript)) return;
            try
            {
                _factTableController.ExecuteScript(_afterScript);
            }
            catch (SqlException ex)
            {
                if (_failIfAfterScriptFails)
                {
                    bool fireAgain;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, $"The after script of '{_afterScript}' failed with the following error message: {ex.Message}");
                    throw new PipelineComponentHResultException(-1071607563);
                }
                FireWarning($"The after script '{_afterScript}' failed with the following error message '{ex.Message}'");
            }
        }

        protected override void FinalizeInput(int inputId)
        {
            // Destination components call EndBulkCopy once for each input in this method, but no action is neccessary since
            // we only have the one input.
            return;
        }

        public override void DeleteInput(int inputID)
        {
            PreventDeleteInput();
        }

        public override void DeleteOutput(int outputID)
        {
            PreventDeleteOutput();
        }

        /// <summary>
        /// Inputs and outputs are fixed, so the Prevent helpers handle the attempt and null is
        /// returned in place of a new collection item.
        /// </summary>
        public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputID)
        {
            PreventInsertInput();
            return null;
        }

        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            PreventInsertOutput();
            return null;
        }

        /// <summary>
        /// Builds the bulk copy column list from the input. A column with a "DestinationColumn"
        /// property maps to that destination name. A column with only "Column Used In Lookup" is
        /// sent under its own name so the lookups can read it in the temp table. Columns with
        /// neither property are left out.
        /// </summary>
        private List<SqlServerPipelineBulkCopyMapping> GetSqlServerPipelineBulkCopyMappings(IDTSInput100 input)
        {
            var ret = new List<SqlServerPipelineBulkCopyMapping>();

            foreach (IDTSInputColumn100 input_Column in input.InputColumnCollection)
            {
                try
                {
                    IDTSCustomProperty100 prop = input_Column.CustomPropertyCollection.OfType<IDTSCustomProperty100>().FirstOrDefault(x => x.Name == "DestinationColumn");
                    if (prop != null)
                    {
                        bool is64bit = false;
                        // is64bit is filled in by the conversion and passed to the mapping
                        // alongside the managed type.
                        Type dataType = GetDataRecordTypeFromInputColumn(input_Column, ref is64bit);

                        var mapping = new SqlServerPipelineBulkCopyMapping(
                            input_Column.ID,
                            input_Column.Name,
                            prop.Value.ToString(),
                            BufferManager.FindColumnByLineageID(input.Buffer, input_Column.LineageID),
                            input_Column.DataType,
                            dataType,
                            is64bit,
                            input_Column.LineageID,
                            input_Column.IdentificationString
                            );

                        ret.Add(mapping);
                    }
                    else if (input_Column.CustomPropertyCollection.OfType<IDTSCustomProperty100>().FirstOrDefault(x => x.Name == "Column Used In Lookup") != null)
                    {
                        bool is64bit = false;
                        Type dataType = GetDataRecordTypeFromInputColumn(input_Column, ref is64bit);

                        // Source column used for lookup - not mapped to destination table but needs to be sent to pipeline bulk copy
                        var mapping = new SqlServerPipelineBulkCopyMapping(
                            input_Column.ID,
                            input_Column.Name,
                            input_Column.Name, // This column doesn't have a mapped destination column
                            BufferManager.FindColumnByLineageID(input.Buffer, input_Column.LineageID),
                            input_Column.DataType,
                            dataType,
                            is64bit,
                            input_Column.LineageID,
                            input_Column.IdentificationString
                            );

                        ret.Add(mapping);
                    }
                }
                catch
                {
                    // most commonly this is caused by the fact that the column is in the input but it does not exist upstream anymore
                    // ignore it, we don't need to send data to our destination table for it
                }
            }

            return ret;
        }

        /// <summary>
        /// Gets the managed type in two steps: widen the buffer type to one that fits a managed
        /// value, then map that type to a data record type.
        /// </summary>
        private Type GetDataRecordTypeFromInputColumn(IDTSInputColumn100 column, ref bool is64Bit)
        {
            // The API method Buffer.GetSystemTypeFromSSISType does not work with SqlClient. This follows the internal .Net
            // code.
            Dts.DataType tempDataType = ConvertBufferDataTypeToFitManaged(column.DataType, ref is64Bit);
            return BufferTypeToDataRecordType(tempDataType);
        }

        private Dictionary<string, string> GetVariablesBeingUsedByLookupFilters(List<DimensionLookup> lookups)
        {
            // Group 1 is the variable name inside "<@@...>". The scope may start with "$" and may
            // be separated from the name by one or two colons.
            var regex = new Regex(@"<@@([\\$a-zA-Z0-9_]+::?[a-zA-Z0-9_]+)>");
            var results = new Dictionary<string, string>();

            foreach (DimensionLookup lookup in lookups)
            {
                foreach (Match item in regex.Matches(lookup.LookupCriteria))
                {
                    string variableName = item.Groups[1].Value;
                    string variableValue = Convert.ToString(GetVariableValue(variableName));
                    results[variableName] = variableValue;
                }
            }

            return results;
        }

        /// <summary>
        /// The steps run in a set order. Lineage tokens must be turned into bracketed references
        /// before GetLookupCriteriaColumns parses that form. The hash columns must be merged into
        /// the mappings before the controller is built. The controller must be configured before
        /// Initialize and CreateTempTable.
        /// </summary>
        protected override void SetupForExecute()
        {
            _destinationTable = ComponentMetaData.CustomPropertyCollection["DestinationTableName"].Value.ToString();

            string debugFilePath = ComponentMetaData.CustomPropertyCollection["Temporary Table Debug File Path"].Value.ToString();
            // For example "C:\temp\out.csv" is checked through its directory "C:\temp". A missing
            // directory clears the path so that no debug file is written.
            if (!string.IsNullOrEmpty(debugFilePath) && !Directory.Exists(Path.GetDirectoryName(debugFilePath)))
            {
                FireInformation(0, ComponentMetaData.Name, $"Path {debugFilePath} doesn't exist. Will not write temp file.");
                debugFilePath = string.Empty;
            }

            bool executeInserts = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Execute Inserts"].Value);
            bool executeUpdates = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Execute Updates"].Value);

            _columnMappings = CreateColumnMappingsFromMetadata();

            _lookups = ListToXmlSerializer.DeserializeListObject<DimensionLookup>(ComponentMetaData.CustomPropertyCollection["Lookups"].Value.ToString());
            // Must precede GetLookupCriteriaColumns, which only recognises the [Upstream].[Column]
            // form this step produces.
            FixLookupCriteria(ref _lookups);

            UpdateColumnMappingsFromExternalColumnsWithHashColumns(ComponentMetaData, _lookups, ref _columnMappings);

            List<InputColumnInfo> columns = GetLookupCriteriaColumns(_lookups, ComponentMetaData.InputCollection[0].InputColumnCollection);

            Delegates.ComponentFireInformation fi = new Delegates.ComponentFireInformation(FireInformation);

            Dictionary<string, string> dynamicVariableDictionary = GetVariablesBeingUsedByLookupFilters(_lookups);
            // The bulk copy mappings are built from the live input here, so column buffer indexes
            // reflect the current execution layout.
            _factTableController = FactTableControllerFactory.GetFactTableController(_connection, _destinationTable, _columnMappings, _lookups, columns, GetSqlServerPipelineBulkCopyMappings(ComponentMetaData.InputCollection[0]), dynamicVariableDictionary);
            // The null-conditional ToString leaves a script null when its property has no value,
            // which the script runners treat as nothing to run.
            _beforeScript = ComponentMetaData.CustomPropertyCollection["Before Script"].Value?.ToString();
            _afterScript = ComponentMetaData.CustomPropertyCollection["After Script"].Value?.ToString();
            _failIfBeforeScriptFails = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Fail Component If Before Script Throws Exception"].Value);
            _failIfAfterScriptFails = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Fail Component If After Script Throws Exception"].Value);
            _factTableController.ExecuteInserts = executeInserts;
            _factTableController.ExecuteUpdates = executeUpdates;
            _factTableController.CommandTimeout = 0;
            _factTableController.FireInformation = fi;
            _factTableController.DebugFilePath = debugFilePath;
            // Initialize runs only after every setting above has been assigned, and the temp table
            // is created afterwards.
            _factTableController.Initialize();

            // create temp table
            _factTableController.CreateTempTable();
        }

        /// <summary>
        /// Replaces each "#lineageId" token in the criteria with "[Upstream].[Column]" for the
        /// matching input column. Tokens with no matching column are left as they are, and null or
        /// empty criteria are skipped.
        /// </summary>
        private void FixLookupCriteria(ref List<DimensionLookup> lookups)
        {
            foreach (DimensionLookup lookup in lookups)
            {
                if (string.IsNullOrEmpty(lookup.LookupCriteria)) continue;
                Regex regex = new Regex(@"#(\d+)");
                foreach (Match m in regex.Matches(lookup.LookupCriteria))
                {
                    int lineageId = Convert.ToInt32(m.Groups[1].Value);

                    IDTSInputColumn100 inputCol = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(lineageId);
                    if (inputCol != null)
                    {
                        string template = $"[{inputCol.UpstreamComponentName}].[{inputCol.Name}]";
                        // The "(?!\d)" lookahead stops "#12" from also rewriting the start of
                        // "#123". The evaluator lambda inserts the template literally, so a "$" in
                        // a column name is not read as a substitution pattern.
                        lookup.LookupCriteria = Regex.Replace(lookup.LookupCriteria, Regex.Escape(m.Groups[0].Value) + @"(?!\d)", _ => template);
                    }
                }
            }
        }

        /// <summary>
        /// Parses every "[Upstream].[Column]" reference in the lookup criteria and returns one
        /// InputColumnInfo for each distinct input column referenced. It throws when a reference
        /// names no input column.
        /// </summary>
        private List<InputColumnInfo> GetLookupCriteriaColumns(List<DimensionLookup> lookups, IDTSInputColumnCollection100 inputColumns)
        {
            // Group 1 is the upstream component name and group 2 the column name. For example
            // "[OLE DB Source].[Customer Id]" gives "OLE DB Source" and "Customer Id".
            Regex regex = new Regex(@"\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]", RegexOptions.IgnoreCase);

            List<IDTSInputColumn100> exInputColumns = new List<IDTSInputColumn100>();

            // find columns from lookup criteria
            foreach (DimensionLookup item in lookups)
            {
                MatchCollection matches = regex.Matches(item.LookupCriteria);
                if (matches.Count > 0)
                {
                    foreach (Match match in matches)
                    {
                        string columnName = match.Groups[2].Value;
                        string upstreamName = match.Groups[1].Value;

                        // we need to map the column name back to the input column name
                        IDTSInputColumn100 exColumn = inputColumns.OfType<IDTSInputColumn100>().FirstOrDefault(x => x.Name == columnName && x.UpstreamComponentName == upstreamName);

                        if (exColumn == null)
                        {
                            throw new ApplicationException($"Could not locate column '{columnName}' from Input '{upstreamName}' for lookup '{item.DisplayName}'. The criteria used is '{item.LookupCriteria}'. Please verify this column exists in the input specified.");
                        }

                        // Duplicates are detected by IdentificationString, so a column referenced
                        // by several lookups is listed once.
                        if (exInputColumns.All(x => x.IdentificationString != exColumn.IdentificationString))
                        {
                            exInputColumns.Add(exColumn);
                        }
                    }
                }
            }

            return exInputColumns.Select(column => new InputColumnInfo(column.Name, column.DataType, column.Length, column.Precision,
                column.Scale)).ToList();
        }

        private string ValidateDesignTimeSettings()
        {
            if (string.IsNullOrEmpty(ComponentMetaData.CustomPropertyCollection["DestinationTableName"].Value.ToString()))
            {
                return "Destination Table cannot be empty.";
            }

            return string.Empty;
        }

        /// <summary>
        /// Runs the checks in order and returns at the first failure: license, single input,
        /// non-empty table name, valid input columns, at least one action, at least one mapping, a
        /// key when updates are enabled, and then the schema comparison.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Components.Licensing.CheckLicense("IsFactTableDestinationEnabled");
            bool cancel;
            if (ComponentMetaData.InputCollection.Count != 1)
            {
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Incorrect number of inputs. Only one is allowed");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            string errorMessage = ValidateDesignTimeSettings();
            if (errorMessage.Length > 0)
            {
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, errorMessage);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!ComponentMetaData.AreInputColumnsValid)
            {
                // Invalid input columns give VS_NEEDSNEWMETADATA instead of VS_ISBROKEN, so the
                // designer can offer to refresh the metadata.
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            bool fInserts = (bool)ComponentMetaData.CustomPropertyCollection["Execute Inserts"].Value;
            bool fUpdates = (bool)ComponentMetaData.CustomPropertyCollection["Execute Updates"].Value;

            if (fInserts == false && fUpdates == false)
            {
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Both destination actions of Execute Inserts and Execute Updates are set to false. You must choose at least one action to perform.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            List<ColumnMapping> columnMappings = CreateColumnMappingsFromMetadata();

            List<DimensionLookup> lookups = ListToXmlSerializer.DeserializeListObject<DimensionLookup>(ComponentMetaData.CustomPropertyCollection["Lookups"].Value.ToString());
            // Hash-based lookup mappings are merged before the count below, so a component whose
            // only mappings come from lookups still passes.
            UpdateColumnMappingsFromExternalColumnsWithHashColumns(ComponentMetaData, lookups, ref columnMappings);

            // make sure we have at least one mapping
            if (!columnMappings.Any())
            {
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "At least one mapping must be declared to send data to the fact table.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Updates need a key to match existing fact rows, so at least one mapping must be
            // flagged IsKey.
            if (fUpdates)
            {
                // if updates is on make sure at least one key column is declared
                if (!columnMappings.Any(mapping => mapping.IsKey))
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Execute Updates is set to true but no keys are defined on the column mappings. Please choose at least one key.");
                    return DTSValidationStatus.VS_ISBROKEN;
                }
            }

            // validate our columns and give them a chance to update
            DTSValidationStatus stat = ValidateColumns();
            if (stat != DTSValidationStatus.VS_ISVALID)
            {
                return stat;
            }

            return base.Validate();
        }

        /// <summary>
        /// Compares the external metadata columns with the destination table's current columns.
        /// Missing columns return VS_NEEDSNEWMETADATA, while size differences and new table columns
        /// only raise warnings.
        /// </summary>
        private DTSValidationStatus ValidateColumns()
        {
            object destTableName = ComponentMetaData.CustomPropertyCollection["DestinationTableName"].Value;

            List<string> newMetadataColumns = new List<string>();
            List<string> missingColumns = new List<string>();

            IDTSInput100 input = ComponentMetaData.InputCollection[0];

            IEnumerable<ExternalMetadataColumnCopy> table_Columns = GetDestinationSchemaTableColumns(destTableName.ToString(), "FactTableDestinationConnection", _connection);

            foreach (IDTSExternalMetadataColumn100 excolumn in input.ExternalMetadataColumnCollection)
            {
                // try to locate our virtual column in the external column collection
                ExternalMetadataColumnCopy matchingColumn = table_Columns.FirstOrDefault(x => x.Name == excolumn.Name);
                if (matchingColumn == null)
                {
                    missingColumns.Add(excolumn.Name);
                    continue;
                }

                int length = matchingColumn.Length;
                int precision = matchingColumn.Precision;
                int scale = matchingColumn.Scale;

                // make sure length, precision, and scale are matching
                if (excolumn.Length != length)
                {
                    // For DT_STR and DT_WSTR, a warning is raised only when the external column is
                    // longer than the table column. A shorter external length, and length
                    // differences on other types, pass without a message.
                    if (excolumn.DataType == Dts.DataType.DT_STR || excolumn.DataType == Dts.DataType.DT_WSTR)
                    {
                        if (excolumn.Length > length)
                        {
                            ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The external metadata column '{excolumn.Name}' has a length of {excolumn.Length} which does not match the length of {length} for the column in the destination table.", "", 0);
                        }
                    }
                }

                if (excolumn.DataType == Dts.DataType.DT_DECIMAL || excolumn.DataType == Dts.DataType.DT_NUMERIC)
                {
                    // With precision 18 against 10 and scale 2 against 4, the two parts join as
                    // "has a precision of 18 which does not match the precision of 10 and has a
                    // scale of 2 which does not match the scale of 4".
                    if (excolumn.Precision != precision || excolumn.Scale != scale)
                    {
                        string precisionMessage = string.Empty;
                        string scaleMessage = string.Empty;

                        if (excolumn.Precision != precision)
                        {
                            precisionMessage = $"has a precision of {excolumn.Precision} which does not match the precision of {precision}";
                        }

                        if (excolumn.Scale != scale)
                        {
                            scaleMessage = $"has a scale of {excolumn.Scale} which does not match the scale of {scale}";

                            // add in the "and" itn here, cleaner to read
                            if (!string.IsNullOrEmpty(precisionMessage))
                            {
                                scaleMessage = "and " + scaleMessage;
                            }
                        }

                        ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"The external metadata column '{excolumn.Name}' {precisionMessage} {scaleMessage} for the column in the destination table.", "", 0);
                    }
                }
            }

            // Missing columns are reported only after the loop, so a single error lists all of
            // them.
            if (missingColumns.Count > 0)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, $"There are missing columns from the destination table '{destTableName}'. These columns should be removed from the Upsert Destination metadata. The missing column(s) are '{string.Join(",", missingColumns.ToArray())}'");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // now make sure our table doesn't have new columns
            foreach (ExternalMetadataColumnCopy column in table_Columns)
            {
                // Table columns that the external metadata lacks only produce a warning, since
                // those columns can still be left out of the insert.
                if (!input.ExternalMetadataColumnCollection.Cast<IDTSExternalMetadataColumn100>().Any(vcolumn => string.Equals(vcolumn.Name, column.Name, StringComparison.CurrentCultureIgnoreCase)))
                {
                    newMetadataColumns.Add(column.Name);
                }
            }

            if (newMetadataColumns.Count > 0)
            {
                ComponentMetaData.FireWarning(9, ComponentMetaData.Name, $"There are new columns from the destination table '{destTableName}' that should to be added to the Upsert Destination. The new column(s) are '{string.Join(",", newMetadataColumns.ToArray())}'", "", 0);
            }

            return DTSValidationStatus.VS_ISVALID;
        }

        #endregion

        #region Pipeline

        [Obfuscation(Exclude = true)]
        private void UpdateColumnMappingsFromExternalColumnsWithHashColumns(IDTSComponentMetaData100 metaData, List<DimensionLookup> lookups, ref List<ColumnMapping> mappings)
        {
            foreach (IDTSExternalMetadataColumn100 column in metaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                string columnLookupHash = GetCustomPropertyValueInCollection<string>(column.CustomPropertyCollection, "ColumnLookup", string.Empty);

                if (string.IsNullOrEmpty(columnLookupHash))
                {
                    continue;
                }

                // First check if this already has a mapping - this will be the case with type-1 columns
                ColumnMapping existingMapping = mappings.FirstOrDefault(x => x.DestinationColumn == column.Name);
                // An existing mapping for this destination column keeps its other settings, and
                // only its InputColumnID is pointed at the lookup column ID.
                if (existingMapping != null)
                {
                    existingMapping.InputColumnID = columnLookupHash;
                }
                else
                {
                    // see if this hash id is in any of our lookups
                    DimensionLookup parentLookup = lookups.FirstOrDefault(x => x.DimensionColumns.Any(y => y.ID == columnLookupHash));
                    // An ID that no lookup's dimension columns contain is cleared from the
                    // metadata and skipped.
                    if (parentLookup == null)
                    {
                        // this is a stale hash id, clear it out
                        column.CustomPropertyCollection["ColumnLookup"].Value = string.Empty;
                        continue;
                    }

                    DimensionColumn lookupColumn = parentLookup.DimensionColumns.FirstOrDefault(x => x.ID == columnLookupHash);

                    // turn this into a column mapping for use later
                    var map = new ColumnMapping
                    {
                        DestinationColumn = column.Name,
                        InputColumnID = columnLookupHash,
                        InputColumn = string.IsNullOrEmpty(lookupColumn.Alias) ? lookupColumn.ColumnName : lookupColumn.Alias
                    };

                    // see if it's a key
                    map.IsKey = GetCustomPropertyValueInCollection<bool>(column.CustomPropertyCollection, "IsKeyColumn", false);

                    // see if it's an identity column
                    map.IsDestinationIdentity = GetCustomPropertyValueInCollection<bool>(column.CustomPropertyCollection, "IsIdentityColumn", false);

                    mappings.Add(map);
                }
            }
        }

        /// <summary>
        /// Reports the totals summed in ProcessBuffer across all buffers before the base class
        /// finishes.
        /// </summary>
        public override void PostExecute()
        {
            bool fireAgain = false;
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, $"Total # Inserted Rows: {_totalInserts}", string.Empty, 0, ref fireAgain);
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, $"Total # Updated Rows: {_totalUpdates}", string.Empty, 0, ref fireAgain);

            base.PostExecute();
        }
        #endregion

        /// <summary>
        /// The steps are cumulative: metadata saved at version N runs every block whose threshold
        /// is at least N. For example version 3 converts the lookups and adds the script
        /// properties, and the version is then set to the attribute's CurrentVersion of 5.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            int newVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int currentVersion = ComponentMetaData.Version;

            // Metadata already at the current version is left unchanged.
            if (newVersion == currentVersion) return;

            if (currentVersion <= 1)
            {
                CreateCustomProperty<string>("Temporary Table Debug File Path", "Set this path if you would like to see the data in the temp table after all of the lookups have been executed", string.Empty, string.Empty, true);
            }

            if (currentVersion <= 2)
            {
                CreateCustomProperty<bool>("Execute Inserts", "Execute inserts into the fact table", true, string.Empty, true);
                CreateCustomProperty<bool>("Execute Updates", "Execute updates into the fact table", true, string.Empty, true);
            }

            if (currentVersion <= 3)
            {
                // Lookups saved before this step used "[Upstream].[Column]" references; they are
                // rewritten to lineage-ID tokens and saved back, so the runtime can track them
                // through ContainsID.
                ComponentMetaData.CustomPropertyCollection["Lookups"].ContainsID = true;
                List<DimensionLookup> lookups = ListToXmlSerializer.DeserializeListObject<DimensionLookup>(ComponentMetaData.CustomPropertyCollection["Lookups"].Value.ToString());
                UpgradeLookupsToUseLineageId(ref lookups);
                ComponentMetaData.CustomPropertyCollection["Lookups"].Value = ListToXmlSerializer.SerializeListObject(lookups);
            }

            if (currentVersion <= 4)
            {
                CreateCustomProperty<string>("Before Script", "The sql script to run before each buffer is processed.", string.Empty, string.Empty, true);
                CreateCustomProperty<string>("After Script", "The sql script to run after each buffer is processed.", string.Empty, string.Empty, true);
                CreateCustomProperty<bool>("Fail Component If After Script Throws Exception", "Set to true if you want the component to fail if the after script throws an exception.", false, string.Empty, true);
                CreateCustomProperty<bool>("Fail Component If Before Script Throws Exception", "Set to true if you want the component to fail if the before script throws an exception.", false, string.Empty, true);
            }

            ComponentMetaData.Version = newVersion;
        }

        /// <summary>
        /// Converts each "[Upstream].[Column]" reference that names an existing input column into
        /// "#lineageId", the reverse of what SetupForExecute does before execution. References that
        /// match no input column are left in bracket form.
        /// </summary>
        private void UpgradeLookupsToUseLineageId(ref List<DimensionLookup> lookups)
        {
            Regex regex = new Regex(@"\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]", RegexOptions.IgnoreCase);

            IDTSInput100 input = ComponentMetaData.InputCollection[0];

            foreach (DimensionLookup item in lookups)
            {
                MatchCollection matches = regex.Matches(item.LookupCriteria);
                if (matches.Count > 0)
                {
                    foreach (Match match in matches)
                    {
                        string columnName = match.Groups[2].Value;
                        string upstreamName = match.Groups[1].Value;

                        // we need to map the column name back to the input column name
                        IDTSInputColumn100 exColumn = input.InputColumnCollection.OfType<IDTSInputColumn100>().FirstOrDefault(x => x.Name == columnName && x.UpstreamComponentName == upstreamName);

                        if (exColumn != null)
                        {
                            // update it, it's fine if this is rerun since replaced references no longer match
                            item.LookupCriteria = item.LookupCriteria.Replace(match.Value, $"#{exColumn.LineageID}");
                        }
                    }
                }
            }
        }
    }
}
