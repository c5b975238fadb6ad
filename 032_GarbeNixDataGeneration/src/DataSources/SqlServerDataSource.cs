/*
 * Reads SQL Server catalog metadata into data-generation table and column models, maps native SQL
 * types to CLR types, value limits and display strings, and writes generated rows back with
 * SqlBulkCopy. LoadTablesFromDataSource drives discovery: it lists base tables through the Tables
 * schema collection, calls LoadTableSchema for each one, and then links foreign keys from one
 * query over INFORMATION_SCHEMA. DetectDependencies then walks those foreign keys to produce
 * child-to-parent table pairs. The inherited ConnectionString property is shared state:
 * LoadTableSchema and LoadTablesFromDataSource require it to be set first, and two fill methods
 * assign it themselves before querying. ToXElement and FromXElement round-trip the timeout and the
 * encrypted connection string.
 */
namespace GarbeNix.DataGeneration.DataSources
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Xml.Linq;
    using Common.Helper;
    using Contracts;
    using CustomDataTypes;
    using Models;
    using Properties;

    #endregion

    /// <summary>
    /// SQL Server implementation of DataSourceBase. Schema reads go through the base helpers
    /// GetSchema and FillUsingQuery with SqlConnection as the connection type, and each table it
    /// loads carries this instance's Id as ProviderId.
    /// </summary>
    public sealed class SqlServerDataSource : DataSourceBase
    {
        #region Constants

        /// <summary>
        /// Passed as the fourth restriction of the Tables collection, which SqlClient treats as the
        /// table type, in LoadTablesFromDataSource.
        /// </summary>
        private const string BaseTablesIdentifier = "BASE TABLE";
        /// <summary>
        /// Name of the GetSchema collection that yields one row per column, read by index in
        /// LoadTableSchema and LoadEmptySqlDataTableFromSchema.
        /// </summary>
        private const string ColumnsCollectionIdentifier = "Columns";
        /// <summary>
        /// Pairs each referencing key column (KCU1) with the referenced unique or primary key
        /// column (KCU2) at the same ordinal position, so a two-column foreign key yields two rows.
        /// Result columns 0 to 4 describe the referencing side and 5 to 9 the referenced side;
        /// LoadTablesFromDataSource reads them by position, so the select order must not change.
        /// </summary>
        private const string ForeignKeyQuery = 
                @"SELECT KCU1.CONSTRAINT_NAME AS 'FK_CONSTRAINT_NAME', 
                        KCU1.TABLE_SCHEMA AS 'FK_TABLE_SCHEMA', 
                        KCU1.TABLE_NAME AS 'FK_TABLE_NAME', 
                        KCU1.COLUMN_NAME AS 'FK_COLUMN_NAME', 
                        KCU1.ORDINAL_POSITION AS 'FK_ORDINAL_POSITION', 
                        KCU2.CONSTRAINT_NAME AS 'CONSTRAINT_NAME', 
                        KCU2.TABLE_SCHEMA AS 'TABLE_SCHEMA', 
                        KCU2.TABLE_NAME AS 'TABLE_NAME', 
                        KCU2.COLUMN_NAME AS 'COLUMN_NAME', 
                        KCU2.ORDINAL_POSITION AS 'ORDINAL_POSITION' 
                  FROM INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS RC 
            INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE KCU1 
                    ON KCU1.CONSTRAINT_CATALOG = RC.CONSTRAINT_CATALOG 
                   AND KCU1.CONSTRAINT_SCHEMA = RC.CONSTRAINT_SCHEMA 
                   AND KCU1.CONSTRAINT_NAME = RC.CONSTRAINT_NAME 
            INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE KCU2 
                    ON KCU2.CONSTRAINT_CATALOG = RC.UNIQUE_CONSTRAINT_CATALOG 
                   AND KCU2.CONSTRAINT_SCHEMA = RC.UNIQUE_CONSTRAINT_SCHEMA 
                   AND KCU2.CONSTRAINT_NAME = RC.UNIQUE_CONSTRAINT_NAME 
                   AND KCU2.ORDINAL_POSITION = KCU1.ORDINAL_POSITION";
        /// <summary>
        /// Returns only those columns of one table that are identity or computed, with five result
        /// columns: name, schema, table, IsIdentity (index 3) and IsComputed (index 4). Callers
        /// check for exactly five columns and read the flags by index, and must bind both named
        /// parameters.
        /// </summary>
        private const string IdentityColumnsQuery = 
                @"SELECT c.[COLUMN_NAME], 
                        c.[TABLE_SCHEMA], 
                        c.[TABLE_NAME], 
                        COLUMNPROPERTY(object_id(c.[TABLE_SCHEMA] + '.' + c.[TABLE_NAME]), c.[COLUMN_NAME], 'IsIdentity') AS [IsIdentity],
                        COLUMNPROPERTY(object_id(c.[TABLE_SCHEMA] + '.' + c.[TABLE_NAME]), c.[COLUMN_NAME], 'IsComputed') AS [IsComputed]
                   FROM INFORMATION_SCHEMA.COLUMNS c
                  WHERE c.[TABLE_SCHEMA] = @paramtableschema 
                    AND c.[TABLE_NAME] = @paramtablename
                    AND (COLUMNPROPERTY(object_id(c.[TABLE_SCHEMA] + '.' + c.[TABLE_NAME]), c.[COLUMN_NAME], 'IsIdentity') = 1
                         OR COLUMNPROPERTY(object_id(c.[TABLE_SCHEMA] + '.' + c.[TABLE_NAME]), c.[COLUMN_NAME], 'IsComputed') = 1
                        )
               ORDER BY c.[TABLE_NAME]";
        /// <summary>
        /// Name of the GetSchema collection that lists tables; its row index 1 is the schema and
        /// index 2 the table name.
        /// </summary>
        private const string TablesCollectionIdentifier = "Tables";
        /// <summary>
        /// The placeholder is filled with the table name exactly as RemoveData receives it, with no
        /// bracketing or escaping added.
        /// </summary>
        private const string TruncateTablesQuery = "TRUNCATE TABLE {0}";
        /// <summary>
        /// ToXElement writes and FromXElement reads this attribute name, so both must keep the same
        /// spelling.
        /// </summary>
        private const string ConnectionStringAttributeName = "ConnectionString";
        private const string TimeoutAttributeName = "Timeout";

        /// <summary>
        /// Assigned as Id by the constructor and copied as ProviderId onto every table that
        /// LoadTablesFromDataSource creates.
        /// </summary>
        private static readonly Guid SqlServerDataSourceId = new Guid("00000000-0000-0000-0000-000000000001");

        #endregion Constants

        #region Constructors and Destructors

        public SqlServerDataSource()
        {
            // Every instance gets the same Id, so all tables loaded by any SqlServerDataSource
            // share one ProviderId.
            Id = SqlServerDataSourceId;
        }

        #endregion Constructors and Destructors

        #region Public Methods and Operators

        /// <summary>
        ///     The detect dependencies.
        /// </summary>
        /// <param name="dataGenerationTables">
        ///     The data generation tables.
        /// </param>
        /// <param name="universeOfTables">
        ///     The universe of tables.
        /// </param>
        /// <param name="detectedDependencies">
        ///     The detected dependencies.
        /// </param>
        public override void DetectDependencies(
                IEnumerable<IDataGenerationTable> dataGenerationTables,
                IList<IDataGenerationTable> universeOfTables,
                IList<KeyValuePair<IDataGenerationTable, IDataGenerationTable>> detectedDependencies)
        {
            // The three arguments are required; detectedDependencies is the accumulator that
            // recursive calls keep adding to, so callers pass an existing list and read the pairs
            // from it afterwards.
            if (dataGenerationTables == null)
            {
                throw new ArgumentNullException("dataGenerationTables");
            }

            if (universeOfTables == null)
            {
                throw new ArgumentNullException("universeOfTables");
            }

            if (detectedDependencies == null)
            {
                throw new ArgumentNullException("detectedDependencies");
            }

            // The input is materialized once before looping. Worked trace: with Order referencing
            // Customer and Customer referencing Region, calling with [Order] records (Order,
            // Customer), recurses with [Customer], records (Customer, Region), recurses with
            // [Region], which has no keys, and returns.
            foreach (var table in dataGenerationTables.ToList())
            {
                // Keeps foreign keys that have both columns and whose child-table and parent-table
                // pair, compared by reference, is not already recorded. The filter runs before
                // this table's own pairs are added, so two keys from one table to the same parent
                // both pass and that pair is recorded twice.
                var foreignKeys =
                        table.ForeignKeys.Where(
                                                f =>
                                                f.ChildColumn != null && f.ParentColumn != null
                                                &&
                                                !detectedDependencies.Any(
                                                                          i =>
                                                                          i.Key == f.ChildColumn.ParentTable
                                                                          && i.Value
                                                                          == f.ParentColumn.ParentTable)).ToList();

                var dependencies = new List<IDataGenerationTable>();
                foreach (var fk in foreignKeys)
                {
                    // Every link from the key to the parent table name must be present, because
                    // the parent is looked up by name; a key missing any of them adds no
                    // dependency.
                    if (fk != null)
                    {
                        if (fk.ParentColumn != null)
                        {
                            if (fk.ParentColumn.ParentTable != null)
                            {
                                if (fk.ParentColumn.ParentTable.TableName != null)
                                {
                                    // Matches schema and table name case-insensitively, so the
                                    // recorded parent is the instance held in universeOfTables,
                                    // not the instance attached to the foreign key column.
                                    var tableByNames = universeOfTables.FirstOrDefault(
                                                                                        s =>
                                                                                        string.Compare(s.SchemaName, fk.ParentColumn.ParentTable.SchemaName, StringComparison.OrdinalIgnoreCase) == 0
                                                                                        &&
                                                                                        string.Compare(s.TableName, fk.ParentColumn.ParentTable.TableName, StringComparison.OrdinalIgnoreCase) == 0);
                                                           
                                    // A parent that is not in universeOfTables is neither recorded
                                    // nor followed in the recursion below.
                                    if (tableByNames != null)
                                    {
                                        dependencies.Add(tableByNames);
                                    }
                                }
                            }
                        }
                    }
                }

                // Each pair is stored as (child, parent): the key is the table being scanned and
                // the value the table it references.
                foreach (var dependency in dependencies.Select(x => new KeyValuePair<IDataGenerationTable, IDataGenerationTable>(table, x)))
                {
                    detectedDependencies.Add(dependency);
                }

                // Recurses depth first into this table's parents, passing the same accumulator; a
                // level that finds no new keys adds nothing and ends that branch.
                DetectDependencies(dependencies, universeOfTables, detectedDependencies);
            }
        }

        /// <summary>
        ///     The fill table by schema table and columns.
        /// </summary>
        /// <param name="schemaName">
        ///     The schema name.
        /// </param>
        /// <param name="tableName">
        ///     The table name.
        /// </param>
        /// <param name="columnNames">
        ///     The column names.
        /// </param>
        /// <param name="connectionString">
        ///     The connection string.
        /// </param>
        /// <returns>
        ///     The <see cref="DataTable" />.
        /// </returns>
        public override DataTable FillTableBySchemaTableAndColumns(
                string schemaName,
                string tableName,
                IEnumerable<string> columnNames,
                string connectionString)
        {
            // Uses isSingleResult false, so every row of the selected columns is read.
            return FillTableBySchemaTableAndColumns(schemaName, tableName, columnNames, connectionString, false);
        }

        /// <summary>
        ///     The fill table by schema table and columns.
        /// </summary>
        /// <param name="schemaName">
        ///     The schema name.
        /// </param>
        /// <param name="tableName">
        ///     The table name.
        /// </param>
        /// <param name="columnNames">
        ///     The column names.
        /// </param>
        /// <param name="connectionString">
        ///     The connection string.
        /// </param>
        /// <param name="isSingleResult">
        ///     The is single result.
        /// </param>
        /// <returns>
        ///     The <see cref="DataTable" />.
        /// </returns>
        public DataTable FillTableBySchemaTableAndColumns(
                string schemaName,
                string tableName,
                IEnumerable<string> columnNames,
                string connectionString,
                bool isSingleResult)
        {
            // Blank table or schema names throw ArgumentNullException even when the string is not
            // null, while a blank connection string throws ArgumentException. An empty but
            // non-null column list is allowed and handled below.
            if (string.IsNullOrWhiteSpace(tableName))
            {
                throw new ArgumentNullException("tableName");
            }

            if (string.IsNullOrWhiteSpace(schemaName))
            {
                throw new ArgumentNullException("schemaName");
            }

            if (columnNames == null)
            {
                throw new ArgumentNullException("columnNames");
            }

            if (string.IsNullOrWhiteSpace(connectionString))
            {
                throw new ArgumentException(Strings.InvalidParameterValue, "connectionString");
            }

            // Set this so the GetDataType can construct a SQL Server Decrypter.
            ConnectionString = connectionString;

            // The column sequence is materialized once because it is counted and then enumerated
            // again to build the select list.
            var columns = columnNames.ToList();
            if (columns.Count < 1)
            {
                // With no columns no query runs: an empty table named schema.table is returned
                // without contacting the server, for example "dbo" and "Person" give a table named
                // "dbo.Person". The caller owns and disposes it.
                DataTable emptyDataTable = null;
                try
                {
                    emptyDataTable = new DataTable(schemaName + "." + tableName) { Locale = CultureInfo.InvariantCulture };
                    return emptyDataTable;
                }
                catch (Exception)
                {
                    if (emptyDataTable != null)
                    {
                        emptyDataTable.Dispose();
                    }

                    throw;
                }
            }

            // Each name loses its surrounding brackets and whitespace, has any ']' doubled, and is
            // wrapped in brackets. Aggregate seeds with an empty string, so the result starts with
            // ", ", which the trims remove. Trace for ["Id", "[Name]"]: "" becomes ", [Id]", then
            // ", [Id], [Name]"; the trims leave "[Id], [Name]". A name such as a]b becomes [a]]b].
            var columnsToQuery =
                    columns.Aggregate(string.Empty, (current, columnName) => string.Format(CultureInfo.InvariantCulture, "{0}, [{1}]", current, columnName.Trim('[', ']').Trim().Replace("]", "]]")))
                            .Trim()
                            .Trim(',')
                            .Trim();

            // Schema and table names get the same unbracket-and-escape treatment. For example,
            // with isSingleResult true, "dbo", "Person" and the columns above produce SELECT TOP 1
            // [Id], [Name] FROM [dbo].[Person].
            var commandText = string.Format(
                                            CultureInfo.InvariantCulture,
                                            isSingleResult ? "SELECT TOP 1 {0} FROM [{1}].[{2}]" : "SELECT {0} FROM [{1}].[{2}]",
                                            columnsToQuery,
                                            schemaName.Trim('[', ']').Trim().Replace("]", "]]"),
                                            tableName.Trim('[', ']').Trim().Replace("]", "]]"));

            // The generic arguments select SqlConnection and SqlDataAdapter for the base helper
            // that runs the command text.
            var dataTable = FillUsingQuery<SqlConnection, SqlDataAdapter>(commandText);

            return dataTable;
        }

        /// <summary>
        ///     Maps a native database type identifier to a CLR type.
        /// </summary>
        /// <param name="nativeDataTypeIdentifier">The native data type identifier.</param>
        /// <param name="characterMaxLength">Maximum length of a character (Used for char and nchar).</param>
        /// <param name="isNullable">if set to <c>true</c> [is nullable].</param>
        /// <param name="isNativeOnly">if set to <c>true</c> [is native only].</param>
        /// <returns>The <see cref="Type" />.</returns>
        [SuppressMessage(
                "Microsoft.Maintainability",
                "CA1502:AvoidExcessiveComplexity",
                Justification = "Not overly complex.")]
        [SuppressMessage(
                "Microsoft.Globalization",
                "CA1308:NormalizeStringsToUppercase",
                Justification = "Roundtripping not required")]
        public override Type GetDataType(string nativeDataTypeIdentifier, int characterMaxLength, bool isNullable, bool isNativeOnly)
        {
            // The nullable CLR form is chosen only when isNullable is true and isNativeOnly is
            // false. Native-only results become DataColumn types in
            // LoadEmptySqlDataTableFromSchema, and DataColumn does not accept Nullable<T>, so that
            // mode keeps plain value types.
            Type retval;

            // Lowercasing makes the match case-insensitive, so "NVarChar" hits the nvarchar case;
            // a null or blank identifier becomes an empty string that matches no case and ends in
            // the default.
            switch (!string.IsNullOrWhiteSpace(nativeDataTypeIdentifier) ? nativeDataTypeIdentifier.ToLowerInvariant() : string.Empty)
            {
                case "bit":
                    retval = isNullable && !isNativeOnly ? typeof(bool?) : typeof(bool);
                    break;
                case "tinyint":
                    retval = isNullable && !isNativeOnly ? typeof(byte?) : typeof(byte);
                    break;
                case "smallint":
                    retval = isNullable && !isNativeOnly ? typeof(short?) : typeof(short);
                    break;
                case "int":
                case "integer":
                    retval = isNullable && !isNativeOnly ? typeof(int?) : typeof(int);
                    break;
                case "bigint":
                    retval = isNullable && !isNativeOnly ? typeof(long?) : typeof(long);
                    break;
                // All six names, real included, map to decimal or decimal?.
                case "decimal":
                case "dec":
                case "money":
                case "smallmoney":
                case "numeric":
                case "real":
                    retval = isNullable && !isNativeOnly ? typeof(decimal?) : typeof(decimal);
                    break;
                case "float":
                case "double precision":
                    retval = isNullable && !isNativeOnly ? typeof(double?) : typeof(double);
                    break;
                case "datetime":
                case "datetime2":
                case "date":
                case "smalldatetime":
                    retval = isNullable && !isNativeOnly ? typeof(DateTime?) : typeof(DateTime);
                    break;
                // A length of exactly 1 gives a single-character type and any other length a
                // string type. Unless isNativeOnly is set, non-Unicode char and the varchar group
                // map to the custom AsciiChar or AsciiString types, whereas the national types
                // below always use char or string.
                case "char":
                case "character":
                    if (isNativeOnly)
                    {
                        // char and AsciiChar are returned here without a nullable form, even for
                        // nullable columns.
                        retval = characterMaxLength == 1 ? typeof(char) : typeof(string);
                    }
                    else
                    {
                        retval = characterMaxLength == 1 ? typeof(AsciiChar) : typeof(AsciiString);
                    }

                    break;
                case "varchar":
                case "text":
                case "char varying":
                    retval = isNativeOnly ? typeof(string) : typeof(AsciiString);
                    break;
                case "nchar":
                case "national character":
                case "national char":
                    // nchar(1) gives char, or char? when nullable and not native-only; any other
                    // length, such as nchar(10), gives string.
                    retval = characterMaxLength == 1 ? isNullable && !isNativeOnly ? typeof(char?) : typeof(char) : typeof(string);
                    break;
                case "nvarchar":
                case "ntext":
                case "national character varying":
                case "national char varying":
                case "national text":
                    // string is a reference type, so the nullable and native-only flags make no
                    // difference for this group.
                    retval = typeof(string);
                    break;
                case "uniqueidentifier":
                    retval = isNullable && !isNativeOnly ? typeof(Guid?) : typeof(Guid);
                    break;
                default:
                    // Types with no case, such as time, datetimeoffset, xml or varbinary, yield
                    // null; LoadTableSchema then marks those columns as not eligible for data
                    // generation.
                    retval = null;
                    break;
            }

            return retval;
        }

        /// <summary>
        /// Inserts the data.
        /// </summary>
        /// <param name="dataTable">The data table.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="isIdentityInsert">if set to <c>true</c> [is identity insert].</param>
        /// <returns>The <see cref="long"/>.</returns>
        public override long InsertData(DataTable dataTable, string connectionString, bool isIdentityInsert)
        {
            // Batch size 0 leaves SqlBulkCopy's default, which sends all rows as one batch.
            return InsertData(dataTable, connectionString, isIdentityInsert, 0);
        }

        /// <summary>
        /// Inserts the data.
        /// </summary>
        /// <param name="dataTable">The data table.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="isIdentityInsert">if set to <c>true</c> [is identity insert].</param>
        /// <param name="batchSize">Size of the batch.</param>
        /// <returns>The <see cref="long" />.</returns>
        public long InsertData(DataTable dataTable, string connectionString, bool isIdentityInsert, int batchSize)
        {
            // A null transaction makes the bulk copy open its own connection from
            // connectionString.
            return InsertData(dataTable, connectionString, isIdentityInsert, batchSize, null);
        }

        /// <summary>
        /// Inserts the data.
        /// </summary>
        /// <param name="dataTable">The data table.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="isIdentityInsert">if set to <c>true</c> [is identity insert].</param>
        /// <param name="batchSize">Size of the batch.</param>
        /// <param name="dbTransaction">The database transaction.</param>
        /// <returns>Count of rows inserted.</returns>
        [SuppressMessage(
                "Microsoft.Usage",
                "CA2202:Do not dispose objects multiple times",
                Justification = "False positive")]
        public long InsertData(DataTable dataTable, string connectionString, bool isIdentityInsert, int batchSize, SqlTransaction dbTransaction)
        {
            if (dataTable == null)
            {
                throw new ArgumentNullException("dataTable");
            }

            // CheckConstraints is always set so the server enforces check and foreign-key
            // constraints during the load; KeepIdentity makes the server keep identity values
            // supplied in the table instead of assigning new ones.
            var bulkCopyOptions = SqlBulkCopyOptions.CheckConstraints;
            if (isIdentityInsert)
            {
                bulkCopyOptions |= SqlBulkCopyOptions.KeepIdentity;
            }

            // With a transaction the copy runs on the transaction's connection and
            // connectionString is not used; without one, SqlBulkCopy opens and closes a connection
            // built from the string.
            using (var sbc = dbTransaction != null ? new SqlBulkCopy(dbTransaction.Connection, bulkCopyOptions, dbTransaction) : new SqlBulkCopy(connectionString, bulkCopyOptions))
            {
                // A fixed 300-second timeout applies to the whole copy, independent of the Timeout
                // property.
                sbc.BulkCopyTimeout = 300;
                // The DataTable's name is used as the destination as is, for example "dbo.Person"
                // as built by LoadEmptySqlDataTableFromSchema.
                sbc.DestinationTableName = dataTable.TableName;
                if (batchSize > 0)
                {
                    sbc.BatchSize = batchSize;
                }

                // Named columns are mapped by name to the same-named destination column, so the
                // order of columns in the DataTable need not match the table; a column with an
                // empty name falls back to an ordinal mapping.
                for (var i = 0; i < dataTable.Columns.Count; i++)
                {
                    var dataColumn = dataTable.Columns[i];

                    var columnMap = string.IsNullOrEmpty(dataColumn.ColumnName)
                                            ? new SqlBulkCopyColumnMapping(i + 1, i + 1)
                                            : new SqlBulkCopyColumnMapping(dataColumn.ColumnName, dataColumn.ColumnName);
                    sbc.ColumnMappings.Add(columnMap);
                }

                sbc.WriteToServer(dataTable);
                sbc.Close();
                // The result is the DataTable's row count after the write; no count is read back
                // from the server.
                return dataTable.Rows.Count;
            }
        }

        /// <summary>
        ///     Inserts the data.
        /// </summary>
        /// <param name="dataTable">
        ///     The data table.
        /// </param>
        /// <param name="sqlConnection">
        ///     The SQL connection.
        /// </param>
        /// <param name="isIdentityInsert">
        ///     The is identity insert.
        /// </param>
        /// <param name="batchSize">
        ///     The batch size.
        /// </param>
        /// <param name="dbTransaction">
        ///     The database transaction.
        /// </param>
        /// <returns>
        ///     The <see cref="long" />.
        /// </returns>
        [SuppressMessage(
                "Microsoft.Usage",
                "CA2202:Do not dispose objects multiple times",
                Justification = "False positive")]
        public long InsertData(DataTable dataTable, SqlConnection sqlConnection, bool isIdentityInsert, int batchSize, SqlTransaction dbTransaction)
        {
            // The connection is required and belongs to the caller; the code below opens it when
            // needed but does not close it.
            if (dataTable == null)
            {
                throw new ArgumentNullException("dataTable");
            }

            if (sqlConnection == null)
            {
                throw new ArgumentNullException("sqlConnection");
            }

            var bulkCopyOptions = SqlBulkCopyOptions.CheckConstraints;
            if (isIdentityInsert)
            {
                bulkCopyOptions |= SqlBulkCopyOptions.KeepIdentity;
            }

            // Only a connection that is not already open is opened, so a caller's open connection
            // and any transaction on it are reused.
            if (sqlConnection.State != ConnectionState.Open)
            {
                sqlConnection.Open();
            }

            // dbTransaction may be null here, in which case the copy runs on the connection
            // without a transaction.
            using (var sbc = new SqlBulkCopy(sqlConnection, bulkCopyOptions, dbTransaction))
            {
                sbc.BulkCopyTimeout = 300;
                sbc.DestinationTableName = dataTable.TableName;
                if (batchSize > 0)
                {
                    sbc.BatchSize = batchSize;
                }

                for (var i = 0; i < dataTable.Columns.Count; i++)
                {
                    var dataColumn = dataTable.Columns[i];

                    var columnMap = string.IsNullOrEmpty(dataColumn.ColumnName)
                                            ? new SqlBulkCopyColumnMapping(i + 1, i + 1)
                                            : new SqlBulkCopyColumnMapping(dataColumn.ColumnName, dataColumn.ColumnName);
                    sbc.ColumnMappings.Add(columnMap);
                }

                sbc.WriteToServer(dataTable);
                sbc.Close();
                return dataTable.Rows.Count;
            }
        }

        /// <summary>
        ///     The load empty SQL data table from schema.
        /// </summary>
        /// <param name="connection">
        ///     The connection.
        /// </param>
        /// <param name="database">
        ///     The database.
        /// </param>
        /// <param name="tableSchema">
        ///     The table schema.
        /// </param>
        /// <param name="tableName">
        ///     The table name.
        /// </param>
        /// <param name="isIdentityInsert">
        ///     The is identity insert.
        /// </param>
        /// <returns>
        ///     The <see cref="DataTable" />.
        /// </returns>
        public DataTable LoadEmptySqlDataTableFromSchema(
                DbConnection connection,
                string database,
                string tableSchema,
                string tableName,
                bool isIdentityInsert)
        {
            // Of the connection only its ConnectionString is used; the schema lookup and identity
            // query run through the base helpers, not through this connection object.
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }

            if (string.IsNullOrWhiteSpace(database))
            {
                throw new ArgumentException("The parameter database value is invalid.", "database");
            }

            if (string.IsNullOrWhiteSpace(tableSchema))
            {
                throw new ArgumentException("The parameter tableSchema value is invalid.", "tableSchema");
            }

            if (string.IsNullOrWhiteSpace(tableName))
            {
                throw new ArgumentException("The parameter tableName value is invalid.", "tableName");
            }

            // Set this so the GetDataType can construct a SQL Server Decrypter
            ConnectionString = connection.ConnectionString;
            // Restrictions for the Columns collection in SqlClient order: catalog, schema, table.
            // The catalog comes from the database argument, not from the connection string.
            var restrictions = new[]
                {
                    // Catalog name
                    database,

                    // Schema Name
                    string.IsNullOrWhiteSpace(tableSchema) ? null : tableSchema,

                    // Table Name
                    tableName
                };

            // Row indices used below follow the Columns collection layout: 3 column name, 6
            // is-nullable, 7 data type, 8 maximum character length.
            var schemaDataTable = GetSchema<SqlConnection>(ColumnsCollectionIdentifier, restrictions);

            // A missing or too narrow schema result makes this method return null rather than an
            // empty table, so callers must check for null.
            if (schemaDataTable == null || schemaDataTable.Columns.Count < 4)
            {
                return null;
            }

            var parameters = new[]
                {
                    new SqlParameter("@paramtableschema", string.IsNullOrWhiteSpace(tableSchema) ? "[dbo]" : tableSchema),
                    new SqlParameter("@paramtablename", tableName)
                };

            // Computed-only rows also come back from this query, but only the IsIdentity flag is
            // read in this method.
            var identityColumnDataTable = FillUsingQuery<SqlConnection, SqlDataAdapter, SqlParameter>(
                                                                                                      IdentityColumnsQuery,
                                                                                                      CommandType.Text,
                                                                                                      parameters);

            if (identityColumnDataTable == null)
            {
                identityColumnDataTable = new DataTable { Locale = CultureInfo.InvariantCulture };
            }

            var identityColumns = new List<string>();

            //// If data table is there and has data, it represents and Identity column.
            if (identityColumnDataTable.Columns.Count == 5 && identityColumnDataTable.Rows != null)
            {
                foreach (
                        DataRow dr in
                                identityColumnDataTable.Rows.OfType<DataRow>())
                {
                    // Column 0 is the name; rows without one are skipped.
                    var identityColumnName = dr[0] as string;

                    if (identityColumnName == null || dr[0] == DBNull.Value)
                    {
                        continue;
                    }

                    var isIdentityValue = dr[3];

                    // COLUMNPROPERTY returns an int, so 1 marks an identity column; a bool true is
                    // accepted as well. Computed-only rows pass neither check, so computed columns
                    // still get a DataColumn here.
                    if (isIdentityValue is int && (int)isIdentityValue == 1)
                    {
                        identityColumns.Add(identityColumnName);
                    }
                    else if (isIdentityValue is bool && (bool)isIdentityValue)
                    {
                        identityColumns.Add(identityColumnName);
                    }
                }
            }

            var dataColumms = new List<DataColumn>();

            // Each Columns row becomes at most one DataColumn; rows with a blank name are skipped.
            foreach (DataRow schemaRow in schemaDataTable.Rows)
            {
                var columnName = schemaRow.IsNull(3) ? null : schemaRow[3] as string;
                if (string.IsNullOrWhiteSpace(columnName))
                {
                    continue;
                }

                // Only the text "YES", in any case, means nullable; a null or any other value
                // means not nullable.
                var isNullable = !schemaRow.IsNull(6) && string.Compare(schemaRow[6] as string, "YES", StringComparison.OrdinalIgnoreCase) == 0;
                var nativeType = schemaRow.IsNull(7) ? null : schemaRow[7] as string;
                // Non-character types report null and become 0; SQL Server reports -1 for the MAX
                // types, which then reaches MaxLength below.
                var characterMaxLength = schemaRow.IsNull(8) ? 0 : (int)schemaRow[8];
                var isIdentity = identityColumns.Contains(columnName, StringComparer.OrdinalIgnoreCase);

                // Identity columns are left out unless identity insert is requested, so the table
                // then holds only columns the server accepts values for; when included they are
                // flagged below.
                if (isIdentity && !isIdentityInsert)
                {
                    continue;
                }

                // Native-only mapping keeps value types non-nullable, which DataColumn requires;
                // nullability is expressed through AllowDBNull instead.
                var internalType = GetDataType(nativeType, characterMaxLength, isNullable, true);

                // An identity column gets AutoIncrement and Unique so the DataTable mirrors the
                // server's identity rules.
                var dataColumn = new DataColumn(columnName, internalType)
                {
                        AllowDBNull = isNullable,
                        AutoIncrement = isIdentity,
                        Unique = isIdentity
                };
                // Only string columns get MaxLength; a length of -1 from a MAX type means no limit
                // for a DataColumn, and nchar(1), mapped to char, gets none.
                if (internalType == typeof(string))
                {
                    dataColumn.MaxLength = characterMaxLength;
                }

                dataColumms.Add(dataColumn);
            }

            // The name is schema.table with brackets trimmed, for example "[Sales]" and "Order"
            // give "Sales.Order"; InsertData later uses this name as the bulk copy destination.
            var dataTable = new DataTable(
                                                              string.Format(
                                                                            CultureInfo.InvariantCulture,
                                                                            "{0}.{1}",
                                                                            !string.IsNullOrWhiteSpace(tableSchema) ? tableSchema.Trim('[', ']').Trim() : "dbo",
                                                                            tableName.Trim('[', ']').Trim())) { Locale = CultureInfo.InvariantCulture };
            dataTable.Columns.AddRange(dataColumms.ToArray());
            return dataTable;
        }

        /// <summary>
        ///     The load table schema.
        /// </summary>
        /// <param name="table">
        ///     The table.
        /// </param>
        /// <returns>
        ///     The <see cref="IDataGenerationColumn">IDataGenerationColumn</see>.
        /// </returns>
        public override IEnumerable<IDataGenerationColumn> LoadTableSchema(IDataGenerationTable table)
        {
            // ConnectionString must already be set, for example by FromXElement or one of the fill
            // methods, because the catalog name is read from it.
            if (string.IsNullOrWhiteSpace(ConnectionString))
            {
                throw new ArgumentException(Strings.InvalidParameterValue + " - ConnectionString");
            }

            if (table == null)
            {
                throw new ArgumentNullException("table");
            }

            if (string.IsNullOrWhiteSpace(table.TableName))
            {
                throw new ArgumentException(Strings.InvalidParameterValue + " - table.TableName");
            }

            // The builder only parses the stored string to get InitialCatalog for the catalog
            // restriction.
            var sqlConnection = new SqlConnectionStringBuilder(ConnectionString);

            // A null schema restriction places no filter on the schema, so a table without a
            // SchemaName matches same-named tables in every schema.
            var restrictions = new[]
                {
                        // Catalog name
                        sqlConnection.InitialCatalog,

                        // Schema Name
                        string.IsNullOrWhiteSpace(table.SchemaName) ? null : table.SchemaName,

                        // Table Name
                        table.TableName
                };

            var schemaDataTable = GetSchema<SqlConnection>(ColumnsCollectionIdentifier, restrictions);

            if (schemaDataTable == null || schemaDataTable.Columns.Count < 4)
            {
                // A missing or too narrow schema result yields an empty sequence rather than null.
                return Enumerable.Empty<IDataGenerationColumn>();
            }

            var parameters = new[]
                {
                        new SqlParameter("@paramtableschema", string.IsNullOrWhiteSpace(table.SchemaName) ? "[dbo]" : table.SchemaName),
                        new SqlParameter("@paramtablename", table.TableName)
                };

            var identityColumnDataTable = FillUsingQuery<SqlConnection, SqlDataAdapter, SqlParameter>(
                                                                                                       IdentityColumnsQuery,
                                                                                                       CommandType.Text,
                                                                                                       parameters);

            if (identityColumnDataTable == null)
            {
                identityColumnDataTable = new DataTable { Locale = CultureInfo.InvariantCulture };
            }

            var identityColumns = new List<string>();
            // Unlike LoadEmptySqlDataTableFromSchema, computed columns are tracked here so they
            // can be flagged on the model.
            var computedColumns = new List<string>();

            //// If data table is there and has data, it represents and Identity column.
            if (identityColumnDataTable.Columns.Count == 5 && identityColumnDataTable.Rows != null)
            {
                foreach (
                        DataRow dr in
                                identityColumnDataTable.Rows.OfType<DataRow>())
                {
                    var columnName = dr[0] as string;

                    if (columnName == null || dr[0] == DBNull.Value)
                    {
                        continue;
                    }

                    // Index 3 holds IsIdentity and index 4 IsComputed; each accepts either int 1
                    // or bool true, and one column can land in both lists.
                    var isIdentity = dr[3];
                    var isComputed = dr[4];

                    if (isIdentity is int && (int)isIdentity == 1)
                    {
                        identityColumns.Add(columnName);
                    }
                    else if (isIdentity is bool && (bool)isIdentity)
                    {
                        identityColumns.Add(columnName);
                    }

                    if (isComputed is int && (int)isComputed == 1)
                    {
                        computedColumns.Add(columnName);
                    }
                    else if (isComputed is bool && (bool)isComputed)
                    {
                        computedColumns.Add(columnName);
                    }
                }
            }

            var dataColumms = new List<IDataGenerationColumn>();
            foreach (DataRow schemaRow in schemaDataTable.Rows)
            {
                // Each schema row becomes one column model; rows without a name are dropped before
                // any other field is read.
                var dataGenerationColumn = new DataGenerationColumn
                {
                        Name = schemaRow.IsNull(3) ? null : schemaRow[3] as string
                };

                if (string.IsNullOrWhiteSpace(dataGenerationColumn.Name))
                {
                    continue;
                }

                // ORDINAL_POSITION drives the final sort order of the returned columns.
                dataGenerationColumn.OrdinalPosition = schemaRow.IsNull(4) ? 0 : (int)schemaRow[4];
                dataGenerationColumn.DefaultValue = schemaRow.IsNull(5) ? null : schemaRow[5].ToString();
                if (dataGenerationColumn.DefaultValue != null)
                {
                    // Database is not consistent in applying wrapping parenthesis to column default value.
                    while (dataGenerationColumn.DefaultValue != null && dataGenerationColumn.DefaultValue.StartsWith("(", StringComparison.Ordinal)
                           && dataGenerationColumn.DefaultValue.EndsWith(")", StringComparison.Ordinal))
                    {
                        // Strips one outer pair per pass until the text no longer starts with "("
                        // and ends with ")". Trace: "((0))" becomes "(0)" and then "0";
                        // "(getdate())" becomes "getdate()" and stops because it starts with 'g';
                        // "()" becomes an empty string.
                        dataGenerationColumn.DefaultValue = dataGenerationColumn.DefaultValue.Length > 2
                                                                    ? dataGenerationColumn.DefaultValue.Substring(1, dataGenerationColumn.DefaultValue.Length - 2)
                                                                    : string.Empty;
                    }
                }

                // Indices follow the Columns collection layout: 6 is-nullable, 7 data type, 8
                // maximum length, 10 numeric precision, 12 numeric scale, 13 datetime precision,
                // 16 character set name. The unboxing casts must match the exact boxed types the
                // schema returns, or they throw InvalidCastException.
                dataGenerationColumn.IsNullable = !schemaRow.IsNull(6) && string.Compare(schemaRow[6] as string, "YES", StringComparison.OrdinalIgnoreCase) == 0;
                dataGenerationColumn.DataType = schemaRow.IsNull(7) ? null : schemaRow[7] as string;
                dataGenerationColumn.CharacterMaxLength = schemaRow.IsNull(8) ? 0 : (int)schemaRow[8];
                dataGenerationColumn.NumericPrecision = schemaRow.IsNull(10) ? (byte)0 : (byte)schemaRow[10];
                dataGenerationColumn.NumericScale = schemaRow.IsNull(12) ? 0 : (int)schemaRow[12];
                dataGenerationColumn.DateTimePrecision = schemaRow.IsNull(13) ? (short)0 : ((short)schemaRow[13]);
                dataGenerationColumn.CharacterSetName = schemaRow.IsNull(16) ? null : schemaRow[16] as string;
                // Non-native mapping gives nullable CLR types for nullable columns and the Ascii
                // types for non-Unicode text.
                dataGenerationColumn.InternalDataType = GetDataType(
                                                                     dataGenerationColumn.DataType,
                                                                     dataGenerationColumn.CharacterMaxLength,
                                                                     dataGenerationColumn.IsNullable,
                                                                     false);
                dataGenerationColumn.DataTypeDisplay = GetDataTypeDisplay(dataGenerationColumn);

                dataGenerationColumn.IsIdentity = identityColumns.Contains(dataGenerationColumn.Name, StringComparer.OrdinalIgnoreCase);
                dataGenerationColumn.IsComputed = computedColumns.Contains(dataGenerationColumn.Name, StringComparer.OrdinalIgnoreCase);

                // This only ever clears eligibility: a column whose native type GetDataType does
                // not know cannot take part in generation.
                if (dataGenerationColumn.CanIncludeInDataGeneration && dataGenerationColumn.InternalDataType == null)
                {
                    dataGenerationColumn.CanIncludeInDataGeneration = false;
                }

                // Sets the value range for date, money and approximate or numeric types; other
                // types keep whatever limits the model already has.
                AssignLimitsBasedOnNativeType(dataGenerationColumn);

                // Identity columns, and date or Guid columns that have a default such as
                // getdate(), are switched off for generation but stay eligible, so they can still
                // be switched back on.
                if (dataGenerationColumn.IsIdentity
                    || (!string.IsNullOrEmpty(dataGenerationColumn.DefaultValue)
                        && (dataGenerationColumn.InternalDataType == typeof(DateTime)
                            || dataGenerationColumn.InternalDataType == typeof(DateTime?)
                            || dataGenerationColumn.InternalDataType == typeof(Guid) || dataGenerationColumn.InternalDataType == typeof(Guid?))))
                {
                    dataGenerationColumn.IsIncludedInDataGeneration = false;
                }

                dataColumms.Add(dataGenerationColumn);
            }

            // Sorting by ordinal position restores the table's column order regardless of the
            // order of the schema rows.
            return dataColumms.OrderBy(x => x.OrdinalPosition);
        }

        /// <summary>
        ///     The load tables from data source.
        /// </summary>
        /// <returns>
        ///     The <see cref="IDataGenerationTable">IDataGenerationTable</see>.
        /// </returns>
        public override IEnumerable<IDataGenerationTable> LoadTablesFromDataSource()
        {
            // Requires a connection string set beforehand; the catalog to scan is its
            // InitialCatalog.
            if (string.IsNullOrWhiteSpace(ConnectionString))
            {
                throw new ArgumentException(Strings.InvalidParameterValue + " - ConnectionString");
            }

            var sqlConnection = new SqlConnectionStringBuilder(ConnectionString);

            // Tables collection restrictions in SqlClient order: catalog, schema, table name,
            // table type; the two nulls leave schema and name unfiltered.
            var restrictions = new[]
                {
                        // Catalog name
                        sqlConnection.InitialCatalog,
 
                        // Schema Name
                        null,

                        // Table Name
                        null,

                        // Only the physical tables. Not Views.
                        BaseTablesIdentifier
                };

            var schemaDataTable = GetSchema<SqlConnection>(TablesCollectionIdentifier, restrictions);

            if (schemaDataTable == null || schemaDataTable.Columns.Count < 4)
            {
                return Enumerable.Empty<IDataGenerationTable>();
            }

            var tables = new List<IDataGenerationTable>();
            foreach (DataRow tableRow in schemaDataTable.Rows)
            {
                // Index 1 is the schema and index 2 the table name; ProviderId links the table
                // back to this provider.
                var dataGenerationTable = new DataGenerationTable
                {
                        SchemaName = tableRow.IsNull(1) ? null : tableRow[1] as string,
                        TableName = tableRow.IsNull(2) ? null : tableRow[2] as string,
                        ProviderId = Id
                };

                if (string.IsNullOrWhiteSpace(dataGenerationTable.TableName))
                {
                    continue;
                }

                // Each table's columns load here, with one schema lookup and one identity query
                // per table, before any foreign key is linked.
                dataGenerationTable.AddColumns(LoadTableSchema(dataGenerationTable));

                tables.Add(dataGenerationTable);
            }

            // Foreign keys are read once for the whole database, after all tables have columns,
            // because linking needs the columns of both the referencing and the referenced table.
            var foreignKeyDataTable = FillUsingQuery<SqlConnection, SqlDataAdapter>(ForeignKeyQuery);

            if (foreignKeyDataTable != null)
            {
                foreach (DataRow row in foreignKeyDataTable.Rows)
                {
                    // Positions follow the ForeignKeyQuery select list: 0 to 4 describe the
                    // referencing side and 5 to 8 the referenced side, here called source; index 9
                    // is not read because it equals index 4 by the join.
                    var constraintName = !row.IsNull(0) ? row[0] as string : null;
                    var tableSchema = !row.IsNull(1) ? row[1] as string : null;
                    var tableName = !row.IsNull(2) ? row[2] as string : null;
                    var columnName = !row.IsNull(3) ? row[3] as string : null;
                    var ordinalPosition = !row.IsNull(4) ? (int)row[4] : 0;
                    var referencedConstraintName = !row.IsNull(5) ? row[5] as string : null;
                    var sourceTableSchema = !row.IsNull(6) ? row[6] as string : null;
                    var sourceTableName = !row.IsNull(7) ? row[7] as string : null;
                    var sourceColumnName = !row.IsNull(8) ? row[8] as string : null;

                    // A row needs a constraint name and both table names; a null schema is allowed
                    // and then matches only tables whose schema is also null.
                    if (string.IsNullOrWhiteSpace(constraintName) || string.IsNullOrWhiteSpace(tableName) || string.IsNullOrWhiteSpace(sourceTableName))
                    {
                        continue;
                    }

                    // Tables and columns are matched case-insensitively; a row whose table or
                    // column is not in the loaded list is skipped.
                    var dataGenerationTable =
                            tables.FirstOrDefault(
                                                  x =>
                                                  string.Compare(x.SchemaName, tableSchema, StringComparison.OrdinalIgnoreCase) == 0
                                                  && string.Compare(x.TableName, tableName, StringComparison.OrdinalIgnoreCase) == 0);

                    if (dataGenerationTable == null)
                    {
                        continue;
                    }

                    var dataGenerationColumn = dataGenerationTable.Columns.FirstOrDefault(x => string.Compare(x.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0);

                    if (dataGenerationColumn == null)
                    {
                        continue;
                    }

                    var referenceTable =
                            tables.FirstOrDefault(
                                                  x =>
                                                  string.Compare(x.SchemaName, sourceTableSchema, StringComparison.OrdinalIgnoreCase)
                                                  == 0 && string.Compare(x.TableName, sourceTableName, StringComparison.OrdinalIgnoreCase) == 0);

                    if (referenceTable == null)
                    {
                        continue;
                    }

                    var referenceColumn =
                            referenceTable.Columns.FirstOrDefault(x => string.Compare(x.Name, sourceColumnName, StringComparison.OrdinalIgnoreCase) == 0);

                    if (referenceColumn == null)
                    {
                        continue;
                    }

                    // The referencing column's generator output is cleared before the key is
                    // attached, so a column that belongs to a foreign key ends loading without its
                    // own output.
                    dataGenerationColumn.DataGeneratorOutput = null;
                    // Each row adds one key object, so a two-column key becomes two
                    // DataGenerationForeignKey entries that share a constraint name and differ in
                    // ordinal position.
                    dataGenerationTable.AddForeignKey(new DataGenerationForeignKey(constraintName, referenceColumn, referencedConstraintName, dataGenerationColumn, ordinalPosition));
                }
            }

            // Tables are returned sorted by schema and then by table name.
            return tables.OrderBy(x => x.SchemaName).ThenBy(x => x.TableName);
        }

        /// <summary>
        ///     The remove data.
        /// </summary>
        /// <param name="tableName">
        ///     The table name.
        /// </param>
        /// <param name="connectionString">
        ///     The connection string.
        /// </param>
        [SuppressMessage(
                "Microsoft.Security",
                "CA2100:Review SQL queries for security vulnerabilities",
                Justification = "Reviewed.")]
        public override void RemoveData(string tableName, string connectionString)
        {
            // The name goes into TRUNCATE TABLE unchanged, so it must already be in a form the
            // server accepts, such as dbo.Person or [dbo].[Person].
            SqlConnection sqlConnection = null;
            try
            {
                var commandText = string.Format(CultureInfo.InvariantCulture, TruncateTablesQuery, tableName);
                sqlConnection = new SqlConnection(connectionString);
                using (var sqlCommand = new SqlCommand(commandText, sqlConnection))
                {
                    if (sqlConnection.State != ConnectionState.Open)
                    {
                        sqlConnection.Open();
                    }

                    // SQL Server refuses TRUNCATE on a table referenced by a foreign key; the
                    // exception propagates after the finally block disposes the connection.
                    sqlCommand.ExecuteNonQuery();
                }
            }
            finally
            {
                // The connection is created inside the try block, so it may still be null here if
                // building the command text failed.
                if (sqlConnection != null)
                {
                    sqlConnection.Dispose();
                }
            }
        }

        /// <summary>
        ///     The to Xml element.
        /// </summary>
        /// <returns>
        ///     The <see cref="XElement" />.
        /// </returns>
        public override XElement ToXElement()
        {
            // The element name must match the check in FromXElement. The connection string is
            // written encrypted with StringEncrypt, and an empty one is written as an empty
            // attribute.
            return new XElement(
                                "SqlServerDataSource",
                                XAttributeProducers.ToXAttribute(Timeout, TimeoutAttributeName),
                                string.IsNullOrWhiteSpace(ConnectionString)
                                        ? XAttributeProducers.ToXAttribute(string.Empty, ConnectionStringAttributeName)
                                        : XAttributeProducers.ToXAttribute(StringEncrypt.Encrypt(ConnectionString), ConnectionStringAttributeName));
        }

        /// <summary>
        ///     The set From Xml element.
        /// </summary>
        /// <param name="element">
        ///     The element.
        /// </param>
        public override void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // The element name is compared case-insensitively; any other element is rejected
            // before any property changes.
            if (string.IsNullOrWhiteSpace(element.Name.LocalName) || string.Compare(element.Name.LocalName, "SqlServerDataSource", StringComparison.OrdinalIgnoreCase) != 0)
            {
                throw new ArgumentException(Strings.The_element_is_not_a_SqlServerDataSource, "element");
            }

            // Timeout is changed only when the attribute exists; otherwise the current value
            // stays.
            if (element.Attribute(TimeoutAttributeName) != null)
            {
                element.ParseChildAttribute(TimeoutAttributeName, XAttributeParsers.Int32(x => Timeout = x));
            }

            const string connectionString = ConnectionStringAttributeName;
            var encryptedValue = element.GetChildAttributeValue(connectionString);

            // A missing or blank attribute sets ConnectionString to null, so an empty value
            // written by ToXElement comes back as null; anything else is decrypted.
            ConnectionString = !string.IsNullOrWhiteSpace(encryptedValue) ? StringEncrypt.Decrypt(encryptedValue) : null;
        }

        #endregion Public Methods and Operators

        #region Methods

        /// <summary>
        /// Sets IsLimitedValues with fixed minimum and maximum bounds per native type, chosen by a
        /// case-insensitive match. Date types also store their bounds as ticks in the numeric
        /// limits. The bounds are fixed per type and do not read the column's own precision or
        /// scale; decimal, dec and the integer and text types get no limits here.
        /// </summary>
        [SuppressMessage(
                "Microsoft.Globalization",
                "CA1308:NormalizeStringsToUppercase",
                Justification = "Round-tripping not required.")]
        private static void AssignLimitsBasedOnNativeType(IDataGenerationColumn column)
        {
            // http://msdn.microsoft.com/en-us/library/ms187752.aspx
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }

            // A column without a native type name keeps its current limits.
            if (string.IsNullOrWhiteSpace(column.DataType))
            {
                return;
            }

            var loweredDataType = column.DataType.ToLowerInvariant();

            // Date time limit rules
            switch (loweredDataType)
            {
                case "datetime":
                    column.IsLimitedValues = true;
                    // Matches the datetime range, whose largest value ends at .997 of a second and
                    // whose smallest is 1 January 1753.
                    column.DateTimeMaxLimit = new DateTime(9999, 12, 31, 23, 59, 59, 997);
                    column.DateTimeMinLimit = new DateTime(1753, 01, 01);
                    column.NumericMaxLimit = column.DateTimeMaxLimit.Ticks;
                    column.NumericMinLimit = column.DateTimeMinLimit.Ticks;
                    break;
                case "smalldatetime":
                    column.IsLimitedValues = true;
                    // The smalldatetime range starts on 1 January 1900 and ends in June 2079.
                    column.DateTimeMaxLimit = new DateTime(2079, 06, 06, 23, 59, 59);
                    column.DateTimeMinLimit = new DateTime(1900, 01, 01);
                    column.NumericMaxLimit = column.DateTimeMaxLimit.Ticks;
                    column.NumericMinLimit = column.DateTimeMinLimit.Ticks;
                    break;
                case "datetime2":
                case "datetimeoffset":
                case "date":
                case "time":
                    column.IsLimitedValues = true;
                    column.DateTimeMaxLimit = new DateTime(9999, 12, 31, 23, 59, 59, 999);
                    // DateTime.MinValue, 1 January of year 1, matches the lower bound of datetime2
                    // and date.
                    column.DateTimeMinLimit = DateTime.MinValue;
                    column.NumericMaxLimit = column.DateTimeMaxLimit.Ticks;
                    column.NumericMinLimit = column.DateTimeMinLimit.Ticks;
                    break;
                case "money":
                    column.IsLimitedValues = true;
                    // The money bounds are the largest and smallest 64-bit values scaled by four
                    // decimal places.
                    column.NumericMaxLimit = 922337203685477.5807;
                    column.NumericMinLimit = -922337203685477.5808;
                    break;
                case "smallmoney":
                    column.IsLimitedValues = true;
                    // The smallmoney bounds are the largest and smallest 32-bit values scaled by
                    // four decimal places.
                    column.NumericMaxLimit = 214748.3647;
                    column.NumericMinLimit = -214748.3648;
                    break;
                case "numeric":
                    column.IsLimitedValues = true;
                    // The numeric bounds are built from a power of ten with Math.Pow, ten to the
                    // 18th less one, whatever the column's declared precision.
                    column.NumericMaxLimit = Math.Pow(10, 18) - 1;
                    column.NumericMinLimit = -1 * Math.Pow(10, 18) + 1;
                    break;
                case "float":
                    column.IsLimitedValues = true;
                    // The float bounds use the same power-of-ten pattern with exponent 52.
                    column.NumericMaxLimit = Math.Pow(10, 52) - 1;
                    column.NumericMinLimit = -1 * Math.Pow(10, 52) + 1;
                    break;
                case "real":
                    column.IsLimitedValues = true;
                    // The real bounds use the same pattern with exponent 23.
                    column.NumericMaxLimit = Math.Pow(10, 23) - 1;
                    column.NumericMinLimit = -1 * Math.Pow(10, 23) + 1;
                    break;
            }
        }

        /// <summary>
        /// Builds the type name shown for a column from its native type name and size fields,
        /// keeping the name's original casing.
        /// </summary>
        private static string GetDataTypeDisplay(IDataGenerationColumn column)
        {
            // http://msdn.microsoft.com/en-us/library/ms187752.aspx
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }

            // A column without a native type has no display string.
            if (column.DataType == null)
            {
                return null;
            }

            var upperInvariant = column.DataType.ToUpperInvariant();
            switch (upperInvariant)
            {
                case "NVARCHAR":
                case "VARCHAR":
                case "NCHAR":
                case "CHAR":
                case "TEXT":
                case "NTEXT":
                    // A length of -1 shows as MAX, for example nvarchar(MAX); other lengths use N0
                    // in the current culture, so 4000 shows as nvarchar(4,000) under an English
                    // culture.
                    return string.Format(CultureInfo.CurrentCulture, "{0}({1})", column.DataType, column.CharacterMaxLength < 0 ? "MAX" : column.CharacterMaxLength.ToString("N0", CultureInfo.CurrentCulture));
                case "DECIMAL":
                case "NUMERIC":
                    // decimal(18,0) shows as the bare name; anything else shows precision and
                    // scale, for example decimal(10,2).
                    return column.NumericPrecision == 18 && column.NumericScale == 0 ? column.DataType : string.Format(CultureInfo.CurrentCulture, "{0}({1},{2})", column.DataType, column.NumericPrecision, column.NumericScale);
                case "FLOAT":
                    // A precision of 53 shows as the bare float; any other precision p shows as
                    // float(p).
                    return column.NumericPrecision == 53
                                   ? column.DataType
                                   : string.Format(CultureInfo.CurrentCulture, "{0}({1})", column.DataType, column.NumericPrecision);

                case "REAL":
                    // A precision of 24 shows as the bare real; any other precision is appended in
                    // parentheses.
                    return column.NumericPrecision == 24
                                   ? column.DataType
                                   : string.Format(CultureInfo.CurrentCulture, "{0}({1})", column.DataType, column.NumericPrecision);

                default:
                    // All other types, such as int or uniqueidentifier, show their native name
                    // unchanged.
                    return column.DataType;
            }
        }

        #endregion
    }
}
