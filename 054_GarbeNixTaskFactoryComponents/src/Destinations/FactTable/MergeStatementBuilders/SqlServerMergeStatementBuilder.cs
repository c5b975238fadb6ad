/*
 * Generates one T-SQL batch that merges a temp table into a destination fact table and reports
 * what changed. BuildStatement checks its arguments and then assembles a MERGE from parts. The
 * USING part selects every mapped column from the temp table and renames it to its alias. An
 * optional WHEN MATCHED update sets non-key, non-identity columns, and an optional WHEN NOT
 * MATCHED insert covers all mapped columns. The ON condition ANDs the key columns and wraps
 * nullable keys in isnull with a per-type sentinel. Nullability and type come from a table
 * definition read through Connection. The batch's OUTPUT captures each action, and a final select
 * returns one row per action with its count.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Text.RegularExpressions;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.MergeStatementBuilders
{
    public class SqlServerMergeStatementBuilder : IFactTableMergeStatementBuilder
    {
        /// <summary>
        /// Used only to read the destination's table definition in CreateMergeUsingStatement.
        /// </summary>
        public IDbConnection Connection { get; set; }

        public SqlServerMergeStatementBuilder(IDbConnection connection)
        {
            Connection = connection;
        }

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

            // With both false the MERGE would have no WHEN clause, so this is rejected up front.
            if (!executeInserts && !executeUpdates)
            {
                throw new ArgumentException("Both executeInserts and executeUpdates cannot be false");
            }
            string usingStatement = CreateMergeUsingStatement(destinationTable, tempTable, mappings, tableDefinition, executeInserts, executeUpdates);
            // The $action values are collected in a table variable, so the batch's last result set
            // holds one row per action kind (such as INSERT or UPDATE) with its row count.
            return string.Format("declare @SummaryOfChanges Table(Change varchar(20)); merge {0} as target \r\n{1}\r\n {2}\r\n {3} output $action into @SummaryOfChanges; select change, count(*) counts from @SummaryOfChanges group by change",
                destinationTable,   //0
                usingStatement,     //1
                executeUpdates ? CreateMergeUpdateStatement(mappings) : string.Empty, //2
                executeInserts ? CreateMergeInsertStatement(destinationTable, mappings, false) : string.Empty); //3
        }

        /// <summary>
        /// The temp table holds columns under their destination names, so the select reads
        /// a.[DestinationColumn]. The column list after "as source" renames them to the alias when
        /// one is set, which is why the update, insert and key clauses refer to source.[alias].
        /// Example: Amount aliased SrcAmount gives "SELECT a.[Amount] from T a) as source
        /// ([SrcAmount])".
        /// </summary>
        internal string CreateMergeUsingStatement(string destinationTable, string tempTable, List<FactTableMapping> mappings, ITableDefintion tableDefinition, bool executeInserts, bool executeUpdates)
        {
            var selectList = new StringBuilder(1000);
            var selectAsList = new StringBuilder(1000);

            // Read once per statement and passed to every GetKeyStatement call.
            DataTable tableDef = tableDefinition.GetTableDefinition(Connection, destinationTable);
            foreach (var map in mappings)
            {
                if (selectList.Length > 0)
                {
                    selectList.Append(",");
                }

                if (selectAsList.Length > 0)
                {
                    selectAsList.Append(",");
                }

                selectList.AppendFormat("a.[{0}]", map.DestinationColumn);
                selectAsList.AppendFormat("[{0}]", string.IsNullOrEmpty(map.AliasedSourceName) ? map.DestinationColumn : map.AliasedSourceName);
            }

            // Both branches build the same USING text and differ only in the fallback condition
            // used when there are no key columns.
            if (executeUpdates)
            {
                string joinStatement = CreateMergeJoinStatement(mappings, tableDef);

                return string.Format("using (SELECT {0} from {2} a) as source \r\n ({1})\r\n on ({3})",
                    selectList.ToString(),
                    selectAsList.ToString(),
                    tempTable,
                    joinStatement);
            }
            else
            {
                //join on 1=0 when there are no keys so that nothing is matched to a row in destination table
                string joinStatement = CreateMergeJoinStatement(mappings, tableDef);
                if (string.IsNullOrEmpty(joinStatement))
                {
                    joinStatement = "1=0";
                }

                return string.Format("using (SELECT {0} from {2} a) as source \r\n ({1})\r\n on ({3})",
                    selectList.ToString(),
                    selectAsList.ToString(),
                    tempTable,
                    joinStatement);
            }
        }

        /// <summary>
        /// Inserts every mapping, keys included, taking values from the source alias names.
        /// BuildStatement passes false for enableIdentityInsert. When true, a null source identity
        /// falls back to IDENT_CURRENT + IDENT_INCR, e.g. current 100 with increment 1 gives 101.
        /// Returns empty when there are no mappings.
        /// </summary>
        internal string CreateMergeInsertStatement(string destinationName, IList<FactTableMapping> columnMappings, bool enableIdentityInsert)
        {
            var columnNames = new StringBuilder(100);
            var columnValues = new StringBuilder(100);
            foreach (var map in columnMappings)
            {
                if (columnNames.Length > 0)
                {
                    columnNames.Append(",");
                    columnValues.Append(",");
                }

                if (map.IsIdentity && enableIdentityInsert)
                {
                    columnValues.AppendFormat("isnull(source.[{0}], IDENT_CURRENT('{1}') + IDENT_INCR('{1}'))", map.DestinationColumn, destinationName);
                }
                else
                {
                    columnValues.AppendFormat("source.[{0}]", string.IsNullOrEmpty(map.AliasedSourceName) ? map.DestinationColumn : map.AliasedSourceName);
                }

                columnNames.AppendFormat("[{0}]", map.DestinationColumn);
            }

            if (columnNames.Length > 0)
            {
                var notMatchStatement = string.Empty;
                if (notMatchStatement.Length > 0)
                {
                    notMatchStatement = " and " + notMatchStatement;
                }

                var values = string.Empty;
                values = string.Format("insert ({0}) values ({1})", columnNames.ToString(), columnValues.ToString());
                return string.Format("WHEN NOT MATCHED {0} THEN {1}", notMatchStatement, values);
            }

            return string.Empty;
        }

        /// <summary>
        /// Walks the lookups in list order and returns the first non-null FindColumnById result.
        /// Select is lazy, so later lookups are not searched after a hit; null means no lookup has
        /// the id.
        /// </summary>
        internal DimensionColumn FindLookupColumnById(List<DimensionLookup> lookups, string id)
        {
            return
                lookups.Select(lookup => lookup.FindColumnById(id))
                    .FirstOrDefault(result => result != null);
        }

        /// <summary>
        /// Keys form the match condition, so they are not updated. Identity columns are skipped
        /// because SQL Server does not allow updating them. Example: key Id plus Amount aliased
        /// SrcAmount gives "WHEN MATCHED  THEN update set target.[Amount] = source.[SrcAmount] ".
        /// If only keys or identity columns remain, it returns empty and no WHEN MATCHED clause is
        /// emitted.
        /// </summary>
        internal string CreateMergeUpdateStatement(IList<FactTableMapping> columnMappings)
        {
            var updateStatement = new StringBuilder(100);
            var keyColumns = new List<string>();
            var statement = "WHEN MATCHED {0} THEN {1}";
            var updateFormat = "update set {0} ";

            // Mappings whose destination is the literal "<ignore>" are left out of the update.
            foreach (var map in columnMappings.Where(mapping => mapping.DestinationColumn != "<ignore>"))
            {
                if (map.IsKey)
                {
                    keyColumns.Add(map.DestinationColumn);
                }
                else if (!map.IsIdentity)
                {
                    if (updateStatement.Length > 0)
                    {
                        updateStatement.Append(",");
                    }

                    updateStatement.AppendFormat("target.[{0}] = source.[{1}]",
                        map.DestinationColumn,
                        string.IsNullOrEmpty(map.AliasedSourceName) ? map.DestinationColumn : map.AliasedSourceName);
                }
            }

            if (updateStatement.Length > 0)
            {
                var updateSql = string.Format(updateFormat, updateStatement.ToString());
                var extraKeys = string.Empty;
                if (extraKeys.Length > 0)
                {
                    extraKeys = " and " + extraKeys;
                }

                return string.Format(statement, extraKeys, updateSql);
            }

            return string.Empty;
        }

        /// <summary>
        /// ANDs one condition per key mapping in list order; returns empty when no mapping is a
        /// key.
        /// </summary>
        internal string CreateMergeJoinStatement(IEnumerable<FactTableMapping> columnMappings, DataTable tableDefinition)
        {
            var keys = columnMappings.Where(x => x.IsKey);

            var result = string.Empty;
            //build composite key join based upon the keys
            foreach (var map in keys)
            {
                if (result.Length > 0)
                {
                    result += " and ";
                }

                string keyJoin = GetKeyStatement(map.DestinationColumn, tableDefinition, map.AliasedSourceName);
                result += keyJoin;
            }

            return result;
        }

        /// <summary>
        /// In SQL, NULL = NULL is not true, so a nullable key is wrapped in isnull on both sides
        /// with a type-based sentinel and null keys can still match. Example: nullable int
        /// CustomerKey aliased CustKey gives "isnull(source.[CustKey], 0) =
        /// isnull(target.[CustomerKey], 0)". Plain equality is used for binary types, non-nullable
        /// columns, columns missing from the definition, or a null definition.
        /// </summary>
        internal string GetKeyStatement(string key, DataTable tableDefinition, string alias = "")
        {
            string keyStatement = string.Empty;
            string sourceKey = string.IsNullOrEmpty(alias) ? key : alias;
            if (tableDefinition != null)
            {
                // Quotes in the key are doubled because DataTable.Select parses the filter as an
                // expression string.
                var defRows = tableDefinition.Select("COLUMN_NAME = '" + key.Replace("'", "''") + "'");
                if (defRows != null && defRows.Length > 0)
                {
                    var cols = defRows[0];
                    if (Convert.ToBoolean(cols["IS_NULLABLE"])) //IsNullable is true
                    {
                        if (IsColumnNumeric(cols["DATA_TYPE"].ToString()))
                        {
                            keyStatement = string.Format("isnull(source.[{0}], 0) = isnull(target.[{1}], 0)", sourceKey, key);
                        }
                        else if (IsColumnGuid(cols["DATA_TYPE"].ToString()))
                        {
                            keyStatement = string.Format("isnull(source.[{0}], '{1}') = isnull(target.[{2}], '{1}')", sourceKey, Guid.Empty.ToString(), key);
                        }
                        else if (IsColumnBinary(cols["DATA_TYPE"].ToString()))
                        {
                            keyStatement = string.Format("source.[{0}] = target.[{1}]", sourceKey, key);
                        }
                        else
                        {
                            keyStatement = string.Format("isnull(source.[{0}], '') = isnull(target.[{1}], '')", sourceKey, key);
                        }
                    }
                }
            }
            if (keyStatement.Length == 0)
            {
                keyStatement = string.Format("source.[{0}] = target.[{1}]", sourceKey, key);
            }

            return keyStatement;
        }

        /// <summary>
        /// Matching is case-insensitive via ToUpper; BIT counts as numeric, so nullable bit keys
        /// also use the 0 sentinel.
        /// </summary>
        private static bool IsColumnNumeric(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "DECIMAL":
                case "INT":
                case "BIGINT":
                case "FLOAT":
                case "MONEY":
                case "REAL":
                case "NUMERIC":
                case "SMALLINT":
                case "SMALLMONEY":
                case "TINYINT":
                case "BIT":
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Binary types keep plain equality in GetKeyStatement even when nullable.
        /// </summary>
        private static bool IsColumnBinary(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "IMAGE":
                case "BINARY":
                case "VARBINARY":
                    return true;
                default:
                    return false;
            }
        }

        private static bool IsColumnDate(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "DATE":
                case "DATETIME":
                case "DATETIME2":
                case "SMALLDATETIME":
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Both spellings are accepted, and such keys are compared as Guid.Empty text when null.
        /// </summary>
        private static bool IsColumnGuid(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "GUID":
                case "UNIQUEIDENTIFIER":
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Only the first [x].[y] match is rewritten to a.[y]. Afterwards every single quote in the
        /// whole string is removed, not just those around the reference.
        /// </summary>
        private string ReplaceCriteriaWithColumns(string lookupCriteria)
        {
            //this will grab the table name if there and replace with the outer sourcetable
            Regex emailRegEx = new Regex("\\[([a-zA-Z0-9\\-_\\s\\.\\$]+)\\].\\[([a-zA-Z0-9\\-_\\s\\.\\$]+)\\]", RegexOptions.IgnoreCase);
            MatchCollection colMatches = emailRegEx.Matches(lookupCriteria);
            if (colMatches.Count > 0)
            {
                var col = colMatches[0];
                var colName = col.Groups[2].Value;
                lookupCriteria = lookupCriteria.Replace(col.Value, string.Format("a.[{0}]", colName));
            }
            return lookupCriteria.Replace("'", string.Empty);
        }
    }
}
