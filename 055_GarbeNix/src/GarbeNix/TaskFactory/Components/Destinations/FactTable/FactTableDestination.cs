/*
 * Writes data-flow rows into a SQL Server fact table, resolving dimension keys through configured
 * lookups before inserting and updating rows. At design time SetupComponent builds one input, one
 * error output and the custom properties, and Validate checks those settings and compares the
 * stored external columns with the live table. At run time the steps go in order.
 * AcquireConnections opens the ADO.NET connection. SetupForExecute turns the properties into
 * column mappings and lookups and hands them to a controller from FactTableControllerFactory.
 * ProcessBuffer then drives that controller once per buffer: optional before script, load into a
 * temp table, lookup updates, merge, truncate, optional after script. Lookup criteria are stored
 * with '#LineageID' tokens and rewritten to bracketed input column names before use;
 * UpgradeComponent performs the reverse rewrite for older packages.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController;
using ConnectionManager = Microsoft.SqlServer.Dts.Runtime.ConnectionManager;
using DtsConvert = Microsoft.SqlServer.Dts.Runtime.DtsConvert;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    /// <summary>
    /// UpgradeComponent reads CurrentVersion back from this attribute, so raising it needs a
    /// matching upgrade step there; packages saved at a lower version only get newer properties
    /// through those steps.
    /// </summary>
    [DtsPipelineComponent(
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.FactTable.FactTableDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 5,
        DisplayName = "TF Fact Table Destination",
        LocalizationType = typeof(FactTableDestination),
        ComponentType = ComponentType.DestinationAdapter,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.FactTableDestination.ico"
        )]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class FactTableDestination : ComponentBase, IExtendedPipelineComponent
    {
        #region Constructor

        public FactTableDestination()
        {

        }

        #endregion

        #region IExtendedPipelineComponent Members
        /// <summary>
        /// Keys into the custom property collection. UpgradeComponent creates several of the same
        /// properties from identical literal strings, so renaming one here without changing it
        /// there leaves upgraded packages with a property this code cannot find.
        /// </summary>
        private const string FactTableDestinationConnection = "FactTableDestinationConnection";
        private const string DestinationTableNameProperty = "DestinationTableName";
        private const string LookupsProperty = "Lookups";
        private const string TempTableDebugFilePathProperty = "Temporary Table Debug File Path";
        private const string ExecuteInsertsProperty = "Execute Inserts";
        private const string ExecuteUpdatesProperty = "Execute Updates";
        private const string ScriptBeforeProperty = "Before Script";
        private const string ScriptAfterProperty = "After Script";
        private const string FailOnScriptErrorAfterProperty = "Fail Component If After Script Throws Exception";
        private const string FailOnScriptErrorBeforeProperty = "Fail Component If Before Script Throws Exception";
        private const string ColumnLookupProperty = "ColumnLookup";
        private const string DestinationColumnProperty = "DestinationColumn";
        private const string ColumnUsedInLookupProperty = "Column Used In Lookup";
        /// <summary>
        /// Validate rejects any input count other than one, so every input access uses index 0.
        /// </summary>
        private const int InputIndex = 0;

        /// <summary>
        /// Error codes passed to ErrorSupport.FireErrorWithArgs, whose argument arrays supply the
        /// message details, and then thrown as PipelineComponentHResultException so the data flow
        /// stops.
        /// </summary>
        private const int NoConnectionManagerError = -1071611878;
        private const int MissingConnectionManagerError = -1071611877;
        private const int InvalidConnectionTypeError = -1071611874;
        private const int AcquireConnectionFailedError = -1071611876;
        private const int GeneralComponentError = -1073548540;
        private const int ComponentFailedError = -1071607563;
        /// <summary>
        /// Pipeline performance counter that ProcessBuffer increments by each buffer's inserted
        /// plus updated row count.
        /// </summary>
        private const uint RowsWrittenCounter = 103;

        /// <summary>
        /// Set by AcquireConnections and cleared by ReleaseConnections. SetupForExecute passes it
        /// to the controller factory and ValidateDestinationTableColumns reads the table schema
        /// through it, so both depend on a successful acquire having happened first.
        /// </summary>
        DbConnection _connection;
        /// <summary>
        /// _mappings and _lookups are rebuilt from the custom properties in every SetupForExecute;
        /// Validate builds its own local copies and leaves these alone.
        /// </summary>
        List<ColumnMapping> _mappings;
        List<DimensionLookup> _lookups;
        /// <summary>
        /// Does the database work for each buffer; created fresh in SetupForExecute, then used by
        /// ProcessBuffer and by the before and after script runners.
        /// </summary>
        FactTableControllerBase _dataController;
        /// <summary>
        /// Running totals over all buffers, reported by PostExecute; each buffer adds the
        /// controller's counts for the merge it just ran.
        /// </summary>
        uint _rowsInsertedCount, _rowsUpdatedCount;
        bool _failOnScriptErrorBefore;
        bool _failOnScriptErrorAfter;

        /// <summary>
        /// Before and after SQL text read in SetupForExecute; a null or empty value makes
        /// RunBeforeScript or RunAfterScript return without doing anything.
        /// </summary>
        private string _scriptBefore, _afterScript;

        private string _tableName = string.Empty;
        private readonly string _tempScriptName = string.Empty;
        private readonly bool _usingExternalTransaction;

        /// <summary>
        /// The members below satisfy IExtendedPipelineComponent; here Transaction always returns
        /// null and BatchSize always returns 0.
        /// </summary>
        public DbConnection Connection { get { return _connection; } }

        public DbTransaction Transaction { get { return null; } }

        public bool UsingExternalTransaction { get { return _usingExternalTransaction; } }

        public string TempTableName { get { return _tempScriptName; } }

        public void ComponentFireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain)
        {
            base.ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, ref fireAgain);
        }

        /// <summary>
        /// Uses the component's own name when no subcomponent is given and passes a throwaway
        /// fireAgain flag, so a caller can raise an information event in one call.
        /// </summary>
        public void ComponentFireInformationShort(int informationCode, string subComponent, string description)
        {
            if (string.IsNullOrEmpty(subComponent))
                subComponent = base.ComponentMetaData.Name;

            bool fireAgain = false;
            this.ComponentFireInformation(informationCode, subComponent, description, string.Empty, 0, ref fireAgain);
        }

        /// <summary>
        /// This helper and the next forward to PipelineComponent's static conversions;
        /// GetPipelineBlockType chains them to choose the managed type of each bulk copy column.
        /// </summary>
        public Type BufferTypeToDataRecordType(DataType type)
        {
            return PipelineComponent.BufferTypeToDataRecordType(type);
        }

        public DataType ConvertBufferDataTypeToFitManaged(DataType dt, ref bool isLong)
        {
            return PipelineComponent.ConvertBufferDataTypeToFitManaged(dt, ref isLong);
        }

        public int BatchSize { get { return 0; } }

        #endregion

        #region Private Methods

        /// <summary>
        /// Creates all of the custom properties
        /// </summary>
        private void CreateCustomProperties()
        {
            //the table in the database to upsert data to
            CreateCustomProperty<string>(
                DestinationTableNameProperty,
                "The table where the data will be upserted",
                string.Empty,
                string.Empty,
                true);

            //the lookups the user sets up in the UI
            IDTSCustomProperty100 lookupsProp =
                CreateCustomProperty<string>(LookupsProperty,
                    "Lookups that are defined in the UI",
                    string.Empty,
                    string.Empty,
                    true);
            // ContainsID flags the value as holding '#'-prefixed lineage IDs, which is the stored
            // form of the lookup criteria that ReplaceLookupHashPositionsWithLineageIDs expands at
            // run time.
            lookupsProp.ContainsID = true;

            //debug mode
            CreateCustomProperty<string>(
                TempTableDebugFilePathProperty,
                "Set this path if you would like to see the data in the temp table after all of the lookups have been executed",
                string.Empty,
                string.Empty,
                true);
            // Both action flags default to true. Validate rejects the pair when both are false,
            // and requires at least one key mapping when updates are on.
            CreateCustomProperty<bool>(
                ExecuteInsertsProperty,
                "Execute inserts into the fact table",
                true,
                string.Empty,
                true);
            CreateCustomProperty<bool>(
                ExecuteUpdatesProperty,
                "Execute updates into the fact table",
                true,
                string.Empty,
                true);

            // ProcessBuffer runs these scripts once per buffer, the first before the temp table
            // load and the second after the temp table is truncated. The two fail flags below
            // decide whether a SqlException stops the component or only raises a warning.
            CreateCustomProperty<string>(ScriptBeforeProperty,
                    "The sql script to run before each buffer is processed.",
                    string.Empty,
                    string.Empty,
                    true);
            CreateCustomProperty<string>(ScriptAfterProperty,
                    "The sql script to run after each buffer is processed.",
                    string.Empty,
                    string.Empty,
                    true);
            CreateCustomProperty<bool>(FailOnScriptErrorAfterProperty,
                    "Set to true if you want the component to fail if the after script throws an exception.",
                    false,
                    string.Empty,
                    true);
            CreateCustomProperty<bool>(FailOnScriptErrorBeforeProperty,
                    "Set to true if you want the component to fail if the before script throws an exception.",
                    false,
                    string.Empty,
                    true);
        }

        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failed acquire leaves no connection from an earlier call for
            // ReleaseConnections or SetupForExecute to use.
            _connection = null;

            IDTSRuntimeConnection100 runTimeConnection;
            // The collection indexer throws when no runtime connection has the expected name, so a
            // missing slot is reported with its own error code instead of as a generic exception.
            try
            {
                runTimeConnection = base.ComponentMetaData.RuntimeConnectionCollection[FactTableDestinationConnection];
            }
            catch (Exception)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(NoConnectionManagerError, out cancel, new object[] { FactTableDestinationConnection });
                throw new PipelineComponentHResultException(NoConnectionManagerError);
            }

            var cm = runTimeConnection.ConnectionManager;

            // The runtime connection slot exists, but no connection manager has been assigned to
            // it.
            if (cm == null)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(MissingConnectionManagerError, out cancel, new object[] { runTimeConnection.ConnectionManagerID });
                throw new PipelineComponentHResultException(MissingConnectionManagerError);
            }

            try
            {
                // Information messages with code 90 mark each step, so the log shows which step
                // was reached when acquisition fails.
                this.FireInformation(90, base.ComponentMetaData.Name, "Getting Connection Manager From IDTSConnectionManager");
                ConnectionManager cmWrapper = DtsConvert.GetWrapper(cm);

                this.FireInformation(90, base.ComponentMetaData.Name, "Getting DB Connection Manager From Connection Manager");
                // The result is kept only if it is an ADO.NET DbConnection; any other kind of
                // connection manager gives null here and leads to the invalid type error below.
                _connection = cmWrapper.AcquireConnection(transaction) as DbConnection;

                if (_connection == null)
                {
                    bool cancel;
                    base.ErrorSupport.FireErrorWithArgs(InvalidConnectionTypeError, out cancel,
                        new object[] { cmWrapper.Name, "ADO.NET with a connection to SQL Server 2008 or above", cmWrapper.CreationName });
                    throw new PipelineComponentHResultException(AcquireConnectionFailedError);
                }

                // The version check needs a DbConnection, so it runs only after the type test
                // above passes; 10 is the minimum accepted, which the error text states as SQL
                // Server 2008.
                if (!this.CheckSqlServerVersion(10, _connection))
                {
                    bool cancel;
                    base.ErrorSupport.FireErrorWithArgs(InvalidConnectionTypeError, out cancel,
                        new object[] { cmWrapper.Name, "ADO.NET with a connection to SQL Server 2008 or above", "The minimum version of SQL Server required for Fact Table Destination is 2008." });
                    throw new PipelineComponentHResultException(AcquireConnectionFailedError);
                }
            }
            catch (Exception ex)
            {
                // Appends one level of inner exception message, so the fired error shows the
                // nested cause as well as the outer one.
                string errorMessage = ex.Message;
                if (ex.InnerException != null)
                    errorMessage += "\n\nInner exception:" + ex.InnerException.Message;

                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel,
                    new object[] { errorMessage });
                throw new PipelineComponentHResultException(AcquireConnectionFailedError);
            }
        }

        /// <summary>
        /// Closes the connection before handing it back to the connection manager it came from,
        /// then clears the field so no later call reuses a released connection.
        /// </summary>
        public override void ReleaseConnections()
        {
            if (_connection != null)
            {
                _connection.Close();

                base.ComponentMetaData.RuntimeConnectionCollection[FactTableDestinationConnection].ConnectionManager.ReleaseConnection(_connection);
            }

            _connection = null;
        }

        /// <summary>
        /// Left empty, so a VS_NEEDSNEWMETADATA result from Validate does not cause any metadata to
        /// be rebuilt here.
        /// </summary>
        public override void ReinitializeMetaData()
        {
        }

        /// <summary>
        /// Creates or updates column mappings for external columns that reference a lookup column
        /// </summary>
        /// <param name="metaData"></param>
        /// <param name="lookups"></param>
        /// <param name="mappings"></param>
        private void UpdateColumnMappingsFromExternalColumnsWithHashColumns(IDTSComponentMetaData100 metaData, List<DimensionLookup> lookups, ref List<ColumnMapping> mappings)
        {
            var inputCollection = metaData.InputCollection[InputIndex];
            foreach (IDTSExternalMetadataColumn100 externalMetadataColumn in inputCollection.ExternalMetadataColumnCollection)
            {
                // The ColumnLookup property holds the ID of a dimension column from one of the
                // lookups; external columns without it are fed straight from the input and skipped
                // here.
                string hashLineageID = ComponentBase.GetCustomPropertyValueInCollection<string>(externalMetadataColumn.CustomPropertyCollection, ColumnLookupProperty, string.Empty);
                if (string.IsNullOrEmpty(hashLineageID)) continue;

                // An existing mapping to the same destination column only has its InputColumnID
                // repointed to the lookup column, so the IsKey and identity flags it already has
                // are kept.
                ColumnMapping mapping = mappings.FirstOrDefault(c => c.DestinationColumn == externalMetadataColumn.Name);

                if (mapping != null)
                {
                    mapping.InputColumnID = hashLineageID;
                    continue;
                }

                // Searches every lookup's dimension columns for the ID, and the first lookup that
                // owns it is used.
                var lookup = lookups.FirstOrDefault(l => l.DimensionColumns.Any(d => d.ID == hashLineageID));

                if (lookup == null)
                {
                    //more important to let component maintain things it knows about to avoid further errors
                    externalMetadataColumn.CustomPropertyCollection[ColumnLookupProperty].Value = string.Empty;
                    continue;
                }

                DimensionColumn dCol = lookup.DimensionColumns.FirstOrDefault(dc => dc.ID == hashLineageID);

                if (dCol == null)
                    continue;

                // The new mapping's source is the lookup column's alias when set, otherwise its
                // column name; for example, alias 'CustomerKey' over column 'Id' gives InputColumn
                // 'CustomerKey'. Key and identity flags come from the external column's
                // IsKeyColumn and IsIdentityColumn properties and default to false.
                mapping = new ColumnMapping()
                {
                    DestinationColumn = externalMetadataColumn.Name,
                    InputColumnID = hashLineageID,
                    InputColumn = string.IsNullOrEmpty(dCol.Alias) ? dCol.ColumnName : dCol.Alias,
                    IsKey = GetCustomPropertyValueInCollection<bool>(externalMetadataColumn.CustomPropertyCollection, "IsKeyColumn", false),
                    IsDestinationIdentity = GetCustomPropertyValueInCollection<bool>(externalMetadataColumn.CustomPropertyCollection, "IsIdentityColumn", false)
                };

                mappings.Add(mapping);

            }
        }

        /// <summary>
        /// Gets the columns in the input that will be used in the bulk copy
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        private List<SqlServerPipelineBulkCopyMapping> GetPipelineBlockMappings(IDTSInput100 input)
        {
            // Only input columns with a DestinationColumn property, copied under that destination
            // name, or with a 'Column Used In Lookup' property, copied under their own name, go
            // into the bulk copy list; all other columns are left out.
            List<SqlServerPipelineBulkCopyMapping> mappings = new List<SqlServerPipelineBulkCopyMapping>();

            foreach (IDTSInputColumn100 inputColumn in input.InputColumnCollection)
            {
                try
                {
                    IDTSCustomProperty100 destProperty = inputColumn.CustomPropertyCollection.OfType<IDTSCustomProperty100>().FirstOrDefault(cp => cp.Name == DestinationColumnProperty);
                    bool useBlockForCopy = false;
                    // The block type and long-data flag are worked out for every column, including
                    // ones that turn out to have neither property.
                    Type blockType = GetPipelineBlockType(inputColumn, ref useBlockForCopy);

                    if (destProperty != null)
                    {
                        // FindColumnByLineageID turns the column's lineage ID into its index
                        // within this input's buffer, which is how each value is read from the
                        // rows during the copy.
                        SqlServerPipelineBulkCopyMapping mapping = new SqlServerPipelineBulkCopyMapping(inputColumn.ID, inputColumn.Name, destProperty.Value.ToString(), base.BufferManager.FindColumnByLineageID(input.Buffer, inputColumn.LineageID),
                            inputColumn.DataType, blockType, useBlockForCopy, inputColumn.LineageID, inputColumn.IdentificationString);

                        mappings.Add(mapping);
                    }
                    else if (inputColumn.CustomPropertyCollection.OfType<IDTSCustomProperty100>().FirstOrDefault(cp => cp.Name == ColumnUsedInLookupProperty) != null)
                    {
                        SqlServerPipelineBulkCopyMapping mapping = new SqlServerPipelineBulkCopyMapping(inputColumn.ID, inputColumn.Name, inputColumn.Name, base.BufferManager.FindColumnByLineageID(input.Buffer, inputColumn.LineageID),
                            inputColumn.DataType, blockType, useBlockForCopy, inputColumn.LineageID, inputColumn.IdentificationString);

                        mappings.Add(mapping);
                    }
                }
                catch
                {

                }

            }

            return mappings;
        }

        private Type GetPipelineBlockType(IDTSInputColumn100 inputColumn, ref bool isLong)
        {
            // Normalizes the buffer type to one the managed API can read and sets isLong through
            // the library call, then maps the result to the .NET type a data record would return.
            DataType convertedType = ConvertBufferDataTypeToFitManaged(inputColumn.DataType, ref isLong);

            Type blockType = BufferTypeToDataRecordType(convertedType);

            return blockType;
        }

        /// <summary>
        /// Gets all the variables from the script tags in lookup criteria. These tags are '<@@Namespace::Variable>'
        /// </summary>
        /// <param name="lookups"></param>
        /// <returns></returns>
        private Dictionary<string, string> CreateScriptTaskColumns(List<DimensionLookup> lookups)
        {
            // Matches tags such as '<@@User::BatchId>' and captures 'User::BatchId'. The namespace
            // part may also contain '$' or a backslash, and either one or two colons are accepted
            // as the separator.
            Regex regex = new Regex(@"<@@([\\$a-zA-Z0-9_]+::?[a-zA-Z0-9_]+)>");
            Dictionary<string, string> scriptColumns = new Dictionary<string, string>();

            foreach (DimensionLookup lookup in lookups)
            {
                foreach (Match match in regex.Matches(lookup.LookupCriteria))
                {
                    var variableName = match.Groups[1].Value;
                    // Each variable's value is read and turned into invariant-culture text, so
                    // numbers and dates render the same on any machine. A variable used in several
                    // lookups is read again, and the last value read is the one kept.
                    var value = Convert.ToString(GetVariableValue(variableName), CultureInfo.InvariantCulture);
                    scriptColumns[variableName] = value;
                }
            }

            return scriptColumns;
        }

        /// <summary>
        /// Called right before the ProcessInput method executes
        /// </summary>
        protected override void SetupForExecute()
        {
            // The steps here run in a fixed order: '#ID' tokens must become [Input].[Column] text
            // before GetInputColumnsUsedInLookup parses that text, and the controller must be
            // fully configured before Initialize and CreateTempTable.
            this._tableName = ((string)this.ComponentMetaData.CustomPropertyCollection[DestinationTableNameProperty].Value).ToString();

            string tempTableDebugPath = ((string)this.ComponentMetaData.CustomPropertyCollection[TempTableDebugFilePathProperty].Value).ToString();

            // A debug path whose directory does not exist is blanked after an information message,
            // so the run continues without a debug file; for example, 'C:\missing\temp.csv' is
            // dropped when 'C:\missing' is absent.
            if (!string.IsNullOrEmpty(tempTableDebugPath))
            {
                if (!Directory.Exists(Path.GetDirectoryName(tempTableDebugPath)))
                {
                    FireInformation(0, this.ComponentMetaData.Name,
                        string.Format(CultureInfo.InvariantCulture, "Path {0} doesn't exist. Will not write temp file.", tempTableDebugPath));
                    tempTableDebugPath = string.Empty;
                }
            }

            bool executeInserts = Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection[ExecuteInsertsProperty].Value);
            bool executeUpdates = Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection[ExecuteUpdatesProperty].Value);

            this._mappings = this.CreateColumnMappingsFromMetadata();

            string lookupsString = ((string)this.ComponentMetaData.CustomPropertyCollection[LookupsProperty].Value).ToString();
            // The lookups are kept as XML in a string property and deserialized fresh on every
            // run.
            this._lookups = ListToXmlSerializer.DeserializeListObject<DimensionLookup>(lookupsString);

            // Turns stored tokens such as '#57' into '[Source].[Amount]', the form the lookup
            // column parsing below expects.
            this.ReplaceLookupHashPositionsWithLineageIDs(ref this._lookups);

            // Adds or repoints mappings for destination columns fed from lookup columns; this
            // needs the deserialized lookups, so it comes after them.
            this.UpdateColumnMappingsFromExternalColumnsWithHashColumns(ComponentMetaData, this._lookups, ref this._mappings);

            //contains all of the input columns that must be sent to the DB for the lookups
            List<InputColumnInfo> inputColsUsedInLookup = GetInputColumnsUsedInLookup(this._lookups, this.ComponentMetaData.InputCollection[InputIndex].InputColumnCollection);

            //get script variables
            Delegates.ComponentFireInformation fireInfo = this.FireInformation;
            // Variable values are read once here, so the controller receives a snapshot taken at
            // setup rather than values read per buffer.
            var scriptVariables = CreateScriptTaskColumns(this._lookups);

            _dataController = FactTableControllerFactory.GetFactTableController(this._connection, this._tableName, this._mappings,
                this._lookups, inputColsUsedInLookup, GetPipelineBlockMappings(ComponentMetaData.InputCollection[InputIndex]), scriptVariables);
            
            //always get the latest
            _scriptBefore = this.ComponentMetaData.CustomPropertyCollection[ScriptBeforeProperty].Value?.ToString();

            //always get the latest
            _afterScript = this.ComponentMetaData.CustomPropertyCollection[ScriptAfterProperty].Value?.ToString();
            // The fail flags are read here, together with the script text, and are checked only
            // when a script throws a SqlException.
            this._failOnScriptErrorBefore = Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection[FailOnScriptErrorBeforeProperty].Value);
            this._failOnScriptErrorAfter = Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection[FailOnScriptErrorAfterProperty].Value);
            
            _dataController.ExecuteInserts = executeInserts;
            _dataController.ExecuteUpdates = executeUpdates;
            _dataController.CommandTimeout = 0;
            _dataController.FireInformation = fireInfo;
            _dataController.DebugFilePath = tempTableDebugPath;
            // Initialize runs before CreateTempTable. The temp table it creates is filled and
            // truncated for each buffer, and at end of rowset it may be cleaned up.
            _dataController.Initialize();
            _dataController.CreateTempTable();
        }

        /// <summary>
        /// Replaces the #LineageID tokens in the lookup criteria with the [Input].[Column] names
        /// </summary>
        /// <param name="lookups"></param>
        private void ReplaceLookupHashPositionsWithLineageIDs(ref List<DimensionLookup> lookups)
        {
            foreach (DimensionLookup lookup in lookups)
            {
                if (!string.IsNullOrEmpty(lookup.LookupCriteria))
                {
                    // Tokens are '#' followed by a lineage ID, for example '#57'.
                    Regex hashRegex = new Regex(@"#(\d+)");
                    var hashMatches = hashRegex.Matches(lookup.LookupCriteria);
                    foreach (Match match in hashMatches)
                    {
                        int lineageID = Convert.ToInt32(match.Groups[1].Value);

                        // A lineage ID that matches no input column leaves its token unchanged in
                        // the criteria.
                        IDTSInputColumn100 col = ComponentMetaData.InputCollection[InputIndex].InputColumnCollection.GetInputColumnByLineageID(lineageID);
                        if (col != null)
                        {
                            string linkText = string.Format("[{0}].[{1}]", col.UpstreamComponentName, col.Name);
                            // The lookahead stops '#5' from also matching the start of '#57'.
                            // Every copy of a token is replaced at once, so a repeated match later
                            // in the loop finds nothing left. The evaluator returns linkText
                            // literally, so a '$' in a column name is not read as a substitution.
                            lookup.LookupCriteria = Regex.Replace(lookup.LookupCriteria, Regex.Escape(match.Groups[0].Value) + @"(?!\d)", m => linkText);
                        }

                    }
                }

            }
        }

        /// <summary>
        /// Gets all of the columns that are used in lookups
        /// </summary>
        /// <param name="lookups"></param>
        /// <param name="inputColumns"></param>
        /// <returns></returns>
        private static List<InputColumnInfo> GetInputColumnsUsedInLookup(List<DimensionLookup> lookups, IDTSInputColumnCollection100 inputColumns)
        {
            //only columns that we care about are those from the input placed in the lookup. get these
            Regex re = new Regex(@"\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]", RegexOptions.IgnoreCase);

            List<IDTSInputColumn100> inputColsUsedInLookup = new List<IDTSInputColumn100>();

            foreach (DimensionLookup lookup in lookups)
            {
                // The first bracketed part is taken as the upstream component name and the second
                // as the column name; for example, '[Sales Source].[Amount]' gives 'Sales Source'
                // and 'Amount'. The character between the brackets may be any character, not only
                // a dot.
                MatchCollection mc = re.Matches(lookup.LookupCriteria);

                if (mc.Count > 0)
                {
                    foreach (Match m in mc)
                    {
                        string colName = m.Groups[2].Value;
                        string upstreamName = m.Groups[1].Value;

                        var inputCol = inputColumns.OfType<IDTSInputColumn100>().FirstOrDefault(c => c.Name == colName && c.UpstreamComponentName == upstreamName);

                        // A bracketed pair that matches no input column stops setup with an
                        // exception naming the column, the input, the lookup and its criteria.
                        if (inputCol == null)
                        {
                            throw new ApplicationException(string.Format(CultureInfo.InvariantCulture, "Could not locate column '{0}' from Input '{1}' for lookup '{2}'. "
                                + "The criteria used is '{3}'. Please verify this column exists in the input specified.",
                                colName, upstreamName, lookup.DisplayName, lookup.LookupCriteria));
                        }

                        // Duplicates are removed by IdentificationString, so a column used in
                        // several lookups is passed on once.
                        if (inputColsUsedInLookup.All(c => c.IdentificationString != inputCol.IdentificationString))
                            inputColsUsedInLookup.Add(inputCol);
                    }
                }

            }

            // Reduces each column to its name, data type, length, precision and scale for the
            // controller, keeping the order in which columns were first used.
            List<InputColumnInfo> columns = inputColsUsedInLookup.Select(ic => new InputColumnInfo(ic.Name, ic.DataType, ic.Length, ic.Precision, ic.Scale)).ToList();

            return columns;

        }

        /// <summary>
        /// Check for any issues with the destination table
        /// </summary>
        /// <returns></returns>
        private string ValidateDestinationPropertyExists()
        {
            if (string.IsNullOrEmpty(((string)this.ComponentMetaData.CustomPropertyCollection[DestinationTableNameProperty].Value).ToString()))
            {
                return "Destination Table cannot be empty.";
            }

            return string.Empty;
        }

        /// <summary>
        /// Validates the component and its defined metadata
        /// </summary>
        /// <returns>Returns the validation status as a value from the DTSValidation enum</returns>
        public override DTSValidationStatus Validate()
        {
            // Runs the licensing check for this component before any other validation.
            Licensing.CheckLicense("IsFactTableDestinationEnabled");

            //only one input is allowed
            bool cancel;
            if (this.ComponentMetaData.InputCollection.Count != 1)
            {
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel, new object[] { "Incorrect number of inputs. Only one is allowed" });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            string destTableError = this.ValidateDestinationPropertyExists();
            if (destTableError.Length > 0)
            {
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel, new object[] { destTableError });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Invalid input columns ask the designer for new metadata rather than marking the
            // component broken.
            if (!this.ComponentMetaData.AreInputColumnsValid)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // Direct unboxing casts, since CreateCustomProperties and UpgradeComponent create both
            // properties as bool.
            bool shouldDoInserts = (bool)(this.ComponentMetaData.CustomPropertyCollection[ExecuteInsertsProperty]).Value;
            bool shouldDoUpdates = (bool)(this.ComponentMetaData.CustomPropertyCollection[ExecuteUpdatesProperty]).Value;

            if (!shouldDoInserts && !shouldDoUpdates)
            {
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel, new object[] { "Both destination actions of Execute Inserts and Execute Updates are set to false. You must choose at least one action to perform." });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Builds mappings the same way SetupForExecute does, but into locals, so validation
            // never changes the run-time fields. Lookup tokens are not rewritten here because only
            // dimension column IDs are needed.
            List<ColumnMapping> mappings = this.CreateColumnMappingsFromMetadata();

            List<DimensionLookup> lookups;
            try
            {
                string lookupsString = ((string)this.ComponentMetaData.CustomPropertyCollection[LookupsProperty].Value).ToString();
                lookups = ListToXmlSerializer.DeserializeListObject<DimensionLookup>(lookupsString);
            }
            catch (Exception ex)
            {
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel,
                    new object[] { string.Format(CultureInfo.InvariantCulture,
                        "The lookups data could not be deserialized. This is usually because the xml was corrupted for the 'Lookups' property stored in the package. Error was '{0}'", ex.Message) });
                return DTSValidationStatus.VS_ISBROKEN;
            }
          

            this.UpdateColumnMappingsFromExternalColumnsWithHashColumns(ComponentMetaData, lookups, ref mappings);

            // Counted after lookup-fed mappings are added, so a table fed only through lookups
            // still passes this check.
            if (!mappings.Any())
            {
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel, new object[] { "At least one mapping must be declared to send data to the fact table." });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Updates need at least one key mapping; for example, inserts off and updates on with
            // no IsKey mapping fails, while inserts alone need no key.
            if (shouldDoUpdates)
            {
                if (!mappings.Any(m => m.IsKey))
                {
                    base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel, new object[] { "Execute Updates is set to true but no keys are defined on the column mappings. Please choose at least one key." });
                    return DTSValidationStatus.VS_ISBROKEN;
                }
            }
            
            // The schema check runs last, after every property check has passed; any result other
            // than valid is returned as is and base.Validate is skipped.
            DTSValidationStatus status = ValidateDestinationTableColumns();

            if (status != DTSValidationStatus.VS_ISVALID)
                return status;

            return base.Validate();
        }

        private DTSValidationStatus ValidateDestinationTableColumns()
        {
            //get the column names that exist on the destination
            object destTable = this.ComponentMetaData.CustomPropertyCollection[DestinationTableNameProperty].Value;
            List<string> newMetaDataColumns = new List<string>();
            List<string> missingDestColumns = new List<string>();
            IDTSInput100 input = ComponentMetaData.InputCollection[InputIndex];

            IEnumerable<ExternalMetadataColumnCopy> destSchemaTableColumns;

            try
            {
                // Reads the destination columns through _connection. Only a SqlException is turned
                // into VS_ISBROKEN here; any other exception propagates.
                destSchemaTableColumns = GetDestinationSchemaTableColumns(destTable.ToString(), FactTableDestinationConnection, _connection);
            }
            catch (SqlException sex)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel, new object[]{
                    string.Format(CultureInfo.InvariantCulture, "Could not get the columns for '{0}'. Error was '{1}'", destTable, sex.Message)});
                return DTSValidationStatus.VS_ISBROKEN;
            }

            //go through each external column and determine if it still exists
            foreach (IDTSExternalMetadataColumn100 exCol in input.ExternalMetadataColumnCollection)
            {
                // The name match here is exact and case-sensitive; a column that is not found is
                // collected and reported after the loop.
                ExternalMetadataColumnCopy externalCol = destSchemaTableColumns.FirstOrDefault(c => c.Name == exCol.Name);
                if (externalCol == null)
                {
                    missingDestColumns.Add(exCol.Name);
                    continue;
                }

                var length = externalCol.Length;
                var precision = externalCol.Precision;
                var scale = externalCol.Scale;

                // Length differences raise a warning only for string types, and only when the
                // metadata column is longer than the table's; for example, 100 against 50 warns
                // while 30 against 50 stays silent.
                if (exCol.Length != length)
                {
                    if (exCol.DataType == DataType.DT_WSTR || exCol.DataType == DataType.DT_STR)
                    {
                        if (exCol.Length > length)
                        {
                            this.ComponentMetaData.FireWarning(9, this.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture,
                                "The external metadata column '{0}' has a length of {1} which does not match the length of {2} for the column in the destination table.", exCol.Name, exCol.Length, length), "", 0);
                        }
                    }
                }

                // For numeric and decimal columns each mismatch adds its own phrase. With both,
                // the warning reads '... has a precision of 18 which does not match the precision
                // of 10 and has a scale of 4 which does not match the scale of 2 ...'.
                if (exCol.DataType == DataType.DT_NUMERIC || exCol.DataType == DataType.DT_DECIMAL)
                {
                    if (exCol.Precision != precision || exCol.Scale != scale)
                    {
                        string precisionWarning = string.Empty;
                        string scaleWarning = string.Empty;

                        if (exCol.Precision != precision)
                        {
                            precisionWarning = string.Format(CultureInfo.InvariantCulture, "has a precision of {0} which does not match the precision of {1}", exCol.Precision, precision);
                        }

                        if (exCol.Scale != scale)
                        {
                            scaleWarning = string.Format(CultureInfo.InvariantCulture, "has a scale of {0} which does not match the scale of {1}", exCol.Scale, scale);

                            if (!string.IsNullOrEmpty(precisionWarning))
                                scaleWarning = "and " + scaleWarning;
                        }

                        this.ComponentMetaData.FireWarning(9, this.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture,
                                "The external metadata column '{0}' {1} {2} for the column in the destination table.", exCol.Name, precisionWarning, scaleWarning), "", 0);
                    }

                }
            }

            //hard failure when a column is missing, indicates schema differendces
            if (missingDestColumns.Count > 0)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel, new object[] { string.Format(CultureInfo.InvariantCulture, "There are missing columns from the destination table '{0}'. These columns should be removed from the Upsert Destination metadata. The missing column(s) are '{1}'", destTable, string.Join(",", missingDestColumns.ToArray())) });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            //warn about columns that are not there
            foreach (ExternalMetadataColumnCopy destCol in destSchemaTableColumns)
            {
                // This comparison ignores case under the current culture. Table columns with no
                // matching external column only raise a warning, not a failure.
                if (!input.ExternalMetadataColumnCollection.Cast<IDTSExternalMetadataColumn100>().Any(e => string.Equals(e.Name, destCol.Name, StringComparison.CurrentCultureIgnoreCase)))
                    newMetaDataColumns.Add(destCol.Name);
            }

            if (newMetaDataColumns.Count > 0)
            {
                this.ComponentMetaData.FireWarning(9, this.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture,
                    "There are new columns from the destination table '{0}' that should to be added to the Upsert Destination. The new column(s) are '{1}'",
                    destTable,
                    string.Join(",", newMetaDataColumns.ToArray())
                    ), "", 0);
            }

            // Length, precision, scale and new-column warnings alone still give VS_ISVALID.
            return DTSValidationStatus.VS_ISVALID;
        }

        #endregion

        #region Overrides of IExtendedPipelineComponent
        /// <summary>
        /// The name that appears on the component when it is placed on the dataflow design surface
        /// </summary>
        protected override string InitialName
        {
            get { return "TF Fact Table Destination"; }
        }

        /// <summary>
        /// The description that appears on the component when it is placed on the dataflow design surface
        /// </summary>
        protected override string InitialDescription
        {
            get { return "Fact Table Destination provides functionality to insert data into fact tables using source data and dimension table lookups."; }
        }

        protected override void SetupComponent()
        {
            // Runs when the component is first created. It defines the connection slot that
            // AcquireConnections looks up by name, all custom properties, the single input and the
            // error output.
            base.ComponentMetaData.UsesDispositions = true;
            base.ComponentMetaData.ContactInfo = "TF Fact Table Destination;GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example";

            //setup the connection to use
            IDTSRuntimeConnection100 connection = base.ComponentMetaData.RuntimeConnectionCollection.New();

            //set the name and the description
            connection.Name = FactTableDestinationConnection;
            connection.Description = "Connection to the fact table destination database";

            //create all of the properties
            CreateCustomProperties();

            //always have one input and one error output
            IDTSInput100 input = base.ComponentMetaData.InputCollection.New();
            input.Name = "Fact Table Destination Input";
            // HasSideEffects keeps the data flow from removing this component as unused, since it
            // has no regular outputs.
            input.HasSideEffects = true;
            input.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            input.ExternalMetadataColumnCollection.IsUsed = true;

            //Error Output
            base.AddErrorOutput("Error Output", base.ComponentMetaData.InputCollection[0].ID, 1);

            //Setup the error column
            IDTSOutputColumn100 outputCol = base.ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            outputCol.Name = "ErrorDescription";
            outputCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            //turn on dispositions
            base.ComponentMetaData.UsesDispositions = true;
            // Marks the component as checking its stored external columns against the destination,
            // which ValidateDestinationTableColumns does.
            base.ComponentMetaData.ValidateExternalMetadata = true;
        }

        /// <summary>
        /// Called once per input column during execution validation
        /// </summary>
        /// <param name="currentInputColumn">UsageType will be UT_IGNORED if there's a column we don't use, otherwise it's READWRITE</param>
        /// <param name="usageType"></param>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Called once per input column during validation
        /// </summary>
        /// <param name="virtualInputColumn"></param>
        /// <param name="usageType"></param>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Performs destination processing for the component
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // A final buffer that still holds rows has them processed before the cleanup below.
            if (!buffer.EndOfRowset || buffer.RowCount > 0)
            {
                // The order for each buffer is: before script, load into the temp table, lookup
                // updates, merge, counters, truncate, after script. Because the truncate comes
                // before the after script, that script never sees this buffer's temp rows.
                this.RunBeforeScript();

                //send data to temp table
                
                try
                {
                    _dataController.SendBufferDataToTempTable(buffer, 0);
                }
                catch (InvalidOperationException ioe)
                {
                    // A load failure with this text is rethrown with a hint about mismatched
                    // mapping types; any other InvalidOperationException is rethrown unchanged.
                    if (ioe.Message.Contains("The given value of type"))
                    {
                        throw new InvalidOperationException(
                            string.Format(CultureInfo.InvariantCulture,
                                "An error was detected while copying data to the temp table that is usually caused by mapping source / lookup columns to destination columns with different data types (e.g. string to int). Here is the full error message '{0}'", ioe.Message)
                                );
                    }

                    throw;
                }

                // Works on the rows just loaded into the temp table, so it has to come after the
                // load and before the merge.
                _dataController.RunLookupUpdates();

                try
                {
                    _dataController.MergeDataToFactTable();
                }
                catch (SqlException sex)
                {
                    // A foreign key failure from the merge is rethrown with a hint about lookup
                    // setup; any other SqlException propagates unchanged.
                    if (sex.Message.Contains("FOREIGN KEY constraint"))
                    {
                        throw new Exception(
                            string.Format(CultureInfo.InvariantCulture,
                                "A foreign key violation was detected. This is usually caused by an invalid lookup configuration or inserting a default value into a column where a foreign key exists. Full error message: '{0}'", sex.Message)
                                );
                    }

                    throw;
                }

                // The controller's counts cover only the merge just run, so they are summed here;
                // for example, buffers giving 8000/2000 and 500/0 end with totals of 8500 inserted
                // and 2000 updated.
                _rowsInsertedCount += _dataController.RecordsInserted;
                _rowsUpdatedCount += _dataController.RecordsUpdated;

                if (this.DebugMode)
                    this.FireInformation(0, base.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Inserts: {0}, Updates: {1}", _dataController.RecordsInserted, _dataController.RecordsUpdated));

                // Adds both counts together, so 8000 inserts plus 2000 updates add 10000 to the
                // counter.
                base.ComponentMetaData.IncrementPipelinePerfCounter(RowsWrittenCounter, _dataController.RecordsInserted + _dataController.RecordsUpdated);

                _dataController.TruncateTempTable();
                this.RunAfterScript();
            }

            if (buffer.EndOfRowset)
            {
                // At end of rowset only a controller that implements IDoesCleanupTempTable gets a
                // cleanup call; other controllers get no call here.
                var cleaner = _dataController as IDoesCleanupTempTable;
                if (cleaner == null)
                    return;

                cleaner.CleanupTempTable();
            }
            
        }

        private void RunBeforeScript()
        {
            // Only a SqlException is handled. With the fail flag set, the error is fired and the
            // component stops; otherwise a warning carries the script text and message, and the
            // buffer is processed as usual.
            if (string.IsNullOrEmpty(_scriptBefore))
                return;

            try
            {
                _dataController.ExecuteScript(_scriptBefore);
            }
            catch (SqlException e)
            {
                if (_failOnScriptErrorBefore)
                {
                    bool cancel;
                    base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel,
                        new object[] 
                        {
                            string.Format(CultureInfo.InvariantCulture, "The before script of '{0}' failed with the following error message: {1}",_scriptBefore, e.Message)
                        });
                    throw new PipelineComponentHResultException(ComponentFailedError);
                }

                FireWarning(
                            string.Format(CultureInfo.InvariantCulture, "The before script '{1}' failed with the following error message '{0}'",
                            e.Message, _scriptBefore)
                            );
            }
        }

        private void RunAfterScript()
        {
            // Same handling as RunBeforeScript, but with the after script and its own fail flag;
            // it runs once the buffer's temp rows are gone.
            if (string.IsNullOrEmpty(_afterScript))
                return;

            try
            {
                _dataController.ExecuteScript(_afterScript);
            }
            catch (SqlException e)
            {
                if (_failOnScriptErrorAfter)
                {
                    bool cancel;
                    base.ErrorSupport.FireErrorWithArgs(GeneralComponentError, out cancel,
                        new object[] 
                        {
                            string.Format(CultureInfo.InvariantCulture, "The after script of '{0}' failed with the following error message: {1}",_afterScript, e.Message)
                        });
                    throw new PipelineComponentHResultException(ComponentFailedError);
                }

                FireWarning(
                            string.Format(CultureInfo.InvariantCulture, "The after script '{1}' failed with the following error message '{0}'",
                            e.Message, _afterScript)
                            );
            }
        }

        /// <summary>
        ///  Finalize the input
        /// </summary>
        /// <param name="inputId"></param>
        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Deletion of inputs not supported
        /// </summary>
        /// <param name="inputID"></param>
        public override void DeleteInput(int inputID)
        {
            this.PreventDeleteInput();
            //the base class is not called since it would delete
            //the input which we don't want
        }

        /// <summary>
        /// Deletion of outputs not supported
        /// </summary>
        public override void DeleteOutput(int outputID)
        {
            // Together with the other Prevent overrides, this keeps the fixed layout of one input
            // and one error output that Validate checks for and SetupComponent creates.
            PreventDeleteOutput();
        }

        /// <summary>
        /// Inserting inputs not supported
        /// </summary>
        public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputID)
        {
            PreventInsertInput();
            return null;
        }

        /// <summary>
        /// Inserting outputs not supported
        /// </summary>
        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            PreventInsertOutput();
            return null;
        }

        public override void PostExecute()
        {
            bool cancel = false;
            // Reports the totals gathered over all buffers; the ref flag passed is only the
            // fireAgain value and is not used afterwards.
            this.ComponentMetaData.FireInformation(0, this.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Total # Inserted Rows: {0}", this._rowsInsertedCount), string.Empty, 0, ref cancel);
            this.ComponentMetaData.FireInformation(0, this.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Total # Updated Rows: {0}", this._rowsUpdatedCount), string.Empty, 0, ref cancel);
            base.PostExecute();
        }

        protected override void UpgradeComponent(int version)
        {
            // Reads CurrentVersion from this class's DtsPipelineComponentAttribute, so the upgrade
            // target always follows the attribute.
            int componentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int metadataVersion = base.ComponentMetaData.Version;

            if (componentVersion != metadataVersion)
            {
                // The steps cascade: every block at or above the stored version runs. For example,
                // metadata version 2 runs the blocks for 2, 3 and 4, while version 4 runs only the
                // last block.
                if (metadataVersion <= 1)
                {
                    CreateCustomProperty<string>(
                       "Temporary Table Debug File Path",
                       "Set this path if you would like to see the data in the temp table after all of the lookups have been executed",
                       string.Empty,
                       string.Empty,
                       true);
                }

                if (metadataVersion <= 2)
                {
                    CreateCustomProperty<bool>(
                        "Execute Inserts",
                        "Execute inserts into the fact table",
                        true,
                        string.Empty,
                        true);
                    CreateCustomProperty<bool>(
                        "Execute Updates",
                        "Execute updates into the fact table",
                        true,
                        string.Empty,
                        true);
                }

                if (metadataVersion <= 3)
                {
                    // Marks the property as holding lineage IDs, then rewrites the criteria from
                    // '[Input].[Column]' names to tokens. For example, '[Source].[Amount]' becomes
                    // '#57' when that column's lineage ID is 57, which is the stored form
                    // SetupForExecute expects.
                    base.ComponentMetaData.CustomPropertyCollection[LookupsProperty].ContainsID = true;

                    string lookupsString = ((string)this.ComponentMetaData.CustomPropertyCollection[LookupsProperty].Value).ToString();
                    var lookups = ListToXmlSerializer.DeserializeListObject<DimensionLookup>(lookupsString);
                    this.ReplaceLookupHashNamesWithPositions(ref lookups);
                    string newLookupContents = ListToXmlSerializer.SerializeListObject<DimensionLookup>(lookups);
                    this.ComponentMetaData.CustomPropertyCollection[LookupsProperty].Value = newLookupContents;
                }

                if (metadataVersion <= 4)
                {
                    CreateCustomProperty<string>("Before Script",
                        "The sql script to run before each buffer is processed.",
                        string.Empty,
                        string.Empty,
                        true);
                    CreateCustomProperty<string>("After Script",
                            "The sql script to run after each buffer is processed.",
                            string.Empty,
                            string.Empty,
                            true);
                    CreateCustomProperty<bool>("Fail Component If After Script Throws Exception",
                            "Set to true if you want the component to fail if the after script throws an exception.",
                            false,
                            string.Empty,
                            true);
                    CreateCustomProperty<bool>("Fail Component If Before Script Throws Exception",
                            "Set to true if you want the component to fail if the before script throws an exception.",
                            false,
                            string.Empty,
                            true);
                }

                // The new version is stamped last, so on the next load the version check finds
                // nothing left to upgrade.
                base.ComponentMetaData.Version = componentVersion;
            }
        }

        //needed for lineageID clean up
        private void ReplaceLookupHashNamesWithPositions(ref List<DimensionLookup> lookups)
        {
            Regex re = new Regex(@"\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]", RegexOptions.IgnoreCase);
            var inputColumns = base.ComponentMetaData.InputCollection[InputIndex];

            foreach (DimensionLookup lookup in lookups)
            {
                MatchCollection mc = re.Matches(lookup.LookupCriteria);

                if (mc.Count > 0)
                {
                    foreach (Match m in mc)
                    {
                        string colName = m.Groups[2].Value;
                        string upstreamName = m.Groups[1].Value;

                        // Names that match no current input column are left as they are.
                        var inputCol = inputColumns.InputColumnCollection.OfType<IDTSInputColumn100>().FirstOrDefault(c => c.Name == colName && c.UpstreamComponentName == upstreamName);

                        if (inputCol == null)
                            continue;

                        // string.Replace swaps every occurrence of the matched text at once, so a
                        // pair repeated in the criteria is converted on its first match.
                        lookup.LookupCriteria = lookup.LookupCriteria.Replace(m.Value, string.Format("#{0}", inputCol.LineageID));
                    }
                }
                
            }
        }
        #endregion
    }

}
