/*
 * Builds the SQL Server statement that creates a local temporary table shaped like a destination
 * table. GenerateCreateStatement pairs a temp table name from GetTempTableName with a column list
 * from BuildColumnDefinitions. That column list is read from the destination table's metadata
 * rows, which TableDefinition returns for the Connection, and GetTypeSizeSuffix and
 * GetCollatedTypeName rebuild each column's type. LookupColumns that the destination lacks are
 * added with types mapped from SSIS pipeline data types by GetCsColumnType. The generated name
 * ends in a suffix that is fixed per instance, so repeated calls return the same table name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using Wrapper = Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders
{
    public class SqlServerTempTableStatementBuilder : CreateTempTableStatementBuilderBase
    {
        /// <summary>
        /// First ten characters of a GUID string with braces and dashes removed, used as the temp
        /// table name suffix; for example "9727a093-22..." gives "9727a09322".
        /// </summary>
        private readonly string _randomNumber;


        /// <summary>
        /// SqlServer temp table statement builder.
        /// </summary>
        /// <param name="connection">A valid connection object</param>
        /// <param name="tableDefinition">An object that implements ITableDefinition</param>
        public SqlServerTempTableStatementBuilder(
            IDbConnection connection,
            ITableDefintion tableDefinition)
            : base(connection, tableDefinition)
        {
            TableDefinition = tableDefinition;
            // A fresh GUID per instance means two builders for the same destination produce
            // different temp table names.
            _randomNumber = Guid.NewGuid()
                .ToString()
                .Replace("}", string.Empty)
                .Replace("{", string.Empty)
                .Replace("-", string.Empty)
                .Substring(0, 10);
        }

        /// <summary>
        /// SqlServer temp table statement builder.
        /// </summary>
        /// <param name="connection">A valid connection object</param>
        /// <param name="tableDefinition">An object that implements ITableDefinition</param>
        /// <param name="temporaryTableID">The unique ID for connection between tempTableName and statement builder</param>
        internal SqlServerTempTableStatementBuilder(
            IDbConnection connection,
            ITableDefintion tableDefinition,
            Guid temporaryTableID)
            : base(connection, tableDefinition)
        {
            TableDefinition = tableDefinition;
            // Deriving the suffix from a caller-supplied GUID lets the caller know in advance
            // which temp table name this builder will produce.
            _randomNumber = temporaryTableID.ToString()
                .Replace("}", string.Empty)
                .Replace("{", string.Empty)
                .Replace("-", string.Empty)
                .Substring(0, 10);
        }

        /// <summary>
        /// Generates the create temp table statement.  
        /// </summary>
        /// <example>
        /// If the destination is [dbo].[Factors] the temp table ordinarily will be:
        ///  
        ///  #temp_Factors__9727a09322
        ///  
        ///  Unless CustomTempTableName is set.  In which case that name, prefixed with #, is used.
        ///  
        /// </example>
        public override string GenerateCreateStatement(string destinationTableName, List<ColumnMapping> columnMappings)
        {
            // The temp name is built from the raw destination name, while the column lookup gets
            // the name after DbFunctions.FixTableName.
            return string.Format(
                CultureInfo.InvariantCulture,
                "create table [{0}] ({1})",
                    GetTempTableName(destinationTableName),
                BuildColumnDefinitions(
                    DbFunctions.FixTableName(destinationTableName),
                    columnMappings
                )
            );
        }

        public override string GetTempTableName(string destinationTableName)
        {
            // The property itself is rewritten with a "#" prefix, so later reads of
            // CustomTempTableName also see the prefixed value; "#" makes SQL Server treat the
            // table as a local temporary table.
            if (!string.IsNullOrEmpty(CustomTempTableName))
            {
                if (!CustomTempTableName.StartsWith("#", StringComparison.OrdinalIgnoreCase))
                {
                    CustomTempTableName = "#" + CustomTempTableName;
                }
            }

            if (string.IsNullOrEmpty(CustomTempTableName))
            {
                // Spaces and dots in the unqualified table name become underscores; for example
                // "Order Lines" gives "#temp_Order_Lines__9727a09322".
                return string.Format(
                    CultureInfo.InvariantCulture,
                    "#temp_{0}__{1}",
                    DbFunctions.GetTableWithoutSchema(destinationTableName).Replace(" ", "_").Replace(".", "_"),
                    _randomNumber
                );
            }
            
            return CustomTempTableName;
        }

        /// <summary>
        /// Returns a comma-and-CRLF separated list of column definitions, with every column
        /// declared nullable, or an empty string when there is no connection.
        /// </summary>
        internal string BuildColumnDefinitions(
            string destinationTableName,
            List<ColumnMapping> columnMappings
            )
        {
            List<string> names = new List<string>();

            var output = new StringBuilder(100);

            // With no connection the result is empty, and GenerateCreateStatement then yields
            // "create table [name] ()".
            if (Connection == null)
            {
                return output.ToString();
            }

            DataTable list;

            try
            {
                // Each row must supply COLUMN_NAME, DATA_TYPE, IS_IDENTITY, COLLATION_NAME and the
                // size columns read by GetTypeSizeSuffix.
                list = TableDefinition.GetTableDefinition(
                    Connection,
                    destinationTableName);

                if (list != null)
                {
                    if (list.Rows.Count > 0)
                    {
                        foreach (DataRow row in list.Rows)
                        {
                            // An identity column is kept only when it appears in the column
                            // mappings; an unmapped identity column is left out of the temp table.
                            if (Convert.ToBoolean(row["IS_IDENTITY"]))
                            {
                                if (IsColumnMapped(row["COLUMN_NAME"].ToString(), columnMappings) == false)
                                {
                                    continue;
                                }
                            }

                            // The separator is written before every definition except the first,
                            // so the list has no trailing comma.
                            if (output.Length > 0)
                            {
                                output.Append(",\r\n");
                            }

                            // Collected names let the lookup-column pass below skip columns the
                            // table already defines.
                            names.Add(row["COLUMN_NAME"].ToString());
                            // A row for nvarchar with length 50 and collation Latin1_General_CI_AS
                            // gives "[Name] nvarchar (50) COLLATE Latin1_General_CI_AS null "
                            // (with a trailing space); types without a suffix or collation leave
                            // double spaces.
                            output.AppendFormat(
                                CultureInfo.InvariantCulture,
                                "[{0}] {1} {2} {3} {4} {5}",
                                row["COLUMN_NAME"],
                                row["DATA_TYPE"],
                                GetTypeSizeSuffix(row),
                                GetCollatedTypeName(row),
                                "null",
                                string.Empty
                            );
                        }
                    }
                    else
                    {
                        // A definition with no rows counts as failure, so a missing destination
                        // table never yields an empty column list here.
                        throw new Exception("Could not retrieve a datatable with the rows for the temporary destination table.");
                    }
                }
                else
                {
                    throw new Exception("Could not retrieve a datatable with the rows for the temporary destination table.");
                }

            }
            catch (Exception ex)
            {
                // Every failure in the block, including the two exceptions thrown above, is
                // rethrown as a new exception whose text carries only the original message.
                throw new Exception(string.Format(
                        CultureInfo.InvariantCulture,
                        "An error occurred while trying to retrieve the table columns for the temporary destination table: {0}",
                        ex.Message
                        )
                );
            }

            // Lookup columns are appended only when no existing column matches them by name,
            // ignoring case, and they get no collation.
            if (LookupColumns != null)
            {
                foreach (var c in LookupColumns.Where(column => names
                                                                    .Any(n => n.Equals(column.Name,
                                                                                       StringComparison.OrdinalIgnoreCase)) == false))
                {
                    if (output.Length > 0)
                    {
                        output.Append(",\r\n");
                    }

                    output.AppendFormat(
                        "[{0}] {1} null", c.Name, GetCsColumnType(c));
                }
            }

            return output.ToString();
        }

        internal string GetTypeSizeSuffix(DataRow row)
        {
            // Upper-casing lets lowercase type names from the metadata match the cases below.
            string type = row["DATA_TYPE"].ToString().ToUpper(CultureInfo.InvariantCulture);

            switch (type)
            {
                case "VARBINARY":
                case "VARCHAR":
                case "NVARCHAR":
                case "CHAR":
                case "NCHAR":
                case "BINARY":
                    // A positive length is used as is, while zero or a negative value such as -1
                    // becomes MAX; 50 gives "(50)", -1 gives "(MAX)".
                    if (!Convert.IsDBNull(row["CHARACTER_MAXIMUM_LENGTH"]))
                    {
                        return string.Format(
                            CultureInfo.InvariantCulture,
                            "({0})",
                                Convert.ToInt32(row["CHARACTER_MAXIMUM_LENGTH"]) > 0 ? row["CHARACTER_MAXIMUM_LENGTH"] : "MAX");
                    }

                    break;
                case "NUMERIC":
                case "DECIMAL":
                    if (!Convert.IsDBNull(row["NUMERIC_PRECISION"]))
                    {
                        // Precision 18 and scale 2 give "(18,2)".
                        return string.Format(
                            CultureInfo.InvariantCulture,
                            "({0})",
                            row["NUMERIC_PRECISION"] + "," + row["NUMERIC_SCALE"]
                        );
                    }

                    break;
                case "TIME":
                case "DATETIMEOFFSET":
                case "DATETIME2":
                    // A DATETIME_PRECISION of 7 gives "(7)".
                    if (!Convert.IsDBNull(row["DATETIME_PRECISION"]))
                    {
                        return string.Format(
                                CultureInfo.InvariantCulture,
                                "({0})",
                                row["DATETIME_PRECISION"]);
                    }

                    break;
            }

            // Other types, and sized types whose metadata value is DBNull, get no suffix and keep
            // the server's default size.
            return string.Empty;
        }

        private static string GetCollatedTypeName(DataRow row)
        {
            // Columns without a collation in the metadata, such as numeric columns, get no COLLATE
            // clause.
            if(Convert.IsDBNull(row["COLLATION_NAME"]))
            {
                return string.Empty;
            }

            return string.Format(
                CultureInfo.InvariantCulture, "COLLATE {0}", row["COLLATION_NAME"]
            );
        }

        /// <summary>
        /// Maps an SSIS pipeline data type to a SQL Server column type, taking sizes from the
        /// column's Length, Precision and Scale.
        /// </summary>
        private static string GetCsColumnType(InputColumnInfo column)
        {
            string output;

            switch (column.DataType)
            {
                case Wrapper.DataType.DT_BOOL:
                    output = "bit";
                    break;
                case Wrapper.DataType.DT_BYTES:
                    // Length 16 gives "varbinary(16)".
                    output = "varbinary(" + column.Length + ")";
                    break;
                case Wrapper.DataType.DT_CY:
                    output = "money";
                    break;
                case Wrapper.DataType.DT_DATE:
                    output = "datetime";
                    break;
                case Wrapper.DataType.DT_DBDATE:
                    output = "date";
                    break;
                case Wrapper.DataType.DT_DBTIME:
                    output = "time";
                    break;
                case Wrapper.DataType.DT_DBTIME2:
                    output = "time";
                    break;
                case Wrapper.DataType.DT_DBTIMESTAMP:
                    output = "datetime";
                    break;
                case Wrapper.DataType.DT_DBTIMESTAMP2:
                    output = "datetime2";
                    break;
                case Wrapper.DataType.DT_DECIMAL:
                    // Precision 18 and scale 4 give "numeric(18,4)".
                    output = "numeric(" + column.Precision + "," + column.Scale + ")";
                    break;
                case Wrapper.DataType.DT_DBTIMESTAMPOFFSET:
                    output = "datetimeoffset";
                    break;
                case Wrapper.DataType.DT_GUID:
                    output = "uniqueidentifier";
                    break;
                case Wrapper.DataType.DT_I2:
                    output = "smallint";
                    break;
                // A signed one-byte integer is stored as smallint because SQL Server's tinyint
                // only holds 0 to 255.
                case Wrapper.DataType.DT_I1:
                    output = "smallint";
                    break;
                case Wrapper.DataType.DT_I4:
                    output = "int";
                    break;
                case Wrapper.DataType.DT_I8:
                    output = "bigint";
                    break;
                case Wrapper.DataType.DT_IMAGE:
                    output = "image";
                    break;
                case Wrapper.DataType.DT_NTEXT:
                    output = "ntext";
                    break;
                case Wrapper.DataType.DT_NUMERIC:
                    output = "numeric(" + column.Precision + "," + column.Scale + ")";
                    break;
                case Wrapper.DataType.DT_R4:
                    output = "real";
                    break;
                case Wrapper.DataType.DT_R8:
                    output = "float";
                    break;
                case Wrapper.DataType.DT_WSTR:
                    output = "nvarchar(" + column.Length + ")";
                    break;
                case Wrapper.DataType.DT_TEXT:
                    output = "ntext";
                    break;
                case Wrapper.DataType.DT_UI1:
                    output = "tinyint";
                    break;
                // Unsigned types move to the next wider signed type where one exists; DT_UI2
                // becomes int and DT_UI4 becomes bigint.
                case Wrapper.DataType.DT_UI2:
                    output = "int";
                    break;
                case Wrapper.DataType.DT_UI4:
                    output = "bigint";
                    break;
                case Wrapper.DataType.DT_UI8:
                    output = "bigint";
                    break;
                case Wrapper.DataType.DT_STR:
                    // Non-Unicode strings are also created as nvarchar, so Length 30 gives
                    // "nvarchar(30)".
                    output = "nvarchar(" + column.Length + ")";
                    break;
                default:
                    // An unlisted type yields an empty type name, giving a definition such as
                    // "[Col]  null".
                    output = string.Empty;
                    break;
            }

            return output;
        }
    }
}
