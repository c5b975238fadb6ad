using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using Diagnostics = System.Diagnostics;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DataSources
{
	/// <summary>
	/// The base object for our DataSources.
	/// </summary>
	public abstract class DataSourceBase : INotifyPropertyChanged, IXElementSerializable
	{
		private string _connectionString;
		private int _timeout;
		private Guid _id;

		/// <summary>
		/// This method will be implemented by each data source. It should set any related tables within the given collection, DetectedDependencies. This will be called at the beginning of the data generation process.
		/// </summary>
		/// <param name="dataGenerationTables">The tables that are going to be loaded (in this case they are hosted in a specific datasource).</param>
		/// <param name="universeOfTables">The list of all tables that is going to be loaded into a dataset (across all datasources).</param>
		/// <param name="detectedDependencies">The dependencies that are to be detected and added to this list (both tables found inside of this datasource as well as other datasources).</param>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Considered")]
		public abstract void DetectDependencies(IEnumerable<IDataGenerationTable> dataGenerationTables, IList<IDataGenerationTable> universeOfTables, IList<KeyValuePair<IDataGenerationTable, IDataGenerationTable>> detectedDependencies);

		/// <summary>
		/// Should be implemented to return the connection string that is specific to this data source.
		/// </summary>
		public string ConnectionString
		{
			get { return _connectionString; }
			set
			{
				// Assigning the same string again raises no PropertyChanged, so listeners only see
				// real changes. The comparison is ordinal and case-sensitive, so changing only the
				// letter case still counts as a change.
				if (value == _connectionString)
					return;
				_connectionString = value;
				RaisePropertyChanged("ConnectionString");
			}
		}

		/// <summary>
		/// Gets the unique identifier of the data source,
		/// </summary>
		public Guid Id
		{
			get { return _id; }
			protected set
			{
				// Guid equality is by value, so setting an identical identifier is a no-op. The
				// identifier starts as Guid.Empty until a derived class sets it.
				if (value.Equals(_id))
					return;
				_id = value;
				RaisePropertyChanged("Id");
			}
		}

		/// <summary>
		/// The timeout for the database queries in seconds. If this is zero, then the database defaults will be used.
		/// </summary>
		public int Timeout
		{
			get { return _timeout; }
			set
			{
				// Zero means the database default applies; the value is only stored here, and none
				// of the query helpers in this class apply it to their commands.
				if (value == _timeout)
					return;
				_timeout = value;
				RaisePropertyChanged("Timeout");
			}
		}

		/// <summary>
		/// Will open a connection and call a GetSchema method on the given connection object.
		/// </summary>
		/// <param name="collectionName">The name of the collection to retrieve.</param>
		/// <param name="restrictionValues">The restrictions (or if none are applied, null or empty).</param>
		/// <returns></returns>
		[SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter", Justification = "Considered")]
		public DataTable GetSchema<TConnection>(string collectionName, string[] restrictionValues)
			where TConnection : DbConnection, new()
		{
			using (var connection = new TConnection())
			{
				// The connection is always a fresh instance, so it starts closed; the state check
				// is a guard only, and the connection is closed again when the using block
				// disposes it.
				connection.ConnectionString = ConnectionString;

				if (connection.State != ConnectionState.Open)
					connection.Open();

				// GetSchema with an empty restriction array is routed to the single-argument
				// overload, so an empty array and null give the same unfiltered collection.
				if (restrictionValues != null && restrictionValues.Any())
					return connection.GetSchema(collectionName, restrictionValues);
				else
					return connection.GetSchema(collectionName);
			}
		}

		/// <summary>
		/// Fills a datatable for a TConnection / TDataAdapter. This expects a TSQL query that is not parameterized or otherwise.
		/// </summary>
		/// <param name="query">The query to run against the current connection string.</param>
		/// <returns>The data set based on the returned SQL query.</returns>
		[SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter", Justification = "Considered")]
		public DataTable FillUsingQuery<TConnection, TDataAdapter>(string query)
			where TConnection : IDbConnection, new()
			where TDataAdapter : class, IDbDataAdapter, IDisposable, new()
		{
			return FillUsingQuery<TConnection, TDataAdapter>(query, CommandType.Text);
		}

		/// <summary>
		/// Fills a datatable for a TConnection / TDataAdapter. This expects a TSQL query.
		/// </summary>
		/// <param name="query">The query to run against the current connection string.</param>
		/// <param name="commandType">The command type for this command. Set this to a stored procedure if the query value is the name of the stored procedure.</param>
		/// <returns>The data set based on the returned SQL query.</returns>
		[SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter", Justification = "Considered")]
		[SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Reviewed.")]
		public DataTable FillUsingQuery<TConnection, TDataAdapter>(string query, CommandType commandType)
			where TConnection : IDbConnection, new()
			where TDataAdapter : class, IDbDataAdapter, IDisposable, new()
		{
			using (var connection = new TConnection())
			using (var dataAdapter = new TDataAdapter())
			using (dataAdapter.SelectCommand = connection.CreateCommand())
			{
				// The select command is disposed by the inner using before the adapter and
				// connection, so it must not be handed out or reused after this method returns.
				dataAdapter.SelectCommand.CommandType = commandType;
				dataAdapter.SelectCommand.CommandText = query;
				// The connection is opened by Fill itself, which opens a closed connection and
				// closes it again afterwards, so the connection string only has to be set before
				// Fill runs. Setting it through SelectCommand.Connection reaches the same object
				// that CreateCommand bound to the command.
				dataAdapter.SelectCommand.Connection.ConnectionString = ConnectionString;
				// The invariant locale keeps the filled table's culture-sensitive handling of
				// values the same on every machine.
				var dataSet = new DataSet
				{
					Locale = CultureInfo.InvariantCulture
				};

				dataAdapter.Fill(dataSet);

				// Only the first result set is returned; a query that yields several result sets
				// has the rest discarded, and a statement that returns no rows raises an index
				// error here because the DataSet then holds no table.
				return dataSet.Tables[0];
			}
		}

		/// <summary>
		/// Fills a datatable for a TConnection / TDataAdapter. This expects a TSQL query.
		/// </summary>
		/// <param name="query">The query to run against the current connection string.</param>
		/// <param name="commandType">The command type for this command. Set this to a stored procedure if the query value is the name of the stored procedure.</param>
		/// <param name="queryParameters">The parameters associated with the command / query.</param>
		/// <returns>The data set based on the returned SQL query.</returns>
		[SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter", Justification = "Considered")]
		[SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Reviewed.")]
		public DataTable FillUsingQuery<TConnection, TDataAdapter, TParameter>(string query, CommandType commandType, params TParameter[] queryParameters)
			where TConnection : IDbConnection, new()
			where TDataAdapter : class, IDbDataAdapter, IDisposable, new()
			where TParameter : IDbDataParameter, new()
		{
			using (var connection = new TConnection())
			using (var dataAdapter = new TDataAdapter())
			using (dataAdapter.SelectCommand = connection.CreateCommand())
			{
				dataAdapter.SelectCommand.CommandType = commandType;
				dataAdapter.SelectCommand.CommandText = query;
				dataAdapter.SelectCommand.Connection.ConnectionString = ConnectionString;

				// A null params array is allowed and simply adds no parameters. The parameter
				// objects are attached to this command, so the same instances should not be passed
				// to a second command while this one is alive.
				if (queryParameters != null)
					foreach (var queryParameter in queryParameters)
						dataAdapter.SelectCommand.Parameters.Add(queryParameter);

				var dataSet = new DataSet
				{
					Locale = CultureInfo.InvariantCulture
				};

				// With no result set the DataSet stays empty and the indexing below throws, so the
				// query has to produce at least one result set.
				dataAdapter.Fill(dataSet);
				return dataSet.Tables[0];
			}
		}

		/// <summary>
		/// This method will be implemented by each data source. It fills the result returned table from the given schema name and table name.
		/// </summary>
		/// <param name="schemaName">The schema name that contains the table.</param>
		/// <param name="tableName">The table name.</param>
		/// <param name="columnNames">The column names to retrieve from the table. If this is null or empty, all columns are retrieved.</param>
		/// <param name="connectionString">The connection string to connect to the data source.</param>
		/// <returns>The <see cref="DataTable"/> that is filled from the table, schemaName, and columnNames.</returns>
		public abstract DataTable FillTableBySchemaTableAndColumns(string schemaName, string tableName, IEnumerable<string> columnNames, string connectionString);

		/// <summary>
		/// This method will be implemented by each data source. It should detect the correct or most likely datatype.
		/// </summary>
		/// <param name="nativeDataTypeIdentifier">The native data type. If this is blank, use the characterMaxLength to detect the proper DataType.</param>
		/// <param name="characterMaxLength">The character max length. If NativeDataType is empty and column is a character length, use this value to detect proper datatype.</param>
		/// <param name="isNullable">Whether or not the column is nullable. This is to ensure a nullable data type is set correctly.</param>
		/// <param name="isNativeOnly">If set to <c>true</c>, then only datasourcespecific data types will be used.</param>
		/// <returns>Based on the NativeDataType or CharacterMaxLength, return the proper data type.</returns>
		public virtual Type GetDataType(string nativeDataTypeIdentifier, int characterMaxLength, bool isNullable, bool isNativeOnly)
		{
			// Returning null means no type could be determined; callers must handle null unless a
			// derived data source overrides this.
			return null;
		}

		/// <summary>
		/// This method will be implemented by each data source.
		/// </summary>
		/// <returns>Loads all of the tables that are part of this database.</returns>
		public virtual IEnumerable<IDataGenerationTable> LoadTablesFromDataSource()
		{
			// Data sources that do not override this report no tables rather than failing.
			return Enumerable.Empty<IDataGenerationTable>();
		}

		/// <summary>
		/// This method will be implemented by each data source.
		/// </summary>
		/// <param name="table">The parent table of this metadata.</param>
		/// <returns>Gets all the columns for the provided parent table from the specified data source.</returns>
		public virtual IEnumerable<IDataGenerationColumn> LoadTableSchema(IDataGenerationTable table)
		{
			// Data sources that do not override this report no columns for any table.
			return Enumerable.Empty<IDataGenerationColumn>();
		}

		/// <summary>
		/// This should insert the data table to the table found within this datasource. Returns the rows affected.
		/// </summary>
		/// <param name="dataTable">The data that needs to be inserted.</param>
		/// <param name="connectionString">The connection string to the database / table.</param>
		/// <param name="isIdentityInsert">Whether or not this is an identity insert for rows with an identity (to force the identities to be preserved). If this is true, check the datatable for columns that are auto incremented.</param>
		/// <returns></returns>
		public abstract long InsertData(DataTable dataTable, string connectionString, bool isIdentityInsert);

		/// <summary>
		/// Removes all of the data for a table based on an IDataGenerationTable.
		/// </summary>
		/// <param name="tableName">The name of the table to remove data from (the datasource should know how to remove the data from this database).</param>
		/// <param name="connectionString">The connection string to the database / table.</param>
		public abstract void RemoveData(string tableName, string connectionString);

		/// <summary>
		/// Converts the object to XElement form.
		/// </summary>
		public abstract XElement ToXElement();

		/// <summary>
		/// Converts from XElement to the object
		/// </summary>
		public abstract void FromXElement(XElement element);

		/// <summary>
		/// Encapsulates the PropertyChanged event handler that will be invoked when a property has been changed.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Raises the PropertyChanged event based on the given property.
		/// </summary>
		/// <param name="propertyName">The property to base the PropertyChanged event on.</param>
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is event raiser.")]
		[NotifyPropertyChangedInvocator]
		protected virtual void RaisePropertyChanged(string propertyName)
		{
			// Raise is called even when nobody is subscribed, so it must tolerate a null handler;
			// the property names passed in must match the property names exactly for bindings to
			// update.
			PropertyChanged.Raise(this, propertyName);
		}
	}
}
