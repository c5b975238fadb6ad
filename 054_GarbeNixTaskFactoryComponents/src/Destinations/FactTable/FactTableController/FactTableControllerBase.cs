/*
 * Loads SSIS pipeline rows into a fact table in stages. Rows are bulk copied into a temp table,
 * lookup update statements fill in lookup values there, null checks enforce lookups that must not
 * fail, and one merge statement moves the rows into the fact table and reports insert and update
 * counts. Derived controllers pick the database-specific temp table builder, merge builder, table
 * definition and lookup builder through four abstract factory methods. Initialize builds every
 * statement and the bulk copy reader up front, so it must run after the options are set and before
 * any other step.
 */
#region Usings
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.LookupUpdateBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders;
using GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders;
using DbFunctions = GarbeNix.TaskFactory.Components.Common.DbFunctions;
using Microsoft.SqlServer.Dts.Pipeline;
#endregion

// ReSharper disable CheckNamespace
namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
// ReSharper restore CheckNamespace
{

	public abstract class FactTableControllerBase
	{
		/// <summary>
		/// When non-empty, RunLookupUpdates dumps the whole temp table as DataSet XML to this path
		/// after its statements have run.
		/// </summary>
		internal string DebugFilePath { get; set; }

		#region Properties
		protected System.Data.IDbConnection Connection { get; set; }
		protected ITableDefintion TableDefinition { get; set; }
		protected CreateTempTableStatementBuilderBase TempTableBuilder { get; set; }
		protected string FactTableName { get; set; }
		protected string TempTableName { get; set; }
		protected List<ColumnMapping> ColumnMappings { get; set; }
		protected List<DimensionLookup> Lookups { get; set; }
		protected List<InputColumnInfo> LookupColumns { get; set; }
		protected Dictionary<string, string> Variables { get; set; }

		/// <summary>
		/// Passed to the create, script, merge and truncate commands when they run; the lookup,
		/// validation and debug commands get 0 instead, and the bulk copy reader keeps the value in
		/// effect when Initialize ran.
		/// </summary>
		public int CommandTimeout { get; set; }
		public uint RecordsInserted { get; protected set; }
		public uint RecordsUpdated { get; protected set; }
        /// <summary>
        /// ExecuteInserts and ExecuteUpdates are only read by Initialize when it builds the merge
        /// statement, so they must be set before it runs.
        /// </summary>
        public bool ExecuteInserts { get; set; }
        public bool ExecuteUpdates { get; set; }
		protected string MergeStatement { get; set; }


		public Delegates.ComponentFireInformation FireInformation { get; set; }

		#endregion

		#region Member Attributes
		/// <summary>
		/// Lookup update and null-check statements keyed by lookup DisplayName, filled by
		/// Initialize and executed by RunLookupUpdates.
		/// </summary>
		internal Dictionary<string, string> _lookupUpdates = new Dictionary<string, string>();
		internal Dictionary<string, string> _validationLookups = new Dictionary<string, string>();
		private readonly List<SqlServerPipelineBulkCopyMapping> _sqlBulkCopyMappings;
		private SqlServerPipelineBufferBulkCopyReader _bulkCopy;

		#endregion



		#region Constructor and Initialization

		protected FactTableControllerBase(System.Data.IDbConnection connection
									, string factTableName
									, List<ColumnMapping> columnMappings
									, List<DimensionLookup> lookups
									, List<InputColumnInfo> lookupColumns
									, List<SqlServerPipelineBulkCopyMapping> sqlBulkCopyMappings
									, Dictionary<string, string> variables)
		{

			if (connection == null) throw new ArgumentNullException("connection");
			if (columnMappings == null) throw new ArgumentNullException("columnMappings");
			if (lookups == null) throw new ArgumentNullException("lookups");
			if (lookupColumns == null) throw new ArgumentNullException("lookupColumns");
			if (sqlBulkCopyMappings == null) throw new ArgumentNullException("sqlBulkCopyMappings");
			if (variables == null) throw new ArgumentNullException("variables");
			// An empty fact table name is rejected with ArgumentNullException as well as a null
			// one.
			if (string.IsNullOrEmpty(factTableName)) throw new ArgumentNullException("factTableName");
			
            // Set Default Memebr Values
			CommandTimeout = 0;
			RecordsInserted = 0;
            ExecuteInserts = true;
            ExecuteUpdates = true;
			DebugFilePath = string.Empty;
			// Set Member Values
			Connection = connection;
			FactTableName = factTableName;
			ColumnMappings = columnMappings;
			Lookups = lookups;
			_sqlBulkCopyMappings = sqlBulkCopyMappings;
			LookupColumns = lookupColumns;
			Variables = variables;

		}

		public void Initialize()
		{
			// Create the table definition and the builder object
			OnFireInformation(0, String.Empty, "Setting up Temp Table Builder");
			TableDefinition = GetTableDefintion();
			TempTableBuilder = TempTableBuilderFactory.GetTempTableBuilder(GetBuilderType(), Connection, TableDefinition);
			TempTableBuilder.LookupColumns = LookupColumns;
			// The temp table name is derived from the fact table name by the builder, and every
			// later statement targets that table.
			TempTableName = TempTableBuilder.GetTempTableName(FactTableName);
			
            // Create the merge statement 
			OnFireInformation(0, String.Empty, "Setting up Merge Statement Builder");
			var mergeStatementBuilder = GetMergeStatementBuilder(Connection);
			var destMapping = GetMergeStatementMapping(ColumnMappings, Lookups);

			// The merge statement is built once here from the destination mapping, so later
			// changes to the mappings or flags do not reach it.
			MergeStatement = mergeStatementBuilder.BuildStatement(FactTableName, TempTableName, destMapping, TableDefinition, ExecuteInserts, ExecuteUpdates);

			// Create the lookup updates
			OnFireInformation(0, String.Empty, "Setting up Lookup Builder");
			var lookupBuilder = GetLookupUpdateBuilder(Variables);

			foreach (var lookup in Lookups)
			{
				// A lookup whose builder returns no update statement gets no entry, and a second
				// lookup with the same DisplayName would make Add throw.
				if (!String.IsNullOrEmpty(lookupBuilder.GetLookupUpdateStatement(TempTableName, lookup, ColumnMappings)))
				{
					_lookupUpdates.Add(lookup.DisplayName, lookupBuilder.GetLookupUpdateStatement(TempTableName, lookup, ColumnMappings));

				}
				// Only lookups set to Fail get a null-validation statement, whose scalar result
				// RunLookupUpdates treats as the number of unresolved rows.
				if (lookup.LookupFailureAction == LookupFailureAction.Fail)
				{
					_validationLookups.Add(lookup.DisplayName, lookupBuilder.GetNullValidationStatement(TempTableName, lookup, ColumnMappings));
				}
			}


			// Initialize the Bulk Copy object
			OnFireInformation(0, String.Empty, "Setting up Bulk Copy Builder");
			_bulkCopy = new SqlServerPipelineBufferBulkCopyReader { FireInformationMethod = FireInformation };
			// The cast requires Connection to be a SqlConnection, and any other IDbConnection
			// throws InvalidCastException here.
			_bulkCopy.Initialize((System.Data.SqlClient.SqlConnection)Connection, null, TempTableName, _sqlBulkCopyMappings,
								 CommandTimeout, -1);
		}

		#endregion

		#region Abstract members
		protected abstract TempTableBuilderFactory.TempTableBuilderEnum GetBuilderType();

		protected abstract IFactTableMergeStatementBuilder GetMergeStatementBuilder(System.Data.IDbConnection connection);

		protected abstract ITableDefintion GetTableDefintion();

		protected abstract ILookupUpdateBuilder GetLookupUpdateBuilder(Dictionary<string, string> variables);

		#endregion

		#region public methods
		/// <summary>
		/// Skips the notification when no FireInformation delegate is attached.
		/// </summary>
		private void OnFireInformation(int informationCode, string subComponent, string description)
		{
			if (FireInformation != null)
			{
				FireInformation(informationCode, subComponent, description);
			}
		}

		public void CreateTempTable()
		{
			var stmt = TempTableBuilder.GenerateCreateStatement(FactTableName, ColumnMappings);

			FireInformation(0, String.Empty, stmt);
			var cmd = DbFunctions.GetCommand(Connection, stmt, CommandTimeout, CommandType.Text);
			cmd.ExecuteNonQuery();
		}

		public void SendBufferDataToTempTable(PipelineBuffer buffer, int bufferOutputId = 0)
		{
			FireInformation(0, String.Empty, "Sending data to temp table via bulk copy");
			_bulkCopy.Run(buffer, bufferOutputId);
		}

		public void ExecuteScript(string script)
		{
			// A null or empty script returns without creating a command.
			if (String.IsNullOrEmpty(script)) return;
			
			FireInformation(0, String.Empty, String.Format("Executing Script '{0}'", script));
			var cmd = DbFunctions.GetCommand(Connection, script, CommandTimeout, CommandType.Text);
			cmd.ExecuteNonQuery();
		}

		/// <summary>
		/// Runs every lookup update first, then every null check, so the checks see the values the
		/// updates wrote. A failing statement is rethrown as an Exception whose message carries the
		/// lookup name, the SQL and the original error text.
		/// </summary>
		public void RunLookupUpdates()
		{
			foreach (var lookup in _lookupUpdates)
			{
				FireInformation(0, string.Empty, String.Format("Executing {0} Statement: {1}", lookup.Key, lookup.Value));
				try
				{
				var cmd = DbFunctions.GetCommand(Connection, lookup.Value, 0, CommandType.Text);
				cmd.ExecuteNonQuery();
				}
				catch(Exception ex)
				{
					throw new Exception(String.Format("Could not execute lookup statement for '{0}'. Statement was '{1}'. Error was '{2}'", lookup.Key, lookup.Value, ex.Message));
				}
			}

			foreach (var lookup in _validationLookups)
			{
				FireInformation(0, string.Empty, String.Format("Executing {0} Null Validation Statement: {1}", lookup.Key, lookup.Value));

				object nulls = null;
				try
				{
					var cmd = DbFunctions.GetCommand(Connection, lookup.Value, 0, CommandType.Text);
					nulls = cmd.ExecuteScalar();
				}
				catch(Exception ex)
				{
				    throw new Exception(String.Format("Could not execute lookup validation statement for '{0}'. Statement was '{1}'. Error was '{2}'", lookup.Key, lookup.Value, ex.Message));
				}
			    // For example, a count of 3 throws "Lookup X is set to fail if the lookup data is
			    // null. 3 rows had null values.", while 0 or a null result lets the run continue.
			    if (nulls != null && (int) nulls > 0)
				{
					//failed
					throw new Exception(String.Format("Lookup {0} is set to fail if the lookup data is null. {1} rows had null values.", lookup.Key, nulls));
				}
			}

			if (!String.IsNullOrEmpty(DebugFilePath))
			{
				WriteDebugInfo();
			}
		}

		/// <summary>
		/// Reads the full temp table into a DataSet and writes it as XML; any exception is caught
		/// and ignored, so a failed dump does not stop the run.
		/// </summary>
		private void WriteDebugInfo()
		{
			try
			{
			var cmd = DbFunctions.GetCommand(Connection, "select * from " + TempTableName, 0, CommandType.Text);

                System.Data.IDbDataAdapter adapter = DbFunctions.GetDataAdapter(cmd);
				var ds = new System.Data.DataSet();

			adapter.Fill (ds);
			ds.WriteXml(DebugFilePath);
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// Runs the merge as a query and reads its first result table, which must have 'change' and
		/// 'counts' columns. For rows ('INSERT', 120) and ('UPDATE', 5) the counts become 120 and
		/// 5. Other change values are ignored, a missing row leaves its count at 0, and a repeated
		/// row overwrites the earlier value.
		/// </summary>
		public void MergeDataToFactTable()
		{
			FireInformation(0, String.Empty, MergeStatement);

				RecordsInserted = 0;
				RecordsUpdated  = 0;

				var cmd     = DbFunctions.GetCommand(Connection, MergeStatement, CommandTimeout, CommandType.Text);
				var adapter = DbFunctions.GetDataAdapter(cmd);

				var ds = new System.Data.DataSet();
				adapter.Fill(ds);
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					switch (dr["change"].ToString() )
					{
						case "INSERT":
							RecordsInserted = Convert.ToUInt32(dr["counts"]);
							break;
						case "UPDATE":
							RecordsUpdated = Convert.ToUInt32(dr["counts"]);
							break;
					}
				}
		}

		public void TruncateTempTable()
		{
			// Recomputes the temp table name through the builder from the fact table name rather
			// than reading TempTableName.
			string stmt = String.Format("truncate table {0}", TempTableBuilder.GetTempTableName(FactTableName));
			FireInformation(0, String.Empty, stmt);
			var cmd = DbFunctions.GetCommand(Connection, stmt, CommandTimeout, CommandType.Text);
			cmd.ExecuteNonQuery();
		}

		#endregion

		#region Private Methods
		/// <summary>
		/// Checks the lookups in list order and returns the first column any of them reports for
		/// the ID, or null when none matches.
		/// </summary>
		internal DimensionColumn FindLookupColumnById(List<DimensionLookup> lookups, string id)
		{
			return (from lookup in lookups 
                    select lookup.FindColumnById(id) into result 
                    where result != null
                    select result).FirstOrDefault();
		}
		#endregion

		#region Mapping Methods

		protected List<FactTableMapping> GetMergeStatementMapping(List<ColumnMapping> mappings,
		                                                        List<DimensionLookup> lookups)
		{

			var results = new List<FactTableMapping>();
			// Start by iterating through the column mappings
			foreach (var map in mappings.Where(x => x.DestinationColumn != "<ignore>"))
			{
				var mapping = new FactTableMapping
					              {
					              	DestinationColumn = map.DestinationColumn,
					              	IsKey = map.IsKey,
					              	IsIdentity = map.IsDestinationIdentity
					              };
				if (!String.IsNullOrEmpty(map.InputColumnID))
				{
					// This is a lookup column
					var column = FindLookupColumnById(lookups, map.InputColumnID);
					if (column != null)
					{
						mapping.SourceColumnName = column.ColumnName;
						mapping.AliasedSourceName = column.Alias;
					}
				}

				results.Add(mapping);
			}

			return results;
		}

		#endregion
	}
}
