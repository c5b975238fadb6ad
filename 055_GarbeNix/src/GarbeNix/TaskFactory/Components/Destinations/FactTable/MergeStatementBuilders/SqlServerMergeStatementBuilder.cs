/*
 * Builds one SQL Server MERGE batch that loads rows from a staging table into a fact table,
 * followed by a query that reports how many rows each action touched. BuildStatement checks its
 * arguments, then assembles three parts and drops them into one format string: the USING source
 * and ON condition (BuildSourceQuery, which reads the destination's column metadata through
 * Connection and joins on key mappings via BuildNullSafeComparison), the WHEN MATCHED update
 * clause and the WHEN NOT MATCHED insert clause. The mappings drive every part: key flags pick
 * join columns, identity flags keep columns out of updates, and aliases rename source columns.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Text;

    public class SqlServerMergeStatementBuilder : IFactTableMergeStatementBuilder
    {
        public SqlServerMergeStatementBuilder(IDbConnection connection)
        {
            this.Connection = connection;
        }
        /// <summary>
        /// Passed to the table definition lookup in BuildSourceQuery, so it must be set before
        /// BuildStatement is called.
        /// </summary>
        public IDbConnection Connection { get; set; }

        /// <summary>
        /// Returns the batch text only and executes nothing. Empty table names, null mappings or
        /// definition, or both flags false all throw, so at least one action is always requested,
        /// though its clause can still come back empty when no column qualifies.
        /// </summary>
        public string BuildStatement(string destinationTable, string tempTable, List<FactTableMapping> mappings, ITableDefintion tableDefinition, bool executeInserts, bool executeUpdates)
        {
            if (string.IsNullOrEmpty(destinationTable))
            {
                throw new ArgumentNullException("destinationTable");
            }
            if (string.IsNullOrEmpty(tempTable))
            {
                throw new ArgumentNullException("tempTable");
            }
            if (mappings == null)
            {
                throw new ArgumentNullException("mappings");
            }
            if (tableDefinition == null)
            {
                throw new ArgumentNullException("tableDefinition");
            }

            if (!executeInserts && !executeUpdates)
            {
                throw new ArgumentException("Both executeInserts and executeUpdates cannot be false");
            }


            string innerJoin = this.BuildSourceQuery(destinationTable, tempTable, mappings, tableDefinition, executeInserts, executeUpdates);

            // {0} is the target table, {1} the USING and ON text, {2} the update clause and {3}
            // the insert clause. OUTPUT writes each affected row's $action (INSERT or UPDATE) into
            // the table variable, and the final select returns one row per action with its count,
            // so the caller gets change counts as a result set.
            const string stringFormat = "declare @SummaryOfChanges Table(Change varchar(20)); merge {0} as target \r\n{1}\r\n {2}\r\n {3} output $action into @SummaryOfChanges; select change, count(*) counts from @SummaryOfChanges group by change";

            string updateStatement;
            // An empty string leaves the placeholder blank, so the merge has no WHEN MATCHED
            // clause and existing rows stay as they are.
            if (executeUpdates == false)
            {

                updateStatement = string.Empty;
            }
            else
            {
                updateStatement = BuildUpdateClause(mappings);
            }

            string insertStatement;
            if (executeInserts == false)
            {


                insertStatement = string.Empty;
            }
            else
            {
                // Passing false means identity columns are copied straight from the source value
                // here, never filled from IDENT_CURRENT.
                insertStatement = BuildInsertClause(destinationTable, mappings, false);
            }


            return string.Format(System.Globalization.CultureInfo.InvariantCulture, stringFormat, destinationTable, innerJoin, updateStatement, insertStatement);
        }



        /// <summary>
        /// Builds the insert statement.
        /// </summary>
        /// <param name="destinationTable">The destination table.</param>
        /// <param name="mappings">The mappings.</param>
        /// <param name="assumeIdentityOnOptimizedInserts">if set to <c>true</c> [assume identity on optimized inserts].</param>
        /// <returns>String</returns>
        internal string BuildInsertClause(string destinationTable, IList<FactTableMapping> mappings, bool assumeIdentityOnOptimizedInserts)
        {
            StringBuilder insertStatement = new StringBuilder(100);
            StringBuilder selectStatement = new StringBuilder(100);

            // Column and value lists grow together, so the nth column always lines up with the nth
            // value, and one length check on insertStatement decides the comma for both.
            foreach (FactTableMapping mapping in mappings)
            {
                if (insertStatement.Length > 0)
                {
                    insertStatement.Append(",");

                    selectStatement.Append(",");
                }

                if (mapping.IsIdentity && assumeIdentityOnOptimizedInserts)
                {
                    // For an identity column whose source value is null, this uses the table's
                    // current identity plus its increment, which is the value the next generated
                    // identity would take.
                    selectStatement.AppendFormat("isnull(source.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}'))", mapping.DestinationColumn, destinationTable);
                }
                else
                {
                    // The alias wins over the destination name because BuildSourceQuery renames
                    // source columns to their aliases.
                    selectStatement.AppendFormat("source.[{0}]", string.IsNullOrEmpty(mapping.AliasedSourceName) ? mapping.DestinationColumn : mapping.AliasedSourceName);
                }

                insertStatement.AppendFormat("[{0}]", mapping.DestinationColumn);
            }

            // With no mappings, no insert clause is produced at all, rather than an insert with
            // empty lists.
            if (insertStatement.Length <= 0)
            {
                return string.Empty;
            }

            string additionalFilters = string.Empty;

            string insertStatementString = string.Format(
                System.Globalization.CultureInfo.InvariantCulture,
                "insert ({0}) values ({1})",
                insertStatement,
                selectStatement);

            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "WHEN NOT MATCHED {0} THEN {1}", additionalFilters, insertStatementString);


        }

        /// <summary>
        /// Builds the on statement.
        /// </summary>
        /// <param name="mappings">The mappings.</param>
        /// <param name="tableDefinition">The table definition.</param>
        /// <returns>String</returns>
        internal string BuildKeyJoinCondition(IEnumerable<FactTableMapping> mappings, DataTable tableDefinition)
        {
            // Only key mappings take part. With none, an empty string comes back, which
            // BuildSourceQuery replaces with 1=0 only for insert-only merges.
            IEnumerable<FactTableMapping> filteredMappings = mappings.Where(m => m.IsKey);

            string joinCondition = string.Empty;

            foreach (FactTableMapping keyMapping in filteredMappings)
            {
                if (joinCondition.Length > 0)
                {
                    joinCondition += " and ";
                }

                // Keys are joined with and, e.g. Id and a nullable text Region give "source.[Id] =
                // target.[Id] and isnull(source.[Region], '') = isnull(target.[Region], '')".
                string comparison = this.BuildNullSafeComparison(keyMapping.DestinationColumn, tableDefinition, keyMapping.AliasedSourceName);

                joinCondition += comparison;
            }

            return joinCondition;
        }

        /// <summary>
        /// Builds the update statement.
        /// </summary>
        /// <param name="mappings">The mappings.</param>
        /// <returns>String</returns>
        internal string BuildUpdateClause(IList<FactTableMapping> mappings)
        {
            StringBuilder updateStatement = new StringBuilder(100);
            List<string> keyColumns = new List<string>();

            const string whenMatchedFormat = "WHEN MATCHED {0} THEN {1}";
            const string updateSetFormat = "update set {0} ";
            // Mappings whose destination is the literal <ignore> are left out of the update set.
            foreach (FactTableMapping mapping in mappings.Where(m => m.DestinationColumn != "<ignore>"))
            {
                // Key columns form the match condition, so they are never reassigned. Identity
                // columns are skipped as well, since SQL Server does not allow updating an
                // identity column.
                if (mapping.IsKey)
                {
                    keyColumns.Add(mapping.DestinationColumn);
                }
                else
                {
                    if (!mapping.IsIdentity)
                    {
                        if (updateStatement.Length > 0)
                        {

                            updateStatement.Append(",");

                        }


                        updateStatement.AppendFormat(
                            "target.[{0}] = source.[{1}]",
                            mapping.DestinationColumn,
                            string.IsNullOrEmpty(mapping.AliasedSourceName) ? mapping.DestinationColumn : mapping.AliasedSourceName);
                    }
                }
            }

            // If every remaining mapping is a key or identity column there is nothing to set, and
            // the empty result drops the WHEN MATCHED clause.
            if (updateStatement.Length <= 0)
            {
                return string.Empty;
            }

            string updateStatementString = string.Format(System.Globalization.CultureInfo.InvariantCulture, updateSetFormat, updateStatement);

            string additionalFilters = string.Empty;

            // Example: a key Id and a column Amount aliased Amt give "WHEN MATCHED  THEN update
            // set target.[Amount] = source.[Amt] ".
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, whenMatchedFormat, additionalFilters, updateStatementString );


        }

        /// <summary>
        /// Builds the source query and the join condition of the merge.
        /// </summary>
        /// <param name="destinationTable">The destination table.</param>
        /// <param name="tempTable">The temp table.</param>
        /// <param name="mappings">The mappings.</param>
        /// <param name="tableDefinition">The table definition.</param>
        /// <param name="executeInserts">if set to <c>true</c> [execute inserts].</param>
        /// <param name="executeUpdates">if set to <c>true</c> [execute updates].</param>
        /// <returns>
        /// String
        /// </returns>
        internal string BuildSourceQuery(string destinationTable, string tempTable, List<FactTableMapping> mappings, ITableDefintion tableDefinition, bool executeInserts, bool executeUpdates)
        {
            StringBuilder headers = new StringBuilder(1000);
            StringBuilder values = new StringBuilder(1000);
            // The column metadata is read through Connection and is used only to decide how each
            // key comparison treats nulls.
            DataTable tableDefinitionTable = tableDefinition.GetTableDefinition(this.Connection, destinationTable);

            // headers reads each temp table column by its destination name, and values is the
            // column alias list that renames them, so later clauses refer to source.[alias]
            // wherever an alias exists.
            foreach (FactTableMapping mapping in mappings)
            {
                if (headers.Length > 0)
                {
                    headers.Append(",");
                }
                if (values.Length > 0)
                {
                    values.Append(",");
                }

                headers.AppendFormat("a.[{0}]", mapping.DestinationColumn);
                values.AppendFormat("[{0}]", !string.IsNullOrEmpty(mapping.AliasedSourceName) ? mapping.AliasedSourceName : mapping.DestinationColumn);
            }

            if (executeUpdates == true)
            {
                string onString = this.BuildKeyJoinCondition(mappings, tableDefinitionTable);


                // For mappings Id (key) and Amount (alias Amt) and temp table #t, this yields
                // "using (SELECT a.[Id],a.[Amount] from #t a) as source ([Id],[Amt]) on
                // (source.[Id] = target.[Id])", with line breaks around the alias list.
                return string.Format(System.Globalization.CultureInfo.InvariantCulture, "using (SELECT {0} from {2} a) as source \r\n ({1})\r\n on ({3})", headers, values, tempTable, onString);

            }
            else
            {
                string onString = this.BuildKeyJoinCondition(mappings, tableDefinitionTable);
                if (String.IsNullOrEmpty(onString))
                {
                    // In an insert-only merge with no key columns, a condition that is never true
                    // leaves every source row unmatched, so all of them are inserted.
                    onString = "1=0";
                }
                return string.Format(System.Globalization.CultureInfo.InvariantCulture, "using (SELECT {0} from {2} a) as source \r\n ({1})\r\n on ({3})", headers, values, tempTable, onString);
            }
        }

        /// <summary>
        /// Asks each lookup in list order for the column with the given id and stops at the first
        /// non-null result. It returns null when nothing matches or the list is empty.
        /// </summary>
        internal DimensionColumn FindDimensionColumn(List<DimensionLookup> lookups, string selectedValue)
        {
            return lookups.Select(s => s.FindColumnById(selectedValue)).FirstOrDefault(c => c != null);
        }

        internal string BuildNullSafeComparison(string column, DataTable tableDefinition, string compareToValue = "")
        {
            string retval = string.Empty;

            string compareColumnValue = string.IsNullOrEmpty(compareToValue) ? column : compareToValue;

            // Doubling single quotes keeps a column name containing an apostrophe from breaking
            // the DataTable.Select filter. A null definition skips the lookup and falls through to
            // plain equality.
            DataRow[] rows = tableDefinition?.Select("COLUMN_NAME = '" + column.Replace("'", "''") + "'");
            if (rows != null && rows.Length > 0)
            {
                DataRow row = rows[0];

                // Only nullable columns are wrapped. In SQL, NULL = NULL is not true, so two null
                // keys would never match unless both sides are replaced with the same value first.
                if (Convert.ToBoolean(row["IS_NULLABLE"]))
                {
                    if (IsNumericDataType(row["DATA_TYPE"].ToString()))
                    {
                        // As a result, a null and a real 0 compare equal here. For example, a
                        // nullable Qty key gives "isnull(source.[Qty], 0) = isnull(target.[Qty],
                        // 0)".
                        retval = string.Format(System.Globalization.CultureInfo.InvariantCulture, "isnull(source.[{0}], 0) = isnull(target.[{1}], 0)", compareColumnValue, column);

                    }
                    else
                    {
                        if (IsGuidDataType(row["DATA_TYPE"].ToString()))
                        {
                            retval = string.Format(System.Globalization.CultureInfo.InvariantCulture, "isnull(source.[{0}], '{1}') = isnull(target.[{2}], '{1}')", compareColumnValue, Guid.Empty, column);
                        }
                        else
                        {
                            // Binary types get a plain comparison even when nullable, so two null
                            // binary keys do not match.
                            if (IsBinaryDataType(row["DATA_TYPE"].ToString()))
                            {
                                retval = string.Format(System.Globalization.CultureInfo.InvariantCulture, "source.[{0}] = target.[{1}]", compareColumnValue, column);

                            }
                            else
                            {
                                // Any other nullable type falls back to an empty string literal on
                                // both sides.
                                retval = string.Format(System.Globalization.CultureInfo.InvariantCulture, "isnull(source.[{0}], '') = isnull(target.[{1}], '')", compareColumnValue, column);

                            }
                        }
                    }
                }
            }

            //if the result is blank, assume non-nullable column
            if (retval.Length == 0)
            {
                // This is reached for non-nullable columns, for columns missing from the
                // definition, and when the definition is null.
                retval = string.Format(System.Globalization.CultureInfo.InvariantCulture, "source.[{0}] = target.[{1}]", compareColumnValue, column);
            }

            return retval;
        }

        private static bool IsBinaryDataType(string dataTypeString)
        {
            // The comparison uses upper case under the invariant culture, so "varbinary" and
            // "VarBinary" both match.
            switch (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture))
            {
                case "IMAGE":
                case "BINARY":
                case "VARBINARY":
                    return true;
                default:
                    return false;
            }
        }

        private static bool IsGuidDataType(string dataTypeString)
        {
            // Accepts both GUID and the SQL Server type name UNIQUEIDENTIFIER, in any letter case.
            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "GUID" || dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "UNIQUEIDENTIFIER")
            {
                return true;
            }
            return false;
        }


        /// <summary>
        /// Returns true for eleven numeric type names, compared case-insensitively. Any other name,
        /// such as DATETIME, returns false and is handled by the later checks in
        /// BuildNullSafeComparison.
        /// </summary>
        private static bool IsNumericDataType(string dataTypeString)
        {

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "BIGINT")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "NUMERIC")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "SMALLINT")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "BIT")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "DECIMAL")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "SMALLMONEY")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "INT")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "TINYINT")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "MONEY")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "FLOAT")
            {
                return true;
            }

            if (dataTypeString.ToUpper(System.Globalization.CultureInfo.InvariantCulture) == "REAL")
            {
                return true;
            }

            return false;
        }
    }
}
