/*
 * Builds the name of a staging table and the CREATE TABLE statement for it; every column of the
 * staging table is nullable. The SQL Server builder asks an ITableDefintion for the destination's
 * columns; SqlServerTableDefintion reads them from INFORMATION_SCHEMA.COLUMNS. It writes each
 * column with its length, precision and collation and drops identity columns that no mapping
 * targets. It then adds lookup columns not already present, typed from their SSIS data type.
 * Default names carry a '#' prefix and a 10-character GUID suffix; the Azure builder differs only
 * in naming and drops the '#'. TempTableBuilderFactory picks a builder from an enum.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders
{
    // ReSharper disable once ClassWithVirtualMembersNeverInherited.Global
    public class AzureTempTableStatementBuilder : SqlServerTempTableStatementBuilder
    {
        private readonly string _tableGuid = string.Empty;

        public AzureTempTableStatementBuilder(IDbConnection connection, ITableDefintion tableDefinition) : base(connection, tableDefinition)
        {
            TableDefinition = tableDefinition;

            // Guid.ToString() gives 32 hex digits with dashes and no braces. Removing braces and
            // dashes and keeping the first 10 turns 1b4e28ba-2fa1-11d2-883f-0016d3cca427 into
            // 1b4e28ba2f.
            _tableGuid = Guid.NewGuid().ToString().Replace("}", string.Empty).Replace("{", string.Empty).Replace("-", string.Empty).Substring(0, 10);
        }

        /// <summary>
        /// Takes a given GUID so the generated name can be reproduced; the GUID is cut to 10
        /// characters the same way.
        /// </summary>
        internal AzureTempTableStatementBuilder(IDbConnection connection, ITableDefintion tableDefinition, Guid tempGuid) : base(connection, tableDefinition)
        {
            TableDefinition = tableDefinition;
            _tableGuid = tempGuid.ToString().Replace("}", string.Empty).Replace("{", string.Empty).Replace("-", string.Empty).Substring(0, 10);
        }

        // ReSharper disable once SuggestBaseTypeForParameter
        public override string GetTempTableName(string destinationTableName)
        {
            // A custom name is returned unchanged and gets no '#' prefix. Otherwise the
            // schema-less destination name has spaces and dots replaced by underscores, so Sales
            // Fact gives temp_Sales_Fact__ followed by the 10-character suffix.
            return string.IsNullOrEmpty(CustomTempTableName) == false
                ? CustomTempTableName
                : string.Format("temp_{0}__{1}", DbFunctions.GetTableWithoutSchema(destinationTableName).Replace(" ", "_").Replace(".", "_"), _tableGuid);
        }
    }

    /// <summary>
    /// Holds the connection and table definition that every builder needs; the constructor rejects
    /// null for either. CustomTempTableName and LookupColumns are optional settings, read when
    /// names and columns are generated.
    /// </summary>
    public abstract class CreateTempTableStatementBuilderBase
    {
        protected CreateTempTableStatementBuilderBase(IDbConnection connection, ITableDefintion tableDefinition)
        {
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }

            if (tableDefinition == null)
            {
                throw new ArgumentNullException("tableDefinition");
            }
            Connection = connection;
            TableDefinition = tableDefinition;
        }
        public IDbConnection Connection { get; set; }

        public ITableDefintion TableDefinition { get; set; }

        public string CustomTempTableName { get; set; }
        // ReSharper disable once UnusedAutoPropertyAccessor.Global
        public List<InputColumnInfo> LookupColumns { get; set; }

        public abstract string GenerateCreateStatement(string destinationTableName, List<ColumnMapping> columnMappings);

        public abstract string GetTempTableName(string destinationTableName);

        /// <summary>
        /// True when any mapping targets exactly this destination column name, compared
        /// case-sensitively, and that mapping's destination is not &lt;ignore&gt;.
        /// </summary>
        protected static bool IsColumnMapped(string columnName, List<ColumnMapping> columnMappings)
        {
            return columnMappings.Any(mapping => mapping.DestinationColumn == columnName && mapping.DestinationColumn != "<ignore>");
        }
    }

    /// <summary>
    /// Returns one row per column of the named table: its name, identity flag, nullability as 0 or
    /// 1, data type, length, precision, scale and collation.
    /// </summary>
    public class SqlServerTableDefintion : ITableDefintion
    {
        public DataTable GetTableDefinition(IDbConnection connection, string tableName)
        {
            // object_id receives the full name, while TABLE_NAME and TABLE_SCHEMA receive the
            // parts split off by DbFunctions, so the identity lookup and the INFORMATION_SCHEMA
            // filter resolve the same table.
            var query = "select COLUMN_NAME, Columnproperty(object_id(@schemaandtable), COLUMN_NAME, 'IsIdentity') IS_IDENTITY,  case IS_NULLABLE when 'NO' then 0 else 1 end IS_NULLABLE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION, COLLATION_NAME from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tablename and TABLE_SCHEMA =@schema";

            var command = DbFunctions.GetCommand(connection, query, 0, CommandType.Text);

            command.CommandType = CommandType.Text;
            var param1 = DbFunctions.GetCommandParameter(command, "@schemaandtable", tableName);
            command.Parameters.Add(param1);
            var param2 = DbFunctions.GetCommandParameter(command, "@tablename", DbFunctions.GetTableWithoutSchema(tableName));
            command.Parameters.Add(param2);
            var param3 = DbFunctions.GetCommandParameter(command, "@schema", DbFunctions.GetTableSchema(tableName));
            command.Parameters.Add(param3);
            var adapter = DbFunctions.GetDataAdapter(command);
            var set = new DataSet();
            // The adapter fills a new DataSet whose first table holds the query result; a table
            // with no matching columns yields zero rows, which GetTableColumnsSql turns into an
            // error.
            adapter.Fill(set);
            return set.Tables[0];
        }
    }

    public class SqlServerTempTableStatementBuilder : CreateTempTableStatementBuilderBase
    {
        /// <summary>
        /// Suffix for the default temp table name; it is fixed for the builder's lifetime, so
        /// repeated GetTempTableName calls return the same name.
        /// </summary>
        private readonly string _tableGuid = string.Empty;

        public SqlServerTempTableStatementBuilder(IDbConnection connection, ITableDefintion tableDefinition) : base(connection, tableDefinition)
        {
            TableDefinition = tableDefinition;
            _tableGuid = Guid.NewGuid().ToString().Replace("}", string.Empty).Replace("{", string.Empty).Replace("-", string.Empty).Substring(0, 10);
        }
        internal SqlServerTempTableStatementBuilder(IDbConnection connection, ITableDefintion tableDefinition, Guid tableGuid)
            : base(connection, tableDefinition)
        {
            TableDefinition = tableDefinition;
            _tableGuid = tableGuid.ToString().Replace("}", string.Empty).Replace("{", string.Empty).Replace("-", string.Empty).Substring(0, 10);
        }

        /// <summary>
        /// Looks up the columns under the destination name as adjusted by DbFunctions.FixTableName,
        /// while the temp name is built from the name as passed. The result has the form create
        /// table [name] (column list).
        /// </summary>
        public override string GenerateCreateStatement(string destinationTableName, List<ColumnMapping> columnMappings)
        {
            var statement = string.Format(CultureInfo.InvariantCulture, "create table [{0}] ({1})", GetTempTableName(destinationTableName),
                GetTableColumnsSql(DbFunctions.FixTableName(destinationTableName), columnMappings));
            return statement;
        }
        // ReSharper disable once SuggestBaseTypeForParameter
        public override string GetTempTableName(string destinationTableName)
        {
            //make sure the temp table name starts with a '#'
            if (!string.IsNullOrEmpty(CustomTempTableName) && !CustomTempTableName.StartsWith("#"))
            {
                // The prefix is written back into CustomTempTableName, so a custom name stage
                // becomes #stage for this call, later calls and anyone reading the property.
                CustomTempTableName = "#" + CustomTempTableName;
            }
            // Without a custom name the default follows the Azure pattern with a leading '#', for
            // example #temp_Sales_Fact__1b4e28ba2f.
            return string.IsNullOrEmpty(CustomTempTableName) == false
                ? CustomTempTableName
                : string.Format("#temp_{0}__{1}", DbFunctions.GetTableWithoutSchema(destinationTableName).Replace(" ", "_").Replace(".", "_"), _tableGuid);
        }

        /// <summary>
        /// Returns the column definitions, separated by a comma and a line break; with no
        /// Connection it returns an empty string. Any failure while reading the definition,
        /// including an empty result, is rethrown as a new Exception that carries only the original
        /// message.
        /// </summary>
        internal string GetTableColumnsSql(string tableName, List<ColumnMapping> columnMappings)
        {
            var ColumnsUsed = new List<string>();
            var tableColumnSql = new StringBuilder(100);

            if (Connection != null)
            {
                try
                {
                    var tableSchema = TableDefinition.GetTableDefinition(Connection, tableName);
                    if (tableSchema != null && tableSchema.Rows.Count > 0)
                    {
                        foreach (DataRow dr in tableSchema.Rows)
                        {
                            // An identity column is kept only when a mapping targets it, so an
                            // unmapped identity column does not appear in the staging table.
                            if (Convert.ToBoolean(dr["IS_IDENTITY"]) && !IsColumnMapped(dr["COLUMN_NAME"].ToString(), columnMappings))
                            {
                                continue;
                            }

                            // The separator goes before every definition except the first, which
                            // puts one definition per line.
                            if (tableColumnSql.Length > 0)
                            {
                                tableColumnSql.Append(",\r\n");
                            }

                            // Recorded names let the lookup pass skip columns already defined.
                            // Every column is declared null whatever IS_NULLABLE says; a decimal
                            // Amount with precision 18, scale 2 and no collation is written as
                            // [Amount] decimal (18,2)  null with a trailing space.
                            ColumnsUsed.Add(dr["COLUMN_NAME"].ToString());

                            //build the column name and data type row
                            tableColumnSql.AppendFormat("[{0}] {1} {2} {3} {4} {5}",
                                dr["COLUMN_NAME"],
                                dr["DATA_TYPE"],
                                GetLengthPrecisionAndScale(dr),
                                GetCollationForColumn(dr),
                                "null",
                                string.Empty
                                );
                        }
                    }
                    else
                    {
                        // A missing or empty result becomes an error here and is then wrapped by
                        // the catch below.
                        throw new Exception("Could not retrieve a datatable with the rows for the temporary destination table.");
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception(string.Format("An error occurred while trying to retrieve the table columns for the temporary destination table: {0}", ex.Message));
                }

                if (LookupColumns != null)
                {
                    // Lookup columns whose name matches a used column, ignoring case, are skipped;
                    // the rest are appended as nullable with the type from
                    // ConvertSsisDataTypeToSqlServer.
                    foreach (var column in LookupColumns.Where(column => !ColumnsUsed.Any(x => x.Equals(column.Name, StringComparison.OrdinalIgnoreCase))))
                    {
                        if (tableColumnSql.Length > 0)
                        {
                            tableColumnSql.Append(",\r\n");
                        }
                        tableColumnSql.AppendFormat("[{0}] {1} null",
                            column.Name,
                            ConvertSsisDataTypeToSqlServer(column));
                    }
                }
            }
            return tableColumnSql.ToString();
        }

        /// <summary>
        /// Returns the parenthesised size part of a type. It returns an empty string for types that
        /// take none, or when the value needed is DBNull. DATA_TYPE is upper-cased first, so its
        /// case does not matter.
        /// </summary>
        internal string GetLengthPrecisionAndScale(DataRow dr)
        {
            switch (dr["DATA_TYPE"].ToString().ToUpper())
            {
                //take in parmaters
                case "VARCHAR":
                case "VARBINARY":
                case "CHAR":
                case "BINARY":
                case "NCHAR":
                case "NVARCHAR":
                    if (!Convert.IsDBNull(dr["CHARACTER_MAXIMUM_LENGTH"]))
                    {
                        // A length of 0 or less becomes MAX; INFORMATION_SCHEMA reports -1 for max
                        // types, so nvarchar(max) gives (MAX) while nvarchar(50) gives (50).
                        return string.Format("({0})", Convert.ToInt32(dr["CHARACTER_MAXIMUM_LENGTH"]) > 0 ? dr["CHARACTER_MAXIMUM_LENGTH"] : "MAX");
                    }
                    break;
                case "DECIMAL":
                case "NUMERIC":
                    if (!Convert.IsDBNull(dr["NUMERIC_PRECISION"]))
                    {
                        // Precision and scale are joined with a comma, so precision 18 and scale 2
                        // give (18,2).
                        return string.Format("({0})", dr["NUMERIC_PRECISION"] + "," + dr["NUMERIC_SCALE"]);
                    }
                    break;
                case "DATETIME2":
                case "DATETIMEOFFSET":
                case "TIME":
                    if (!Convert.IsDBNull(dr["DATETIME_PRECISION"]))
                    {
                        // Only these three types take a fractional-seconds precision; datetime2
                        // with precision 7 gives (7).
                        return string.Format("({0})", dr["DATETIME_PRECISION"]);
                    }
                    break;
            }
            return string.Empty;
        }

        private string GetCollationForColumn(DataRow dr)
        {
            // Non-character columns have a null collation and get an empty string, so only text
            // columns keep the destination's collation.
            return Convert.IsDBNull(dr["COLLATION_NAME"]) ? string.Empty : string.Format("COLLATE {0}", dr["COLLATION_NAME"]);
        }

        /// <summary>
        /// Maps an SSIS column type to a SQL Server type name for the lookup columns; any type not
        /// listed gives an empty string.
        /// </summary>
        private static string ConvertSsisDataTypeToSqlServer(InputColumnInfo columnInfo)
        {
            string sqlServerDataType;

            switch (columnInfo.DataType)
            {

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL: //DataType - Boolean
                    sqlServerDataType = "bit";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES: //DataType - Byte[]
                    // The length comes from the SSIS column, so DT_BYTES of length 16 becomes
                    // varbinary(16).
                    sqlServerDataType = "varbinary(" + columnInfo.Length + ")";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_CY:
                    sqlServerDataType = "money";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE: //DataType - DateTime
                    sqlServerDataType = "datetime";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE:
                    sqlServerDataType = "date";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME:
                    sqlServerDataType = "time";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP: //DataType - DateTime
                    sqlServerDataType = "datetime";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2:
                    sqlServerDataType = "time";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2:
                    sqlServerDataType = "datetime2";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET:
                    sqlServerDataType = "datetimeoffset";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL:
                    // DT_DECIMAL and DT_NUMERIC both become numeric with the column's precision
                    // and scale; precision 10 and scale 4 give numeric(10,4).
                    sqlServerDataType = "numeric(" + columnInfo.Precision + "," + columnInfo.Scale + ")";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID:
                    sqlServerDataType = "uniqueidentifier";
                    break;
                // These types are widened: DT_I1 becomes smallint, DT_UI2 int and DT_UI4 bigint,
                // and each of those SQL Server types holds the full range of its source.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1:
                    sqlServerDataType = "smallint";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2: //DataType - Int16
                    sqlServerDataType = "smallint";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4: //DataType - Int32
                    sqlServerDataType = "int";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8: //DataType - Int64
                    sqlServerDataType = "bigint";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE: //DataType - Byte[]
                    sqlServerDataType = "image";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT: //DataType - String
                    sqlServerDataType = "ntext";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC: //DataType - decimal
                    sqlServerDataType = "numeric(" + columnInfo.Precision + "," + columnInfo.Scale + ")";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4: //DataType - Single (float)
                    sqlServerDataType = "real";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8: //DataType - real (float - in .net)
                    sqlServerDataType = "float";
                    break;
                // DT_WSTR and DT_STR both become nvarchar of the SSIS length, so length 50 gives
                // nvarchar(50); DT_TEXT likewise becomes ntext rather than text.
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR: //DataType - String
                    sqlServerDataType = "nvarchar(" + columnInfo.Length + ")";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT: //DataType - String
                    sqlServerDataType = "ntext";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1: //DataType - Byte
                    sqlServerDataType = "tinyint";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2:
                    sqlServerDataType = "int";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4:
                    sqlServerDataType = "bigint";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8:
                    sqlServerDataType = "bigint";
                    break;
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR:
                    sqlServerDataType = "nvarchar(" + columnInfo.Length + ")";
                    break;
                default:
                    sqlServerDataType = string.Empty;
                    break;
            }
            return sqlServerDataType;
        }
    }

    /// <summary>
    /// Maps the enum to a builder; any value other than Azure, including undefined ones, yields the
    /// SQL Server builder.
    /// </summary>
    public static class TempTableBuilderFactory
    {
        // ReSharper disable once InconsistentNaming
        public enum TempTableBuilderEnum
        {
            SqlServer = 1,
            Azure = 2
        }

        // ReSharper disable once UnusedMember.Global
        public static CreateTempTableStatementBuilderBase GetTempTableBuilder(TempTableBuilderEnum builder, IDbConnection connection, ITableDefintion tableDefinition)
        {
            switch (builder)
            {
                case TempTableBuilderEnum.SqlServer: return new SqlServerTempTableStatementBuilder(connection, tableDefinition);
                case TempTableBuilderEnum.Azure: return new AzureTempTableStatementBuilder(connection, tableDefinition);
                default: return new SqlServerTempTableStatementBuilder(connection, tableDefinition);
            }
        }
    }
}
