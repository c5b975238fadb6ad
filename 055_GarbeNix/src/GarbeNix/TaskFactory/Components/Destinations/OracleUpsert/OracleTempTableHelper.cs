/*
 * Stages rows for an Oracle upsert. It creates a session-private global temporary table shaped
 * like the destination table, copies the destination's unique constraints and primary key onto it,
 * and builds the delete, update and insert SQL that moves staged rows into the live table.
 * CreateTempTable must run first. It loads the destination's all_tab_columns rows into
 * mDestinationSchemaTable and sets TempTableName, and the key joins, change checks and insert
 * statement rely on both. The delete and update builders recompute the temp table name from the
 * instance GUID and the table name, so they match the created table only when given the same table
 * name. Optional row-flag settings add a flag column to the temp table and filter each statement
 * by its value.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Dts.Runtime;

using GarbeNix.TaskFactory;
using GarbeNix.TaskFactory.Components;
using InputCaching;
using System.Data.Common;

namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    /// <summary>
    /// Holds one temp table per instance. The GUID chosen in the constructor makes every name from
    /// CreateTempTableName, and the index and constraint names, unique to this instance while
    /// staying the same across its calls.
    /// </summary>
    internal class OracleTempTableHelper
    {
        /// <summary>
        /// Connection that every generated command runs on. It has to be the session that created
        /// the temp table, because a global temporary table's rows are visible only to the session
        /// that inserted them.
        /// </summary>
        private DbConnection mConn;
        private ConnectionManager mConnectionManager;
        /// <summary>
        /// Instance GUID in its hyphenated string form; the name builders strip the hyphens to get
        /// 32 hex characters.
        /// </summary>
        private string _tableGuid;


        /// <summary>
        /// Set only after both truncate and drop succeed, so a failed cleanup can be tried again
        /// and a finished one is skipped.
        /// </summary>
        private bool _tempTableDeleted;
        /// <summary>
        /// Destination column metadata from all_tab_columns, filled by GetTableColumnsSql and null
        /// until then. Without it GetKeyStatement falls back to plain equality, while
        /// GetColumnUpdateWhereStatement throws.
        /// </summary>
        private DataTable mDestinationSchemaTable;

        /// <summary>
        /// Empty until CreateTempTable sets it; the insert builder and the index and constraint
        /// builders read it through TempTableName.
        /// </summary>
        private string _tempTableName = string.Empty;

        /// <summary>
        /// Public list of index statements for callers. It holds one "drop index" per unique
        /// constraint copied by CreateTempTableUniqueIndexes, plus the last create statement that
        /// method runs.
        /// </summary>
        public List<string> IndexRebuilds = new List<string>();

        /// <summary>
        /// Stores the connection and manager used to build every command and draws the GUID that
        /// names this instance's temp objects.
        /// </summary>
        public OracleTempTableHelper(DbConnection cn, ConnectionManager connectionManager)
        {
            mConn = cn;
            mConnectionManager = connectionManager;
            Guid guid = Guid.NewGuid();
            _tableGuid = guid.ToString().Replace("}", "").Replace("{", "");
        }

        /// <summary>
        /// Optional callback for progress messages such as the generated scripts; leaving it null
        /// silences them.
        /// </summary>
        public Delegates.ComponentFireInformation FireInformation { get; set; }

        /// <summary>
        /// Forwards a message only when a handler is attached, so the helper also works without a
        /// listener.
        /// </summary>
        private void OnFireInformation(int informationCode, string subComponent, string description)
        {
            if (FireInformation != null)
            {
                FireInformation(informationCode, subComponent, description);
            }
        }

        /// <summary>
        /// Gives the same temp name for the same table name on one instance, which lets the
        /// statement builders recompute it instead of reading TempTableName.
        /// </summary>
        internal string CreateTempTableName(string tableName)
        {
            // Takes at most 14 characters of the table name after its owner part, so
            // "HR.EMPLOYEE_ADDRESSES" contributes "EMPLOYEE_ADDRE".
            string tempTableName = string.Format("tmpups_{0}_{1}", new object[]
            {
                GetTableWithoutSchema(tableName).Length > 14 ? GetTableWithoutSchema(tableName).Substring(0, 14) : GetTableWithoutSchema(tableName),
                _tableGuid.Replace("-", "")
            });
            // Oracle identifiers here are limited to 30 characters. For "SALES.ORDERS",
            // "tmpups_ORDERS_" is 14 characters, and adding the 32 hex characters gives 46, which
            // is cut to 30. That keeps only the first 16 hex characters. Longer table names keep
            // fewer, but the table part is cut to 14 characters so at least 8 remain.
            if (tempTableName.Length > 30)
            {
                tempTableName = tempTableName.Substring(0, 30);
            }
            return tempTableName;
        }

        public string TempTableName
        {
            get
            {
                return this._tempTableName;
            }
        }

        /// <summary>
        /// Builds a correlated delete that removes destination rows whose keys appear in the temp
        /// table. It returns an empty string when no mapping is marked as a key, so no delete is
        /// built without a key to match on.
        /// </summary>
        public string GetTempTableToLiveTableDeleteStatement(string selectedTableName, IList<ColumnMapping> columnMappings, FormatOptions rowFlagColumnSettings = null)
        {
            string tempTableName = CreateTempTableName(selectedTableName);
            List<string> keyColumns = new List<string>();
            string statementFormat = "";
            // With a row flag, the outer table is aliased c and the subquery joins a to the
            // destination again as b. It then ties back to c through the key terms from
            // GetRowFlagDeleteWhereStatement, so only rows whose staged flag equals
            // rowFlagColumnSettings.Format are deleted.
            if (rowFlagColumnSettings != null)
            {
                statementFormat = "delete from {1} c where exists (select b.* from {0} a inner join {1} b on {2} where {3})";
            }
            else
            {
                // Without a flag the outer alias is b, so the key join a.k = b.k links each staged
                // row directly to the row being deleted. For key ID this gives "delete from HR.EMP
                // b where exists (select 1 from tmpups_EMP_… a where a.ID = b.ID)".
                statementFormat = "delete from {1} b where exists (select 1 from {0} a where {2})";
            }
            foreach (ColumnMapping addMapping in columnMappings)
            {
                if (addMapping.IsKey)
                {
                    keyColumns.Add(addMapping.DestinationColumn);
                }
            }
            if (keyColumns.Count > 0)
            {
                string result = string.Empty;
                if (rowFlagColumnSettings != null)
                {
                    result = string.Format(statementFormat, new object[]
                    {
                        GetTableWithoutSchema(tempTableName),
                        FixTableNameWithSquareBrackets(selectedTableName),
                        GetInsertKeysJoinStatement(keyColumns),
                        GetRowFlagDeleteWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.Format, keyColumns)
                    });
                }
                else
                {
                    result = string.Format(statementFormat, new object[]
                    {
                        GetTableWithoutSchema(tempTableName),
                        FixTableNameWithSquareBrackets(selectedTableName),
                        GetInsertKeysJoinStatement(keyColumns)
                    });
                }
                return result;
            }
            return string.Empty;
        }

        /// <summary>
        /// Writes staged values into matching destination rows through an inline join view. The
        /// select exposes each copied column twice, a.col as col_a and b.col as col_b, and the set
        /// clause copies col_a into col_b. Keys, identity columns, "&lt;ignore&gt;" mappings and
        /// postUpdateColumn are left out of the copy, and an empty string comes back when nothing
        /// is left to set.
        /// </summary>
        public string GetTempTableToLiveTableUpdateStatement(string selectedTableName, List<ColumnMapping> columnMappings, List<ColumnMapping> columnUpdateMappings, OracleUpsertDestination.UpsertUpdateMethod updateMethod, string postUpdateColumn = "", FormatOptions rowFlagColumnSettings = null)
        {
            StringBuilder setList = new StringBuilder(100);
            StringBuilder selectList = new StringBuilder(100);
            List<string> keyColumns = new List<string>();
            string tempTableName = CreateTempTableName(selectedTableName);
            string format = "update (select {0} from {1} a inner join {2} b on {3} {5}) c set {4}";
            // postUpdateColumn goes first in both lists and is set to SYSDATE on every updated
            // row, so it records when the update ran rather than a staged value.
            if (!string.IsNullOrEmpty(postUpdateColumn))
            {
                setList.AppendFormat("c.{0} = SYSDATE", new object[]
                {
                    postUpdateColumn
                });
                selectList.AppendFormat("b.{0}", new object[]
                {
                    postUpdateColumn
                });
            }
            foreach (ColumnMapping current in columnMappings)
            {
                if (!(current.DestinationColumn == "<ignore>"))
                {
                    if (current.IsKey)
                    {
                        keyColumns.Add(current.DestinationColumn);
                    }
                    else if (!current.IsDestinationIdentity)
                    {
                        if (current.DestinationColumn != postUpdateColumn)
                        {
                            if (setList.Length > 0)
                            {
                                setList.Append(",");
                            }
                            if (selectList.Length > 0)
                            {
                                selectList.Append(",");
                            }
                            string columnAlias = current.DestinationColumn;
                            // Trims the alias to 28 characters so that appending "_a" or "_b"
                            // stays within 30. A 33-character column keeps its first 28 characters
                            // and becomes a 30-character alias.
                            if (columnAlias.Length > 28)
                            {
                                columnAlias = columnAlias.Substring(0, 28);
                            }
                            setList.AppendFormat("c.{0}_b = c.{0}_a",columnAlias);
                            selectList.AppendFormat("a.{0} as {1}_a, b.{0} as {1}_b", current.DestinationColumn, columnAlias);
                        }
                    }
                }
            }
            if (setList.Length > 0)
            {
                string whereClause = string.Empty;
                // Change filters take priority. With update mappings, the row-flag filter is
                // folded into GetColumnUpdateWhereStatement. Otherwise only the flag test on
                // rowFlagColumnSettings.Prefix applies, and with neither, every key match is
                // updated.
                if (columnUpdateMappings != null)
                {
                    whereClause = GetColumnUpdateWhereStatement(columnUpdateMappings, updateMethod, rowFlagColumnSettings);
                }
                else if (rowFlagColumnSettings != null)
                {
                    whereClause = GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.Prefix);
                }
                if (whereClause.Length > 0)
                {
                    whereClause = " where " + whereClause;
                }
                // The filter sits inside the view after the join, so it limits which joined rows
                // the set clause reaches. Key ID and column NAME give "update (select a.NAME as
                // NAME_a, b.NAME as NAME_b from tmp a inner join HR.EMP b on a.ID = b.ID) c set
                // c.NAME_b = c.NAME_a".
                return string.Format(format, new object[]
                {
                    selectList.ToString(),
                    GetTableWithoutSchema(tempTableName),
                    FixTableNameWithSquareBrackets(selectedTableName),
                    GetInsertKeysJoinStatement(keyColumns),
                    setList.ToString(),
                    whereClause
                });
            }
            return string.Empty;
        }

        /// <summary>
        /// Builds the flag test on the staged row plus one c.k = a.k term per key, tying the
        /// subquery back to the outer delete alias. String-typed flags are quoted with single
        /// quotes doubled; other types are inserted as given.
        /// </summary>
        private string GetRowFlagDeleteWhereStatement(FormatOptions rowColumnSettings, string value, List<string> keysList)
        {
            string whereClause = string.Empty;
            if (rowColumnSettings.ValueType == typeof(string))
            {
                whereClause = string.Format("a.{0} = '{1}'", rowColumnSettings.Key, value.Replace("'", "''"));
            }
            else
            {
                whereClause = string.Format("a.{0} = {1}", rowColumnSettings.Key, value);
            }
            foreach (string keyColumn in keysList)
            {
                whereClause += " and ";
                whereClause += string.Format("c.{0} = a.{0}", keyColumn);
            }
            return whereClause;
        }

        /// <summary>
        /// Produces a single flag test on the staged alias a. With key FLAG, the string value
        /// O'Neil becomes a.FLAG = 'O''Neil', and a numeric value 1 becomes a.FLAG = 1.
        /// </summary>
        private string GetRowFlagWhereStatement(FormatOptions rowColumnSettings, string value)
        {
            if (rowColumnSettings.ValueType == typeof(string))
            {
                return string.Format("a.{0} = '{1}'", rowColumnSettings.Key, value.Replace("'", "''"));
            }
            return string.Format("a.{0} = {1}", rowColumnSettings.Key, value);
        }

        /// <summary>
        /// Keeps only the first two dot-separated parts, so "HR.EMP" is returned unchanged and
        /// "A.B.C" becomes "A.B". A name without a dot is returned as is, without the space
        /// replacement done by GetTableWithoutSchema.
        /// </summary>
        internal string FixTableNameWithSquareBrackets(string tableName)
        {
            if (tableName.Contains("."))
            {
                string[] nameParts = tableName.Split(new char[] {'.'});
                return string.Format("{0}.{1}", nameParts[0], nameParts[1]);
            }
            return string.Format("{0}", tableName);
        }

        /// <summary>
        /// Reads TempTableName rather than recomputing it, so CreateTempTable must have run on this
        /// instance first. Every non-"&lt;ignore&gt;" mapping becomes both an insert column and
        /// a.col in the select, in mapping order.
        /// </summary>
        public string GetTempTableToLiveTableInsertStatement(string tableName, IList<ColumnMapping> columnMappings, bool enableIdentityInsert, FormatOptions rowFlagColumnSettings = null)
        {
            StringBuilder columnList = new StringBuilder(100);
            StringBuilder selectList = new StringBuilder(100);
            string tempTableName = this.TempTableName;
            List<string> keyColumns = new List<string>();
            string insertInto = "insert into " + FixTableNameWithSquareBrackets(tableName);
            foreach (ColumnMapping current in columnMappings)
            {
                if (current.DestinationColumn != "<ignore>")
                {
                    if (columnList.Length > 0)
                    {
                        columnList.Append(",");
                        selectList.Append(",");
                    }
                    selectList.AppendFormat("a.{0}", current.DestinationColumn);
                    columnList.AppendFormat("{0}", current.DestinationColumn);
                    if (current.IsKey)
                    {
                        keyColumns.Add(current.DestinationColumn);
                    }
                }
            }
            if (columnList.Length > 0)
            {
                string insertKeysWhereStatement = string.Empty;
                // With a row flag, rows are chosen only by a flag equal to
                // rowFlagColumnSettings.Value, and no key check against the destination is made.
                // Without a flag, the key list becomes "b.k is null" tests for an anti-join.
                if (rowFlagColumnSettings != null)
                {
                    if (!string.IsNullOrEmpty(insertKeysWhereStatement))
                    {
                        insertKeysWhereStatement += " and ";
                    }
                    insertKeysWhereStatement += this.GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.Value);
                }
                else
                {
                    insertKeysWhereStatement = this.GetInsertKeysWhereStatement(keyColumns);
                }
                string statement = string.Empty;
                if (insertKeysWhereStatement.Length > 0)
                {
                    if (rowFlagColumnSettings == null)
                    {
                        // The left join plus "b.k is null" keeps only staged rows with no
                        // destination match. For key ID this gives "… from tmp a left join HR.EMP
                        // b on a.ID = b.ID where b.ID is null".
                        statement = string.Format("{0} ({1}) select {2} from {3} a left join {4} b on {5} where {6}", new object[]
                        {
                            insertInto,
                            columnList.ToString(),
                            selectList.ToString(),
                            this.GetTableWithoutSchema(tempTableName),
                            FixTableNameWithSquareBrackets(tableName),
                            this.GetInsertKeysJoinStatement(keyColumns),
                            insertKeysWhereStatement
                        });
                    }
                    else
                    {
                        statement = string.Format("{0} ({1}) select {2} from {3} a where {4}", new object[]
                        {
                            insertInto,
                            columnList.ToString(),
                            selectList.ToString(),
                            this.GetTableWithoutSchema(tempTableName),
                            insertKeysWhereStatement
                        });
                    }
                }
                else
                {
                    // Reached when no mapping is a key and no row flag is given; every staged row
                    // is inserted.
                    statement = string.Format("{0} ({1}) select {2} from {3} a", new object[]
                    {
                        insertInto,
                        columnList.ToString(),
                        selectList.ToString(),
                        this.GetTableWithoutSchema(tempTableName)
                    });
                }
                return statement;
            }
            return string.Empty;
        }

        /// <summary>
        /// Joins one GetKeyStatement term per key with " and ". An empty key list yields an empty
        /// string, so callers must supply at least one key to get a usable join condition.
        /// </summary>
        public string GetInsertKeysJoinStatement(List<string> keysList)
        {
            string joinStatement = string.Empty;
            foreach (string current in keysList)
            {
                if (joinStatement.Length > 0)
                {
                    joinStatement += " and ";
                }
                string keyStatement = GetKeyStatement(current);
                joinStatement += keyStatement;
            }
            return joinStatement;
        }

        /// <summary>
        /// Chooses a null-tolerant comparison from the destination metadata. A nullable NUMBER key
        /// ID yields NVL(a.ID, 0) = NVL(b.ID, 0), so two null keys match, and a null also matches
        /// 0. Types accepted by IsColumnBinary fall back to a.k = b.k. So do non-nullable columns,
        /// columns missing from the metadata, and calls made before mDestinationSchemaTable is
        /// loaded.
        /// </summary>
        private string GetKeyStatement(string key)
        {
            string keyStatement = string.Empty;
            if (mDestinationSchemaTable != null)
            {
                // Single quotes in the key are doubled because DataTable.Select parses the filter
                // as an expression with quoted string literals.
                DataRow[] rows = mDestinationSchemaTable.Select("COLUMN_NAME = '" + key.Replace("'", "''") + "'");
                if (rows != null && rows.Length != 0)
                {
                    DataRow row = rows[0];
                    if (row["NULLABLE"].ToString() == "Y")
                    {
                        if (IsColumnNumeric(row["DATA_TYPE"].ToString()))
                        {
                            keyStatement = string.Format("NVL(a.{0}, 0) = NVL(b.{0}, 0)", key);
                        }
                        else if (IsColumnBinary(row["DATA_TYPE"].ToString()))
                        {
                            keyStatement = string.Format("a.{0} = b.{0}", key);
                        }
                        else
                        {
                            keyStatement = string.Format("NVL(a.{0}, '') = NVL(b.{0}, '')", key);
                        }
                    }
                }
            }
            if (keyStatement.Length == 0)
            {
                keyStatement = string.Format("a.{0} = b.{0}", key);
            }
            return keyStatement;
        }

        /// <summary>
        /// Used after a left join from staged rows a to destination b. A staged row with no match
        /// has every b column null, so "b.ID is null and b.REGION is null" picks the rows to
        /// insert.
        /// </summary>
        public string GetInsertKeysWhereStatement(List<string> keysList)
        {
            string whereStatement = string.Empty;
            foreach (string current in keysList)
            {
                if (whereStatement.Length > 0)
                {
                    whereStatement += " and ";
                }
                string keyCondition = string.Format("b.{0} is null", current);
                whereStatement += keyCondition;
            }
            return whereStatement;
        }

        /// <summary>
        /// The same pattern on alias a: "a.ID is null" holds for rows with no staged match when a
        /// is the optional side of an outer join.
        /// </summary>
        public string GetDeleteFromUpsertKeysWhereStatement(List<string> keysList)
        {
            string whereStatement = string.Empty;
            foreach (string current in keysList)
            {
                if (whereStatement.Length > 0)
                {
                    whereStatement += " and ";
                }
                string keyCondition = string.Format("a.{0} is null", current);
                whereStatement += keyCondition;
            }
            return whereStatement;
        }

        /// <summary>
        /// Builds the "row has changed" filter for the update: one condition per column, joined
        /// with " or ", wrapped in parentheses, then combined with the row-flag test by " and ".
        /// BulkUpdate returns empty at once, which also drops the row-flag test, so every key match
        /// is updated.
        /// </summary>
        public string GetColumnUpdateWhereStatement(List<ColumnMapping> updateColumns, OracleUpsertDestination.UpsertUpdateMethod updateMethod, FormatOptions rowFlagColumnSettings)
        {
            string whereStatement = string.Empty;
            if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate)
            {
                return string.Empty;
            }
            foreach (ColumnMapping current in updateColumns)
            {
                // Needs the metadata loaded by GetTableColumnsSql. When it is missing and at least
                // one update column is given, building the statement fails with an exception.
                if (mDestinationSchemaTable != null)
                {
                    DataRow[] rows = mDestinationSchemaTable.Select("COLUMN_NAME = '" + current.DestinationColumn.Replace("'", "''") + "'");
                    string columnCondition = string.Empty;
                    if (rows != null && rows.Length != 0)
                    {
                        DataRow row = rows[0];
                        if (row["NULLABLE"].ToString() == "Y")
                        {
                            if (IsColumnNumeric(row["DATA_TYPE"].ToString()))
                            {
                                // For nullable numbers NVL maps null to 0, so null against 5
                                // counts as a change, while null against 0 does not.
                                columnCondition = string.Format("nvl(a.{0}, 0) <> nvl(b.{0}, 0)", current.DestinationColumn);
                            }
                            else if (IsColumnBinary(row["DATA_TYPE"].ToString()))
                            {
                                columnCondition = string.Format("a.{0} <> b.{1}", current.DestinationColumn, current.DestinationColumn);
                            }
                            else if (IsColumnDate(row["DATA_TYPE"].ToString()))
                            {
                                // LastUpdateCompare treats the date column as a version stamp. A
                                // row counts as changed only when the staged date is later or the
                                // destination has none, so an older staged date never overwrites a
                                // newer one.
                                if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.LastUpdateCompare)
                                {
                                    columnCondition = string.Format("a.{0} > b.{0} or a.{0} is not null and b.{0} is null"
                                        , current.DestinationColumn);
                                }
                                else
                                {
                                    // Plain <> is never true when either side is null, so the
                                    // extra null tests catch a value appearing or disappearing.
                                    columnCondition = string.Format("a.{0} <> b.{0} or a.{0} is null and b.{0} is not null or a.{0} is not null and b.{0} is null"
                                        , current.DestinationColumn);
                                }
                            }
                            else
                            {
                                columnCondition = string.Format("a.{0} <> b.{0} or a.{0} is null and b.{0} is not null or a.{0} is not null and b.{0} is null", current.DestinationColumn);
                            }
                        }
                        else
                        {
                            // Non-nullable columns need no null handling, so plain inequality is
                            // enough.
                            columnCondition = string.Format("a.{0} <> b.{1}", current.DestinationColumn, current.DestinationColumn);
                        }
                    }
                    if (whereStatement.Length > 0)
                    {
                        whereStatement += " or ";
                    }
                    whereStatement += columnCondition;
                }
                else
                {
                    throw new Exception("Could not retrieve metadata from destination table. GetColumnUpdateWhereStatement");
                }
            }
            if (whereStatement.Length > 0)
            {
                // A nullable NUMBER QTY and a non-nullable NAME give "(nvl(a.QTY, 0) <> nvl(b.QTY,
                // 0) or a.NAME <> b.NAME)". The parentheses keep the ors from mixing with the flag
                // test added by "and".
                whereStatement = string.Format("({0})", whereStatement);
                if (rowFlagColumnSettings != null)
                {
                    whereStatement = whereStatement + " and " + this.GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.Prefix);
                }
            }
            else if (rowFlagColumnSettings != null)
            {
                whereStatement += GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.Prefix);
            }
            return whereStatement;
        }

        public string CreateTempTableStatement { get; private set; }

        /// <summary>
        /// Order matters. GetTableColumnsSql runs first because it loads mDestinationSchemaTable;
        /// then the name is set, the table is created, and the destination's unique constraints and
        /// primary key are copied onto it. Unless onlyRunInserts is set, a destination with neither
        /// raises an error.
        /// </summary>
        public void CreateTempTable(string tableName, List<ColumnMapping> columnMappings, FormatOptions rowFlagColumnSettings = null, bool onlyRunInserts = false)
        {
            string createStatement = string.Empty;
            try
            {
                string tableColumnsSql = GetTableColumnsSql(tableName, columnMappings, rowFlagColumnSettings);
                _tempTableName = CreateTempTableName(tableName);

                // ON COMMIT PRESERVE ROWS keeps staged rows across commits for the rest of the
                // session, until the table is truncated or the session ends.
                createStatement = string.Format(CultureInfo.InvariantCulture, "create GLOBAL TEMPORARY TABLE {0} ({1}) ON COMMIT PRESERVE ROWS", new object[]
                {
                    _tempTableName,
                    tableColumnsSql
                });
                OnFireInformation(0, string.Empty, string.Format(CultureInfo.InvariantCulture, "Temp Table Script: {0}", new object[]
                {
                    createStatement
                }));

                CreateTempTableStatement = createStatement;

                DbCommand command = Common.GetCommand(mConnectionManager, createStatement, mConn, 0);

                // The table has to exist before the index and constraint statements run, since
                // they name it through TempTableName.
                command.ExecuteNonQuery();

                bool hasUniqueIndexes = CreateTempTableUniqueIndexes(tableName);
                bool hasPrimaryKey = CreatePrimaryKeyTableIndexes(tableName);
                if (!hasUniqueIndexes && !hasPrimaryKey && !onlyRunInserts)
                {
                    throw new Exception("Could not add the unique index or primary key index to the destination table because no unique indexes or primary key indexs are defined for '" + tableName + "'");
                }
            }
            catch (Exception arg)
            {
                // Every failure, including the missing-key check above, is rethrown as one
                // exception whose message carries the create statement. That statement is empty if
                // GetTableColumnsSql failed before it was built.
                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not create temporary destination table: {0}. Statement was {1}", new object[]
                {
                    arg.Message,
                    createStatement
                }));
            }
        }

        public string DeleteTempTableStatement { get; private set; }

        /// <summary>
        /// Returns at once after a successful cleanup, so repeated calls do nothing.
        /// </summary>
        public void DeleteTempTable()
        {
            if (_tempTableDeleted)
            {
                return;
            }
            string cmdText = string.Empty;
            try
            {
                // Truncate comes before drop because Oracle will not drop a global temporary table
                // while the current session still holds rows in it.
                cmdText = string.Format("truncate TABLE {0}", this._tempTableName);
                Common.GetCommand(this.mConnectionManager, cmdText, mConn, 0).ExecuteNonQuery();
                cmdText = string.Format("drop TABLE {0}", this._tempTableName);
                // DeleteTempTableStatement records only the drop. The error message reports
                // whichever statement was current when the failure happened.
                this.DeleteTempTableStatement = cmdText;
                DbCommand command = Common.GetCommand(this.mConnectionManager, cmdText, mConn, 0);
                command.ExecuteNonQuery();
                _tempTableDeleted = true;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Could not delete temporary destination table: {0}. Error was: {1}. Drop statement: {2}", this._tempTableName, ex.Message, cmdText));
            }
        }

        /// <summary>
        /// Checks unique constraints first and queries enabled primary keys only when none are
        /// found. Names are uppercased to match the dictionary, and their quotes are doubled before
        /// being placed in the queries as literals. The owner falls back through nvl to the
        /// session's current schema.
        /// </summary>
        internal bool DoesDestinationTableHaveUniqueIndexOrPrimaryKey(string tableName)
        {
            string owner = string.Empty;
            string tableWithoutOwner = string.Empty;
            GetTableAndOwner(tableName, out tableWithoutOwner, out owner);

            string uniqueConstraintQuery = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position from all_constraints c join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) where c.constraint_type = 'U' and c.table_name = '{0}' and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA'))",
            tableWithoutOwner.ToUpper().Replace("'", "''"), owner.ToUpper().Replace("'", "''"));

            string primaryKeyQuery = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position from all_constraints c join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) where c.constraint_type = 'P' and c.status = 'ENABLED' and c.table_name = '{0}' and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA'))",
            tableWithoutOwner.ToUpper().Replace("'", "''"), owner.ToUpper().Replace("'", "''"));

            DataTable uniqueConstraintColumns = GetDataTableFromBulkCopyWrapper(uniqueConstraintQuery);
            if (uniqueConstraintColumns == null || uniqueConstraintColumns.Rows.Count == 0)
            {
                DataTable primaryKeyColumns = GetDataTableFromBulkCopyWrapper(primaryKeyQuery);
                if (primaryKeyColumns == null || primaryKeyColumns.Rows.Count == 0)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Runs a query through an adapter created by OracleBulkCopyWrapper and returns the first
        /// result table, or null when the fill produced none.
        /// </summary>
        private DataTable GetDataTableFromBulkCopyWrapper(string statement)
        {
            DbCommand cmd = Common.GetCommand(this.mConnectionManager, statement, this.mConn, 0);
            cmd.CommandType = CommandType.Text;
            OracleBulkCopyWrapper bulkCopyWrapper = new OracleBulkCopyWrapper(this.mConn);
            DbDataAdapter adapter = bulkCopyWrapper.CreateDataAdapter(cmd);
            DataSet ds = new DataSet();

            adapter.Fill(ds);
            if (ds.Tables.Count > 0)
            {
                return ds.Tables[0];
            }
            return null;
        }

        /// <summary>
        /// Copies each unique constraint of the destination as a unique index on the temp table,
        /// and returns true when at least one was created.
        /// </summary>
        private bool CreateTempTableUniqueIndexes(string tableName)
        {
            try
            {
                string owner = string.Empty;
                string tableWithoutOwner = string.Empty;
                GetTableAndOwner(tableName, out tableWithoutOwner, out owner);

                // Ordering by constraint name and then position is what the grouping loop below
                // depends on, since columns are appended in the order the rows arrive.
                string statement = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position from all_constraints c join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) where c.constraint_type = 'U' and c.table_name = '{0}' and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA')) order by cc.constraint_name, cc.position",
                    tableWithoutOwner.ToUpper().Replace("'", "''"), owner.ToUpper().Replace("'", "''"));

                OnFireInformation(0, string.Empty, string.Format("Query To Get Unique Constraints: {0}", statement));

                DataTable schemaTable = GetDataTableFromBulkCopyWrapper(statement);

                string lastConstraintName = string.Empty;
                string cmdText = string.Empty;
                // Rows arrive sorted by constraint name and column position. A new statement begins whenever
                // constraint_name differs from the previous row's, and the statement still pending
                // is executed first.
                if (schemaTable.Rows.Count > 0)
                {
                    foreach (DataRow c in schemaTable.Rows)
                    {
                        if (c["constraint_name"].ToString() != lastConstraintName)
                        {
                            if (!string.IsNullOrEmpty(cmdText))
                            {
                                cmdText += ")";

                                Common.GetCommand(mConnectionManager, cmdText, mConn, 0).ExecuteNonQuery();
                            }

                            // The copied name is "ix", a running number and the 32 hex GUID
                            // characters, cut to 30 characters, so it never equals the source
                            // constraint's index name. The combined length is always over 30, so
                            // the Substring call does not throw.
                            string ConstraintName = string.Format("ix{0}_{1}"
                                , IndexRebuilds.Count,
                                _tableGuid.ToString().Replace("-", "")).Substring(0, 30);

                            // Recorded after the new name is built, so the remaining rows of this
                            // constraint append columns instead of starting another statement.
                            lastConstraintName = c["constraint_name"].ToString();

                            //declare index dropping for cleanup
                            IndexRebuilds.Add(
                                string.Format(CultureInfo.InvariantCulture
                                , "drop index {0}", ConstraintName)
                                );
                            cmdText = string.Format("create unique index {0} on {1} (", ConstraintName, TempTableName);
                        }
                        // A comma goes before every column except position 1, so REGION and CODE
                        // at positions 1 and 2 build "(REGION,CODE".
                        if (Convert.ToInt32(c["position"]) > 1)
                        {
                            cmdText += ",";
                        }
                        cmdText += c["column_name"].ToString();
                    }
                    // Closes and runs the last pending statement, which the loop never executes
                    // itself. This create statement is also appended to IndexRebuilds.
                    if (!string.IsNullOrEmpty(cmdText))
                    {
                        cmdText += ")";
                        IndexRebuilds.Add(cmdText);
                        OnFireInformation(0, string.Empty, string.Format("Unique Index Creation Script: {0}", cmdText));
                        Common.GetCommand(mConnectionManager, cmdText, mConn, 0).ExecuteNonQuery();

                        return true;
                    }
                    return false;
                }
                return false;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Could not create unique index for destination table '{0}'. Error was: '{1}'", tableName, ex.Message));
            }
        }

        /// <summary>
        /// Copies the destination's enabled primary key as a primary-key constraint on the temp
        /// table, and returns true when one was added. Rows are ordered only by position, which is
        /// enough because a table has at most one primary key.
        /// </summary>
        private bool CreatePrimaryKeyTableIndexes(string tableName)
        {
            try
            {
                //Query the table schema information
                string owner = string.Empty;
                string tableWithoutOwner = string.Empty;
                GetTableAndOwner(tableName, out tableWithoutOwner, out owner);

                string statement = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position from all_constraints c join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) where c.constraint_type = 'P' and c.status = 'ENABLED' and c.table_name = '{0}' and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA')) order by cc.position",
                    tableWithoutOwner.ToUpper().Replace("'", "''"), owner.ToUpper().Replace("'", "''"));

                OnFireInformation(0, string.Empty, string.Format("Query To Get Primary Key Constraints: {0}", statement));

                DataTable schemaTable = GetDataTableFromBulkCopyWrapper(statement);

                string lastConstraintName = string.Empty;
                string cmdText = string.Empty;
                if (schemaTable.Rows.Count > 0)
                {
                    foreach (DataRow c in schemaTable.Rows)
                    {
                        if (c["constraint_name"].ToString() != lastConstraintName)
                        {
                            if (!string.IsNullOrEmpty(cmdText))
                            {
                                cmdText += ")";

                                Common.GetCommand(mConnectionManager, cmdText, mConn, 0).ExecuteNonQuery();
                            }

                            // "pk_" plus 32 hex characters is 35, cut to 30, so this name depends
                            // only on the instance GUID.
                            string ConstraintName = string.Format("pk_{0}"
                                , _tableGuid.ToString().Replace("-", "")).Substring(0, 30);

                            lastConstraintName = c["constraint_name"].ToString();

                            // The copy is added as a primary-key constraint on the temp table,
                            // named "pk_" and the GUID characters, cut to 30 characters.
                            cmdText = string.Format("alter table {1} add constraint {0} primary key ("
                                , ConstraintName, TempTableName);
                        }
                        if (Convert.ToInt32(c["position"]) > 1)
                        {
                            cmdText += ",";
                        }
                        cmdText += c["column_name"].ToString();
                    }
                    if (!string.IsNullOrEmpty(cmdText))
                    {
                        cmdText += ")";

                        DbCommand cmd = Common.GetCommand(mConnectionManager, cmdText, mConn, 0);
                        OnFireInformation(0, string.Empty, string.Format("Primary Key Creation Script: {0}", cmdText));
                        cmd.ExecuteNonQuery();

                        return true;
                    }
                    return false;
                }
                return false;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Could not create primary key index for destination table '{0}'. Error was: '{1}'", tableName, ex.Message));
            }
        }

        /// <summary>
        /// Splits "OWNER.TABLE" into its first two parts; with "HR.EMP", owner is "HR" and table is
        /// "EMP". A plain name gets an empty owner and has its spaces turned into underscores.
        /// </summary>
        public void GetTableAndOwner(string tableName, out string tableWithoutOwner, out string tableOwner)
        {
            if (tableName.Contains("."))
            {
                string[] nameParts = tableName.Split(new char[]
				{
					'.'
				});
                tableOwner = nameParts[0];
                tableWithoutOwner = nameParts[1];
                return;
            }
            tableOwner = string.Empty;
            tableWithoutOwner = tableName.Replace(" ", "_");
        }

        /// <summary>
        /// Returns everything after the first dot, so "HR.EMP" gives "EMP" and "A.B.C" gives "B.C".
        /// Names without a dot have spaces replaced by underscores, so "MY TABLE" becomes
        /// "MY_TABLE".
        /// </summary>
        public string GetTableWithoutSchema(string tableName)
        {
            if (tableName.Contains("."))
            {
                return tableName.Substring(tableName.IndexOf(".") + 1);
            }
            return tableName.Replace(" ", "_");
        }

        /// <summary>
        /// Reads every all_tab_columns row for the table, uppercasing names to match the
        /// dictionary, with the owner falling back through nvl to the session's current schema.
        /// Zero rows, such as for a misspelled or unreadable table, raise an exception instead of
        /// returning an empty table.
        /// </summary>
        private DataTable GetTableDefinition(string tableName)
        {
            //Query the table schema information
            string owner = string.Empty;
            string tableWithoutOwner = string.Empty;
            GetTableAndOwner(tableName, out tableWithoutOwner, out owner);

            DbCommand cmd = Common.GetCommand(mConnectionManager
                                            , string.Format("select * from all_tab_columns where table_name = '{0}' and owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA'))",
                                            tableWithoutOwner.ToUpper().Replace("'", "''"), owner.ToUpper().Replace("'", "''")), mConn, 0);

            cmd.CommandType = CommandType.Text;

            OracleBulkCopyWrapper bulkCopyWrapper = new OracleBulkCopyWrapper(mConn);
            DbDataAdapter adapter = bulkCopyWrapper.CreateDataAdapter(cmd);

            DataSet ds = new DataSet();
            adapter.Fill(ds);

            if (ds.Tables[0] != null)
            {
                if (ds.Tables[0].Rows.Count > 0)
                {
                    return ds.Tables[0];
                }
            }
            throw new Exception("Could not retrieve the metadata of destination table " + tableName + ".");
        }

        /// <summary>
        /// Returns the destination column names. With no connection it returns an empty list
        /// without querying, and any lookup failure is rethrown with the table name in the message.
        /// </summary>
        public List<string> GetColumnsFromTable(string tableName)
        {
            List<string> columns = new List<string>();
            if (mConn != null)
            {
                try
                {
                    DataTable tableDefinition = GetTableDefinition(tableName);
                    if (tableDefinition != null)
                    {
                        foreach (DataRow dataRow in tableDefinition.Rows)
                        {
                            columns.Add(string.Format("{0}", dataRow["COLUMN_NAME"]));
                        }
                    }
                    else
                    {
                        throw new Exception("Could not retrieve a the metadata of destination table " + tableName + ".");
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception(string.Format("An error occurred while trying to retrieve the table columns for the destination table {0}. Error was : {1}", tableName, ex.Message));
                }
            }
            return columns;
        }

        /// <summary>
        /// Turns the destination metadata into the column definition list for the create statement.
        /// As a side effect it stores that metadata in mDestinationSchemaTable for the key and
        /// change builders. Returns an empty string when there is no connection.
        /// </summary>
        public string GetTableColumnsSql(string tableName, List<ColumnMapping> columnMappings, FormatOptions rowFlagColumnSettings = null)
        {
            StringBuilder columnsSql = new StringBuilder(100);
            if (mConn != null)
            {
                try
                {
                    DataTable tableDefinition = GetTableDefinition(tableName);
                    bool rowFlagColumnExists = false;
                    if (tableDefinition != null)
                    {
                        mDestinationSchemaTable = tableDefinition;
                        foreach (DataRow dataRow in tableDefinition.Rows)
                        {
                            if (columnsSql.Length > 0)
                            {
                                columnsSql.Append(",\n");
                            }
                            string nullability = "";
                            if (dataRow["NULLABLE"].ToString() == "N")
                            {
                                nullability = "not null";
                            }
                            // Each line holds the name, type, size, an empty collation slot and
                            // the nullability. A not-null NUMBER AMOUNT with precision 10 and
                            // scale 2 yields "AMOUNT NUMBER (10,2)  not null  ".
                            columnsSql.AppendFormat("{0} {1} {2} {3} {4} {5} ", new object[]
                            {
                                dataRow["COLUMN_NAME"].ToString(),
                                dataRow["DATA_TYPE"].ToString(),
                                GetLengthPrecisionAndScale(dataRow),
                                GetCollationForColumn(dataRow),
                                nullability,
                                string.Empty
                            });
                            if (rowFlagColumnSettings != null)
                            {
                                if (!string.IsNullOrEmpty(rowFlagColumnSettings.Key))
                                {
                                    if (dataRow["COLUMN_NAME"].ToString() == rowFlagColumnSettings.Key)
                                    {
                                        rowFlagColumnExists = true;
                                    }
                                }
                            }
                        }
                        // When the flag column named by Key is not already a destination column,
                        // it is added as a nullable number, or as varchar2 (50) for string flags,
                        // so flag values can be staged alongside the data.
                        if (rowFlagColumnSettings != null)
                        {
                            if (!string.IsNullOrEmpty(rowFlagColumnSettings.Key) && !rowFlagColumnExists)
                            {
                                if (columnsSql.Length > 0)
                                {
                                    columnsSql.Append(",\n");
                                }
                                string flagColumnType = "number";
                                if (rowFlagColumnSettings.ValueType == typeof(string))
                                {
                                    flagColumnType = "varchar2 (50)";
                                }
                                columnsSql.AppendFormat("{0} {1} {2} {3} {4} {5} ", new object[]
                                {
                                    rowFlagColumnSettings.Key,
                                    flagColumnType,
                                    string.Empty,
                                    string.Empty,
                                    "null",
                                    string.Empty
                                });
                            }
                        }
                    }
                    else
                    {
                        mDestinationSchemaTable = null;
                        throw new Exception("Could not retrieve a datatable with the rows for the temporary destination table.");
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception(string.Format("An error occurred while trying to retrieve the table columns for the temporary destination table: {0}", ex.Message));
                }
            }
            return columnsSql.ToString();
        }

        /// <summary>
        /// Numeric type names, matched case-insensitively, select the NVL-to-0 form in key joins
        /// and change checks.
        /// </summary>
        private bool IsColumnNumeric(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "NUMBER":
                case "FLOAT":
                case "BINARY_FLOAT":
                case "BINARY_DOUBLE":
                case "NUMERIC":
                case "DEC":
                case "DECIMAL":
                    return true;
            }
            return false;
        }

        /// <summary>
        /// A match makes key joins and change checks use plain equality or inequality with no NVL
        /// wrapping.
        /// </summary>
        private bool IsColumnBinary(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "LONG":
                case "BLOG":
                case "CLOB":
                case "NCLOB":
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Matches DATE and any type name containing TIMESTAMP, so "TIMESTAMP(6) WITH TIME ZONE"
        /// counts as a date.
        /// </summary>
        private bool IsColumnDate(string columnType)
        {
            if (columnType.ToUpper() == "DATE")
            {
                return true;
            }
            if (columnType.ToUpper().Contains("TIMESTAMP"))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// True only when some mapping names the column and that mapping is not "&lt;ignore&gt;".
        /// </summary>
        private bool IsColumnMapped(string columnName, List<ColumnMapping> columnMappings)
        {
            foreach (ColumnMapping current in columnMappings)
            {
                if (current.DestinationColumn == columnName)
                {
                    if (current.DestinationColumn != "<ignore>")
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Builds the size suffix for a column definition from the dictionary row. VARCHAR2 with
        /// DATA_LENGTH 50 and CHAR_USED "B" gives "(50 BYTE)", and with CHAR_USED null just "(50)".
        /// NUMBER with precision 10 and scale 2 gives "(10,2)". Unlisted types, or listed ones
        /// whose needed value is null, get no suffix, so NUMBER without a precision stays plain
        /// NUMBER.
        /// </summary>
        private string GetLengthPrecisionAndScale(DataRow dr)
        {
            string format = "({0})";
            string dataType = dr["DATA_TYPE"].ToString().ToUpper();
            switch (dataType)
            {
                case "VARCHAR":
                case "VARCHAR2":
                case "VARBINARY":
                case "CHAR":
                case "BINARY":
                case "NCHAR":
                case "NVARCHAR":
                case "UROWID":
                case "CHARACTER":
                case "RAW":
                    if (!Convert.IsDBNull(dr["DATA_LENGTH"]))
                    {
                        string lengthSemantics = string.Empty;
                        if (!Convert.IsDBNull(dr["CHAR_USED"]))
                        {
                            format = "({0} {1})";
                            lengthSemantics = ((dr["CHAR_USED"].ToString() == "C") ? "CHAR" : "BYTE");
                            return string.Format(format, dr["DATA_LENGTH"], lengthSemantics);
                        }
                        return string.Format(format, dr["DATA_LENGTH"]);
                    }
                    break;
                // NVARCHAR2 is sized by CHAR_LENGTH, its length in characters, once DATA_LENGTH is
                // known to be present.
                case "NVARCHAR2":
                    if (!Convert.IsDBNull(dr["DATA_LENGTH"]))
                    {
                        return string.Format(format, dr["CHAR_LENGTH"]);
                    }
                    break;
                case "DECIMAL":
                case "DEC":
                case "NUMBER":
                case "NUMERIC":
                    if (!Convert.IsDBNull(dr["DATA_PRECISION"]))
                    {
                        return string.Format(format, dr["DATA_PRECISION"] + "," + dr["DATA_SCALE"]);
                    }
                    break;
                case "FLOAT":
                    if (!Convert.IsDBNull(dr["DATA_PRECISION"]))
                    {
                        return string.Format(format, dr["DATA_PRECISION"]);
                    }
                    break;
            }
            return string.Empty;
        }

        private string GetConstraintForColumn(DataRow dr)
        {
            return string.Empty;
        }

        /// <summary>
        /// Returns an empty string, so the collation slot in each column definition stays blank.
        /// </summary>
        private string GetCollationForColumn(DataRow dr)
        {
            return string.Empty;
        }
    }
}
