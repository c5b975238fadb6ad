using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using InputCaching;
using GarbeNix.TaskFactory.Components.Destinations.FactTable;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders;
using Microsoft.SqlServer.Dts.Pipeline;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
{
    /// <summary>
    /// Base class for a controller that can perform all of the common functions
    /// of a fact table load operation.
    /// </summary>
    public abstract class FactTableControllerBase
    {
        /// <summary>
        /// Kept private so that only Initialize can read these mappings, when it prepares the bulk
        /// copy into the temp table.
        /// </summary>
        private readonly List<SqlServerPipelineBulkCopyMapping> m_sqlBulkCopyMappings;

        /// <summary>
        /// Created by Initialize; SendBufferDataToTempTable throws a null reference if it is called
        /// before Initialize.
        /// </summary>
        private SqlServerPipelineBufferBulkCopyReader _sqlBulkCopy;

        /// <summary>
        /// Constructor for the Fact Table Base Controller
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="factTableName"></param>
        /// <param name="columnMappings"></param>
        /// <param name="lookups"></param>
        /// <param name="lookupColumns"></param>
        /// <param name="sqlBulkCopyMappings"></param>
        /// <param name="variables"></param>
        protected FactTableControllerBase(IDbConnection connection, string factTableName, List<ColumnMapping> columnMappings,
                                          List<DimensionLookup> lookups, List<InputColumnInfo> lookupColumns, List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings,
                                          Dictionary<string, string> variables)
        {
            #region Checks

            // Every collection and the connection are checked up front because later steps use
            // them without further null checks.
            if (connection == null) throw new ArgumentNullException("connection");
            if (columnMappings == null) throw new ArgumentNullException("columnMappings");
            if (lookups == null) throw new ArgumentNullException("lookups");
            if (lookupColumns == null) throw new ArgumentNullException("lookupColumns");
            if (sqlBulkCopyMappings == null) throw new ArgumentNullException("sqlBulkCopyMappings");
            if (variables == null) throw new ArgumentNullException("variables");
            // An empty name is rejected as well as null, because the temp table name and every
            // generated statement are derived from it.
            if (String.IsNullOrEmpty(factTableName)) throw new ArgumentNullException("factTableName");

            #endregion

            // A timeout of zero means the command waits without limit, which is how ADO.NET treats
            // a command timeout of zero.
            CommandTimeout = 0;
            RecordsInserted = 0;
            // Both inserts and updates are enabled by default; they must be set before Initialize,
            // because the merge statement is built there.
            ExecuteInserts = true;
            ExecuteUpdates = true;
            DebugFilePath = string.Empty;

            Connection = connection;
            FactTableName = factTableName;
            ColumnMappings = columnMappings;
            Lookups = lookups;
            m_sqlBulkCopyMappings = sqlBulkCopyMappings;
            LookupColumns = lookupColumns;
            Variables = variables;
        }

        /// <summary>
        /// Gets or sets the command timeout.
        /// </summary>
        /// <value>
        /// The command timeout.
        /// </value>
        public int CommandTimeout { get; set; }

        /// <summary>
        /// The dictionary of lookup updates that need to be run.
        /// </summary>
        internal Dictionary<string, string> lookupUpdateStatements = new Dictionary<string, string>();

        /// <summary>
        /// The lookup null check statements.
        /// </summary>
        internal Dictionary<string, string> nullValidationStatements = new Dictionary<string, string>();

        /// <summary>
        /// Gets or sets a value indicating whether [execute inserts].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [execute inserts]; otherwise, <c>false</c>.
        /// </value>
        public bool ExecuteInserts { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [execute updates].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [execute updates]; otherwise, <c>false</c>.
        /// </value>
        public bool ExecuteUpdates { get; set; }

        /// <summary>
        /// Gets or sets the component fire information delegate
        /// </summary>
        /// <value>
        /// The component fire information delegate.
        /// </value>
        public Delegates.ComponentFireInformation FireInformation { get; set; }

        /// <summary>
        /// Gets the number of number of records inserted during the merge operation
        /// </summary>
        /// <value>
        /// The record counts for the fact table.
        /// </value>
        public uint RecordsInserted { get; protected set; }

        /// <summary>
        /// Gets the number of number of records updated during the merge operation
        /// </summary>
        /// <value>
        /// The record counts for the fact table.
        /// </value>
        public uint RecordsUpdated { get; protected set; }

        /// <summary>
        /// Gets or sets the debug file path.
        /// </summary>
        /// <value>
        /// The debug file path.
        /// </value>
        internal string DebugFilePath { get; set; }

        /// <summary>
        /// Gets or sets the column mappings.
        /// </summary>
        /// <value>
        /// The column mappings.
        /// </value>
        protected List<ColumnMapping> ColumnMappings { get; set; }

        /// <summary>
        /// Gets or sets the connection.
        /// </summary>
        /// <value>
        /// The connection.
        /// </value>
        protected IDbConnection Connection { get; set; }

        /// <summary>
        /// Gets or sets the name of the fact table.
        /// </summary>
        /// <value>
        /// The name of the fact table.
        /// </value>
        protected string FactTableName { get; set; }

        /// <summary>
        /// Gets or sets the lookup columns.
        /// </summary>
        /// <value>
        /// The lookup columns.
        /// </value>
        protected List<InputColumnInfo> LookupColumns { get; set; }

        /// <summary>
        /// Gets or sets the lookups.
        /// </summary>
        /// <value>
        /// The lookups.
        /// </value>
        protected List<DimensionLookup> Lookups { get; set; }

        /// <summary>
        /// Gets or sets the merge statement.
        /// </summary>
        /// <value>
        /// The merge statement.
        /// </value>
        protected string MergeStatement { get; set; }

        /// <summary>
        /// Gets or sets the table definition.
        /// </summary>
        /// <value>
        /// The table definition.
        /// </value>
        protected ITableDefintion TableDefinition { get; set; }

        /// <summary>
        /// Gets or sets the temporary table builder.
        /// </summary>
        /// <value>
        /// The temp table builder.
        /// </value>
        protected CreateTempTableStatementBuilderBase TempTableBuilder { get; set; }

        /// <summary>
        /// Gets or sets the name of the temporary table.
        /// </summary>
        /// <value>
        /// The name of the temporary table.
        /// </value>
        protected string TempTableName { get; set; }

        /// <summary>
        /// Gets or sets the variables.
        /// </summary>
        /// <value>
        /// The variables.
        /// </value>
        protected Dictionary<string, string> Variables { get; set; }

        /// <summary>
        /// Creates the temporary table.
        /// </summary>
        public void CreateTempTable()
        {
            string createTempTableStatement = TempTableBuilder.GenerateCreateStatement(FactTableName, ColumnMappings);
            // FireInformation is invoked directly here, so it must be set before this call or a
            // null reference is thrown; only RaiseInformation checks for null.
            FireInformation(0, string.Empty, createTempTableStatement);
            DbFunctions.GetCommand(Connection, createTempTableStatement, CommandTimeout).ExecuteNonQuery();
        }

        /// <summary>
        /// Executes the script.
        /// </summary>
        /// <param name="script">The script.</param>
        public void ExecuteScript(string script)
        {
            // A null or empty script is skipped silently, so an optional pre or post script can be
            // passed without checking it first.
            if (string.IsNullOrEmpty(script))
                return;

            FireInformation(0, string.Empty, string.Format(CultureInfo.InvariantCulture, "Executing Script '{0}'", script));
            DbFunctions.GetCommand(Connection, script, CommandTimeout).ExecuteNonQuery();
        }

        /// <summary>
        /// Initializes the fact table load operation.
        /// </summary>
        public void Initialize()
        {
            RaiseInformation(0, string.Empty, "Setting up Temp Table Builder");
            // The table definition must exist before the temp table builder is created, because
            // the factory receives it.
            TableDefinition = GetTableDefintion();
            TempTableBuilder = TempTableBuilderFactory.GetTempTableBuilder(GetBuilderType(), Connection, TableDefinition);
            TempTableBuilder.LookupColumns = LookupColumns;
            // The temp table name is fixed here, and the merge, lookup and bulk copy steps below
            // all depend on it, so this assignment must come first.
            TempTableName = TempTableBuilder.GetTempTableName(FactTableName);

            RaiseInformation(0, string.Empty, "Setting up Merge Statement Builder");
            IFactTableMergeStatementBuilder mergeStatementBuilder = GetMergeStatementBuilder(Connection);
            List<FactTableMapping> mergeMappings = GetMergeStatementMapping(ColumnMappings, Lookups);
            // The insert and update flags are read only at this point; changing them after
            // Initialize has no effect on the merge.
            MergeStatement = mergeStatementBuilder.BuildStatement(FactTableName, TempTableName, mergeMappings, TableDefinition, ExecuteInserts, ExecuteUpdates);

            RaiseInformation(0, string.Empty, "Setting up Lookup Builder");
            ILookupUpdateBuilder lookupUpdateBuilder = GetLookupUpdateBuilder(Variables);
            // The dictionaries are keyed by DisplayName, so two lookups with the same display name
            // make Add throw; calling Initialize twice also throws for the same reason.
            foreach (DimensionLookup lookup in Lookups)
            {
                // A lookup whose builder returns an empty statement gets no update, but it can
                // still get a null validation check below.
                if (!string.IsNullOrEmpty(lookupUpdateBuilder.GetLookupUpdateStatement(TempTableName, lookup, ColumnMappings)))
                {
                    lookupUpdateStatements.Add(lookup.DisplayName, lookupUpdateBuilder.GetLookupUpdateStatement(TempTableName, lookup, ColumnMappings));
                }
                // Only lookups set to Fail are validated; any other failure action leaves
                // unmatched keys in the temp table.
                if (lookup.LookupFailureAction == DimensionLookup.LookupFailureActionEnum.Fail)
                {
                    nullValidationStatements.Add(lookup.DisplayName, lookupUpdateBuilder.GetNullValidationStatement(TempTableName, lookup, ColumnMappings));
                }
            }

            RaiseInformation(0, string.Empty, "Setting up Bulk Copy Builder");
            _sqlBulkCopy = new SqlServerPipelineBufferBulkCopyReader() { FireInformationMethod = FireInformation };
            // The bulk copy is bound to the temp table, so the temp table must be created before
            // the first buffer is written.
            _sqlBulkCopy.PrepareBulkCopy((SqlConnection)Connection, null, TempTableName, m_sqlBulkCopyMappings, CommandTimeout, -1);
        }

        /// <summary>
        /// Merges the temporary table to fact table.
        /// </summary>
        public void MergeDataToFactTable()
        {
            FireInformation(0, string.Empty, MergeStatement);
            // The counters are reset so that a change type absent from the merge output reports
            // zero rather than the result of an earlier run.
            RecordsInserted = 0;
            RecordsUpdated = 0;
            IDbDataAdapter dataAdapter = DbFunctions.GetDataAdapter(DbFunctions.GetCommand(Connection, MergeStatement, CommandTimeout));
            var mergeRecordSet = new System.Data.DataSet();
            dataAdapter.Fill(mergeRecordSet);
            // The merge is expected to return a result set with "change" and "counts" columns;
            // rows with any other change value are ignored. If no result set is returned,
            // Tables[0] throws.
            foreach (System.Data.DataRow row in mergeRecordSet.Tables[0].Rows)
            {
                switch (row["change"].ToString())
                {
                    case "INSERT":
                        // The result is assigned rather than added, so the merge must return at
                        // most one INSERT row and one UPDATE row, otherwise only the last one is
                        // kept.
                        RecordsInserted = Convert.ToUInt32(row["counts"]);
                        break;
                    case "UPDATE":
                        RecordsUpdated = Convert.ToUInt32(row["counts"]);
                        break;
                }
            }
        }

        /// <summary>
        /// Runs the lookup updates.
        /// </summary>
        /// <exception cref="System.Exception">
        /// Could not execute lookup statement for '{0}'. Statement was '{1}'. Error was '{2}' 
        /// or
        /// Could not execute lookup validation statement for '{0}'. Statement was '{1}'. Error was '{2}' 
        /// or
        /// Lookup {0} is set to fail if the lookup data is null. {1} rows had null values.
        /// </exception>
        public void RunLookupUpdates()
        {
            // All updates run before any validation, because a null check is only meaningful after
            // its key has been filled in.
            foreach (KeyValuePair<string, string> statement in lookupUpdateStatements)
            {
                FireInformation(0, string.Empty, string.Format(CultureInfo.InvariantCulture, "Executing {0} Statement: {1}",
                                                                statement.Key,
                                                                statement.Value));
                try
                {
                    // Zero means no timeout here, whatever CommandTimeout is set to, so long
                    // lookups are not cut off.
                    int maxRowsUpdated = DbFunctions.GetCommand(Connection, statement.Value, 0).ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    // The wrapper keeps only the message of the inner exception and names the
                    // lookup and statement, so the log shows which lookup failed.
                    throw new Exception(String.Format(CultureInfo.InvariantCulture, "Could not execute lookup statement for '{0}'. Statement was '{1}'. Error was '{2}'", statement.Key, statement.Value, ex.Message));
                }
            }

            foreach (KeyValuePair<string, string> statement in nullValidationStatements)
            {
                FireInformation(0, string.Empty, string.Format(CultureInfo.InvariantCulture, "Executing {0} Null Validation Statement: {1}", statement.Key, statement.Value));

                object resultValue = null;
                try
                {
                    resultValue = DbFunctions.GetCommand(Connection, statement.Value, 0).ExecuteScalar();
                }
                catch (Exception ex)
                {
                    throw new Exception(String.Format(CultureInfo.InvariantCulture, "Could not execute lookup validation statement for '{0}'. Statement was '{1}'. Error was '{2}'", statement.Key, statement.Value, ex.Message));
                }

                // The scalar must box an int; a null or DBNull result counts as no failures only
                // when it is a null reference, and a DBNull result would throw on the cast.
                if (resultValue != null && (int)resultValue > 0)
                {
                    // The first failing lookup stops the load, so any lookups after it are not
                    // validated.
                    throw new Exception(String.Format(CultureInfo.InvariantCulture, "Lookup {0} is set to fail if the lookup data is null. {1} rows had null values.", statement.Key, resultValue));
                }
            }


            // The temp table is written only after validation passes, so a failed run leaves no
            // debug file.
            if (!string.IsNullOrEmpty(DebugFilePath))
            {
                WriteTempTableToFile();
            }
        }

        /// <summary>
        /// Sends the data from the buffer to temporary table.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="bufferOutputId">The buffer output identifier.</param>
        public void SendBufferDataToTempTable(PipelineBuffer buffer, int bufferOutputId = 0)
        {
            FireInformation(0, string.Empty, "Sending data to temp table via bulk copy");

            _sqlBulkCopy.WriteBuffer(buffer, bufferOutputId);
        }

        /// <summary>
        /// Truncates the temporary table.
        /// </summary>
        public void TruncateTempTable()
        {
            // The name is recomputed from the builder instead of using TempTableName; the two must
            // agree for the truncate to reach the table the data was loaded into.
            string truncateTable = string.Format(CultureInfo.InvariantCulture, "truncate table {0}", TempTableBuilder.GetTempTableName(FactTableName));
            FireInformation(0, string.Empty, truncateTable);
            DbFunctions.GetCommand(Connection, truncateTable, CommandTimeout).ExecuteNonQuery();
        }

        /// <summary>
        /// Gets the builder type.
        /// </summary>
        /// <returns></returns>
        protected abstract TempTableBuilderFactory.TempTableBuilderEnum GetBuilderType();

        /// <summary>
        /// Gets the lookup update builder.
        /// </summary>
        /// <param name="variables">The variables.</param>
        /// <returns></returns>
        protected abstract ILookupUpdateBuilder GetLookupUpdateBuilder(Dictionary<string, string> variables);

        /// <summary>
        /// Gets the merge statement for the column mappings.
        /// </summary>
        /// <param name="connection">The connection.</param>
        /// <returns></returns>
        protected abstract IFactTableMergeStatementBuilder GetMergeStatementBuilder(IDbConnection connection);

        /// <summary>
        /// Gets the table definition.
        /// </summary>
        /// <returns></returns>
        protected abstract ITableDefintion GetTableDefintion();

        /// <summary>
        /// Gets the merge statement mapping.
        /// </summary>
        /// <param name="mappings">The mappings.</param>
        /// <param name="lookups">The lookups.</param>
        /// <returns></returns>
        protected List<FactTableMapping> GetMergeStatementMapping(List<ColumnMapping> mappings, List<DimensionLookup> lookups)
        {
            var factTableMappings = new List<FactTableMapping>();
            // Columns mapped to the literal "<ignore>" are left out of the merge altogether.
            foreach (var mapping in mappings.Where(c => c.DestinationColumn != "<ignore>"))
            {
                var factTableMapping = new FactTableMapping
                {
                    DestinationColumn = mapping.DestinationColumn,
                    IsKey = mapping.IsKey,
                    IsIdentity = mapping.IsDestinationIdentity
                };

                // If no lookup owns the input column, the source names stay unset and the merge
                // builder has to resolve the column some other way.
                if (!string.IsNullOrEmpty(mapping.InputColumnID))
                {
                    DimensionColumn dimensionColumn = FindDimensionColumn(lookups, mapping.InputColumnID);
                    if (dimensionColumn != null)
                    {
                        factTableMapping.SourceColumnName = dimensionColumn.ColumnName;
                        factTableMapping.AliasedSourceName = dimensionColumn.Alias;
                    }
                }

                factTableMappings.Add(factTableMapping);
            }
            return factTableMappings;
        }

        private void RaiseInformation(int infoCode, string subComponent, string message)
        {
            // The delegate is copied to a local before the null check, so a concurrent change
            // cannot make the call throw after the check has passed.
            var fireInformation = FireInformation;
            if (fireInformation == null) return;
            fireInformation(infoCode, subComponent, message);
        }

        internal DimensionColumn FindDimensionColumn(List<DimensionLookup> lookups, string columnId)
        {
            // The lookups are searched in list order and the first match wins, so the same column
            // ID in two lookups resolves to the earlier one.
            return lookups.Select(dt => dt.FindColumnById(columnId)).FirstOrDefault(dc => dc != null);
        }

        private void WriteTempTableToFile()
        {
            // Any failure here is swallowed so that debug output never fails the load.
            try
            {
                IDbDataAdapter dataAdapter = DbFunctions.GetDataAdapter(DbFunctions.GetCommand(Connection, "select * from " + TempTableName, 0));
                var dataTable = new System.Data.DataSet();
                int rows = dataAdapter.Fill(dataTable);
                dataTable.WriteXml(DebugFilePath);
            }
            catch (Exception)
            {
                // writing the temp table is best effort only
            }
        }
    }
}
