/*
 * Stages incoming rows in an Oracle global temporary table and builds the SQL that merges them
 * into a live destination table. CreateTempTable reads the destination's columns from
 * all_tab_columns and keeps them for later key and change tests. It then creates a temp table with
 * the same columns and copies the destination's unique or enabled primary key constraints onto it.
 * The Get...Statement methods only return text for delete, update and insert statements, which
 * join the temp table (alias a) to the live table (alias b) on key columns; the caller runs them,
 * and DeleteTempTable removes the temp table. CreateTempTable must run before the insert statement
 * or a column-change update filter is built, because those need TempTableName and the cached
 * metadata.
 */
#region

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Reflection;
using System.Text;
using Microsoft.SqlServer.Dts.Runtime;

#endregion

namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    /// <summary>
    /// One instance serves one staging table: a single GUID, fixed in the constructor, names the
    /// temp table, its indexes and its primary key, so every name built by this instance points at
    /// the same objects.
    /// </summary>
    [Obfuscation(Exclude = true)]
    internal class OracleTempTableHelper
    {
        /// <summary>
        /// The connection that every command in this class runs on; the temp table is private to
        /// the session, so all steps must share it.
        /// </summary>
        private DbConnection mConn;
        /// <summary>
        /// The GUID text with its hyphens kept; each name builder strips them, leaving 32 hex
        /// digits.
        /// </summary>
        private readonly string _tableGuid;
        /// <summary>
        /// Set only after both truncate and drop succeed, so DeleteTempTable runs at most once
        /// successfully and is retried after a failure.
        /// </summary>
        private bool _tempTableDeleted;
        /// <summary>
        /// Empty until CreateTempTable assigns it; the insert statement and the index and key
        /// builders read it through TempTableName.
        /// </summary>
        private string _tempTableName = string.Empty;
        /// <summary>
        /// Passed to Common.GetCommand together with mConn whenever a command is built.
        /// </summary>
        private ConnectionManager mConnectionManager;
        /// <summary>
        /// Rows from all_tab_columns for the destination, cached by GetTableColumnsSql; the key
        /// join and change filter look up NULLABLE and DATA_TYPE here, and stay plain comparisons
        /// or throw while it is null.
        /// </summary>
        private DataTable mDestinationSchemaTable;

        /// <summary>
        /// Optional callback that receives the generated scripts as information messages; nothing
        /// is reported when it is unset.
        /// </summary>
        public Delegates.ComponentFireInformation FireInformation { get; set; }
        /// <summary>
        /// Collects a "drop index" statement for each unique constraint copied to the temp table,
        /// plus the final create-index statement.
        /// </summary>
        public List<string> IndexRebuilds = new List<string>();

        /// <summary>
        /// Forwards to FireInformation only when a handler is attached, so callers may leave it
        /// unset.
        /// </summary>
        private void OnFireInformation(int informationCode, string subComponent, string description)
        {
            if (FireInformation != null)
                FireInformation(informationCode, subComponent, description);
        }

        /// <summary>
        /// Stores the connection and manager and draws the per-instance GUID; no database work
        /// happens here.
        /// </summary>
        public OracleTempTableHelper(DbConnection cn, ConnectionManager connectionManager)
        {
            
            mConn = cn;
            mConnectionManager = connectionManager;
            var guid = Guid.NewGuid();
            _tableGuid = guid.ToString().Replace("}", "").Replace("{", "");
        }

        internal string CreateTempTableName(string tableName)
        {
            // The owner is dropped because the temp table is created without one; a name without a
            // dot has its spaces turned into underscores.
            var tableWithoutSchema = GetTableWithoutSchema(tableName);
            // The table part is capped at 14 characters, so "ORDERS_HISTORY_ARCHIVE" becomes
            // "ORDERS_HISTORY". The GUID is fixed per instance, so the same table name always
            // yields the same temp name, which lets the delete and update builders recompute the
            // name CreateTempTable used.
            var tempTableName = string.Format("tmpups_{0}_{1}", tableWithoutSchema.Length > 14 ? tableWithoutSchema.Substring(0, 14) : tableWithoutSchema, _tableGuid.Replace("-", ""));

            if (tempTableName.Length > 30)
            {
                // Oracle identifiers (before 12.2) are limited to 30 characters, so the name is
                // cut there. Example: "tmpups_ORDERS_" plus 32 hex digits is 46 characters and
                // keeps only the first 30, which leaves 16 of the 32 GUID digits. The table part
                // is cut to 14 characters, so at least 8 GUID digits remain.
                tempTableName = tempTableName.Substring(0, 30);
            }

            return tempTableName;
        }

        /// <summary>
        /// Reflects the name set by CreateTempTable; reading it earlier gives an empty string.
        /// </summary>
        public string TempTableName
        {
            get { return _tempTableName; }
        }

        /// <summary>
        /// Builds a statement that deletes live rows matched by key to staged rows; with row-flag
        /// settings, only staged rows whose flag equals DeleteValue count. Returns an empty string
        /// when no mapping is a key, so nothing is deleted.
        /// </summary>
        public string GetTempTableToLiveTableDeleteStatement(string selectedTableName, IList<ColumnMapping> columnMappings,
            RowFlagColumnSettings rowFlagColumnSettings = null)
        {
            var tempTableName = CreateTempTableName(selectedTableName);

            var keysList = new List<string>();
            var statement = "";

            // With a flag, the live table is scanned as c and the subquery joins temp a to live b,
            // then ties c to a by key. Example for key ID and string flag FLAG with DeleteValue D:
            // "delete from HR.EMP c where exists (select b.* from tmp a inner join HR.EMP b on
            // a.ID = b.ID where a.FLAG = 'D' and c.ID = a.ID)".
            if (rowFlagColumnSettings != null)
                statement = "delete from {1} c where exists (select b.* from {0} a inner join {1} b on {2} where {3})";
            else
                statement = "delete from {1} b where exists (select 1 from {0} a where {2})";


            // loop through each column mapping
            foreach (var mapping in columnMappings)
            {
                // if the column is a key then add it to the keys list
                if (mapping.IsKey)
                {
                    // Keys are collected in mapping order; that order sets the order of the
                    // and-joined key tests.
                    keysList.Add(mapping.DestinationColumn);
                }
            }


            // if we have some keys, then create the where statement and the insert statement
            if (keysList.Count > 0)
            {
                var deleteStatement = string.Empty;

                // Without a flag, the live table itself is alias b, so the key join "a.ID = b.ID"
                // correlates the subquery directly with the row being deleted.
                if (rowFlagColumnSettings != null)
                    deleteStatement = string.Format(statement,
                        GetTableWithoutSchema(tempTableName),
                        FixTableNameWithSquareBrackets(selectedTableName),
                        GetInsertKeysJoinStatement(keysList),
                        GetRowFlagDeleteWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.DeleteValue, keysList));
                else
                    deleteStatement = string.Format(statement,
                        GetTableWithoutSchema(tempTableName),
                        FixTableNameWithSquareBrackets(selectedTableName),
                        GetInsertKeysJoinStatement(keysList));

                return deleteStatement;
            }

            return string.Empty;
        }

        /// <summary>
        /// Builds an update of an inline join view: each non-key, non-identity mapped column of the
        /// live table is set from the temp table, and postUpdateColumn, when given, is set to
        /// SYSDATE. Oracle only allows this when the live table is key-preserved in the join, which
        /// is why the joined temp rows must be unique on the keys. Returns empty when there is
        /// nothing to set.
        /// </summary>
        public string GetTempTableToLiveTableUpdateStatement(string selectedTableName, List<ColumnMapping> columnMappings,
            List<ColumnMapping> columnUpdateMappings, OracleUpsertDestination.UpsertUpdateMethod updateMethod,
            string postUpdateColumn = "", RowFlagColumnSettings rowFlagColumnSettings = null)
        {
            var updateSbA = new StringBuilder(100);
            var updateSbB = new StringBuilder(100);
            var keysList = new List<string>();
            var tempTableName = CreateTempTableName(selectedTableName);

            // Slots: {0} select list, {1} temp table, {2} live table, {3} key join, {4} set list,
            // {5} optional where, placed inside the view.
            var statement =
                "update (select {0} from {1} a inner join {2} b on {3} {5}) c set {4}";


            // The timestamp column is listed first and forces a non-empty set list, so a statement
            // is built even when no other column is updatable.
            if (!string.IsNullOrEmpty(postUpdateColumn))
            {
                updateSbA.AppendFormat("c.{0} = SYSDATE", postUpdateColumn);
                updateSbB.AppendFormat("b.{0}", postUpdateColumn);
            }

            // loop through each column mapping
            foreach (var mapping in columnMappings)
            {
                // Mappings marked "<ignore>" take part in neither the key join nor the set list.
                if (mapping.DestinationColumn != "<ignore>")
                {
                    // if the column is a key then add it to the keys list
                    if (mapping.IsKey)
                        keysList.Add(mapping.DestinationColumn);
                    // otherwise handle the column as a update statement
                    else if (!mapping.IsDestinationIdentity && mapping.DestinationColumn != postUpdateColumn)
                    {
                        // if sb holds something, seperate each entry with a comma
                        if (updateSbA.Length > 0)
                            updateSbA.Append(",");
                        // if sb holds something, seperate each entry with a comma
                        if (updateSbB.Length > 0)
                            updateSbB.Append(",");

                        var destinationColumn = mapping.DestinationColumn;
                        // The alias adds "_a" or "_b", so the base is cut to 28 to keep aliases
                        // within Oracle's 30-character identifier limit; a 35-character column
                        // name gets 30-character aliases, while the real column name is still used
                        // in the select.
                        if (destinationColumn.Length > 28)
                        {
                            destinationColumn = destinationColumn.Substring(0, 28);

                        }


                        // For column NAME the pieces are "c.NAME_b = c.NAME_a" and "a.NAME as
                        // NAME_a, b.NAME as NAME_b": the view exposes both values, and the live
                        // side (_b) is assigned from the staged side (_a).
                        updateSbA.AppendFormat("c.{0}_b = c.{0}_a", destinationColumn);
                        updateSbB.AppendFormat("a.{0} as {1}_a, b.{0} as {1}_b", mapping.DestinationColumn, destinationColumn);
                    }
                }
            }

            // if we've added something to the update statement then execute the query
            if (updateSbA.Length > 0)
            {
                // A column-change filter takes precedence; the row-flag UpdateValue test is used
                // alone only when no update columns are given.
                var whereStatement = string.Empty;
                // if we have an update tag definition then lets use that
                if (columnUpdateMappings != null)
                {
                    // re-run the where statement for the update in case this is an update tag update
                    whereStatement = GetColumnUpdateWhereStatement(columnUpdateMappings, updateMethod, rowFlagColumnSettings);
                }
                else if (rowFlagColumnSettings != null)
                {
                    whereStatement = GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue);
                }

                // The filter may be empty, for example with BulkUpdate, and then no where keyword
                // is written.
                if (whereStatement.Length > 0)
                    whereStatement = " where " + whereStatement;

                // Example with key ID, column NAME and post-update column UPD: "update (select
                // b.UPD,a.NAME as NAME_a, b.NAME as NAME_b from tmpups_EMP_... a inner join HR.EMP
                // b on a.ID = b.ID ) c set c.UPD = SYSDATE,c.NAME_b = c.NAME_a".
                return string.Format(statement, updateSbB.ToString(), GetTableWithoutSchema(tempTableName),
                    FixTableNameWithSquareBrackets(selectedTableName), GetInsertKeysJoinStatement(keysList),
                    updateSbA.ToString(), whereStatement);
            }
            return string.Empty;
        }

        /// <summary>
        /// Produces the flag test on the temp table followed by one "c.K = a.K" per key, which
        /// correlates the delete's outer alias c with the staged row.
        /// </summary>
        private string GetRowFlagDeleteWhereStatement(RowFlagColumnSettings rowColumnSettings, string value,
            List<string> keysList)
        {
            var returnString = string.Empty;

            // String flags are quoted with single quotes doubled, so D'X becomes 'D''X'; any other
            // value type is inserted as given.
            if (rowColumnSettings.ValueType == typeof(string))
            {
                returnString = string.Format("a.{0} = '{1}'", rowColumnSettings.RowFlagColumn, value.Replace("'", "''"));
            }
            else
            {
                returnString = string.Format("a.{0} = {1}", rowColumnSettings.RowFlagColumn, value);
            }

            foreach (var key in keysList)
            {
                returnString += " and ";
                returnString += string.Format("c.{0} = a.{0}", key);
            }
            return returnString;
        }

        /// <summary>
        /// Same flag test without key correlation, used by the update and insert builders.
        /// </summary>
        private string GetRowFlagWhereStatement(RowFlagColumnSettings rowColumnSettings, string value)
        {
            if (rowColumnSettings.ValueType == typeof(string))
            {
                return string.Format("a.{0} = '{1}'", rowColumnSettings.RowFlagColumn, value.Replace("'", "''"));
            }

            return string.Format("a.{0} = {1}", rowColumnSettings.RowFlagColumn, value);
        }

        /// <summary>
        /// Keeps the first two dot-separated parts as owner.table, so "A.B.C" becomes "A.B"; a name
        /// without a dot is returned unchanged, spaces included.
        /// </summary>
        internal string FixTableNameWithSquareBrackets(string tableName)
        {
            if (tableName.Contains("."))
            {
                var owner = tableName.Split(new char[] { '.'});
                
                return string.Format("{0}.{1}", owner[0], owner[1]);

            }
            else
            {
                return string.Format("{0}", tableName);
            }
        }

        /// <summary>
        /// Builds an insert of all mapped columns from the temp table. Without a row flag it
        /// inserts only staged rows that have no live row with the same keys; with a flag it
        /// inserts staged rows whose flag equals InsertValue, with no key check.
        /// </summary>
        public string GetTempTableToLiveTableInsertStatement(string tableName, IList<ColumnMapping> columnMappings,
            bool enableIdentityInsert, RowFlagColumnSettings rowFlagColumnSettings = null)
        {
            var bInsertColumns = new StringBuilder(100);
            var cInsertColumns = new StringBuilder(100);
            // Reads the name set by CreateTempTable rather than recomputing it, so CreateTempTable
            // must run first on this instance.
            var tempTableName = TempTableName;
            var keysList = new List<string>();

            var insertStatement = "insert into " + FixTableNameWithSquareBrackets(tableName);

            // loop through each column mapping
            foreach (var mapping in columnMappings)
            {
                // Every non-ignored mapping, key or not, goes into the column list and the select
                // list in the same order, so the two lists line up.
                if (mapping.DestinationColumn != "<ignore>")
                {
                    // if sb holds something, seperate each entry with a comma
                    if ((bInsertColumns.Length > 0))
                    {
                        bInsertColumns.Append(",");
                        cInsertColumns.Append(",");
                    }

                    cInsertColumns.AppendFormat("a.{0}", mapping.DestinationColumn);
                    bInsertColumns.AppendFormat("{0}", mapping.DestinationColumn);

                    // if the column is a key then add it to the keys list
                    if (mapping.IsKey)
                        keysList.Add(mapping.DestinationColumn);
                }
            }

            // if we have columns in the stringbuilders the create sql
            if (bInsertColumns.Length > 0)
            {
                var whereStatement = string.Empty;
                var sqlText = string.Empty;

                if (rowFlagColumnSettings != null)
                {
                    if (!string.IsNullOrEmpty(whereStatement))
                        whereStatement += " and ";

                    whereStatement += GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.InsertValue);
                }
                else
                {
                    // For keys K1 and K2 this yields "b.K1 is null and b.K2 is null"; with no keys
                    // it is empty.
                    whereStatement = GetInsertKeysWhereStatement(keysList);
                }

                // if we have a where then create that string as well
                if (whereStatement.Length > 0)
                {
                    if (rowFlagColumnSettings == null)
                    {
                        // Anti-join: a left join to the live table leaves b's keys null where no
                        // live row matches, e.g. "insert into HR.EMP (ID,NAME) select a.ID,a.NAME
                        // from tmp a left join HR.EMP b on a.ID = b.ID where b.ID is null".
                        sqlText = string.Format("{0} ({1}) select {2} from {3} a left join {4} b on {5} where {6}", insertStatement, bInsertColumns.ToString(),
                        cInsertColumns.ToString(), GetTableWithoutSchema(tempTableName), FixTableNameWithSquareBrackets(tableName),
                        GetInsertKeysJoinStatement(keysList), whereStatement);
                    }
                    else
                    {
                        sqlText = string.Format("{0} ({1}) select {2} from {3} a where {4}", insertStatement, bInsertColumns.ToString(),
                        cInsertColumns.ToString(), GetTableWithoutSchema(tempTableName), whereStatement);
                    }
                }
                else
                {
                    // Reached only without a flag and without keys, so every staged row is
                    // inserted.
                    sqlText = string.Format("{0} ({1}) select {2} from {3} a", insertStatement, bInsertColumns.ToString(),
                        cInsertColumns.ToString(), GetTableWithoutSchema(tempTableName));
                }

                return sqlText;
            }

            return string.Empty;
        }

        /// <summary>
        /// Joins the per-key tests with " and "; an empty key list gives an empty string, which
        /// would leave an empty on clause.
        /// </summary>
        public string GetInsertKeysJoinStatement(List<string> keysList)
        {
            var keyStatement = string.Empty;
            foreach (var key in keysList)
            {
                if (keyStatement.Length > 0)
                    keyStatement += " and ";

                var keyStatementToAdd = GetKeyStatement(key);
                keyStatement += keyStatementToAdd;
            }
            return keyStatement;
        }

        /// <summary>
        /// Picks a key comparison from the cached metadata: nullable numeric keys are wrapped in
        /// NVL with 0, nullable listed large types are compared directly, other nullable keys use
        /// NVL with an empty string. Non-nullable keys, unknown columns, or no cache give a plain
        /// equality.
        /// </summary>
        private string GetKeyStatement(string key)
        {
            var keyStatement = string.Empty;
            if (mDestinationSchemaTable != null)
            {
                var rows = mDestinationSchemaTable.Select("COLUMN_NAME = '" + key.Replace("'", "''") + "'");
                if (rows != null && rows.Length > 0)
                {
                    var r = rows[0];
                    if (r["NULLABLE"].ToString() == "Y")
                    {
                        if (IsColumnNumeric(r["DATA_TYPE"].ToString()))
                        {
                            // For a nullable numeric ID this gives "NVL(a.ID, 0) = NVL(b.ID, 0)",
                            // so two null keys join each other, and a null key also joins a key of
                            // 0.
                            keyStatement = string.Format("NVL(a.{0}, 0) = NVL(b.{0}, 0)", key);
                        }
                        else if (IsColumnBinary(r["DATA_TYPE"].ToString()))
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
        /// Builds the "is null" tests on the live alias b that the insert's anti-join uses.
        /// </summary>
        public string GetInsertKeysWhereStatement(List<string> keysList)
        {
            var whereStatement = string.Empty;
            foreach (var key in keysList)
            {
                if (whereStatement.Length > 0)
                    whereStatement += " and ";

                var whereStatementToAdd = string.Format("b.{0} is null", key);
                whereStatement += whereStatementToAdd;
            }
            return whereStatement;
        }

        /// <summary>
        /// Same shape as the insert test but on alias a, the temp table's alias in this file's
        /// statements: "a.K1 is null and a.K2 is null".
        /// </summary>
        public string GetDeleteFromUpsertKeysWhereStatement(List<string> keysList)
        {
            var whereStatement = string.Empty;
            foreach (var key in keysList)
            {
                if (whereStatement.Length > 0)
                    whereStatement += " and ";

                var whereStatementToAdd = string.Format("a.{0} is null", key);
                whereStatement += whereStatementToAdd;
            }
            return whereStatement;
        }

        /// <summary>
        /// Builds a filter that is true when any listed column differs between staged row a and
        /// live row b, using the cached metadata to choose a null-aware test per type. The whole
        /// filter is then combined with the row-flag UpdateValue test when flag settings are given.
        /// </summary>
        public string GetColumnUpdateWhereStatement(List<ColumnMapping> updateColumns, OracleUpsertDestination.UpsertUpdateMethod updateMethod, RowFlagColumnSettings rowFlagColumnSettings)
        {
            var whereStatement = string.Empty;
            // BulkUpdate returns at once, before the row flag is considered, so the update gets no
            // where clause and rewrites every joined row.
            if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate)
            {
                return string.Empty;
            }

            foreach (var mapping in updateColumns)
            {
                // Throws if the metadata was never loaded, so CreateTempTable (through
                // GetTableColumnsSql) must run before this builder.
                if (mDestinationSchemaTable != null)
                {
                    var rows =
                        mDestinationSchemaTable.Select("COLUMN_NAME = '" + mapping.DestinationColumn.Replace("'", "''") + "'");
                    var whereColumnStatement = string.Empty;
                    if (rows != null && rows.Length > 0)
                    {
                        var r = rows[0];
                        if (r["NULLABLE"].ToString() == "Y")
                        {
                            if (IsColumnNumeric(r["DATA_TYPE"].ToString()))
                            {
                                // Nullable numbers are compared through NVL with 0, so a change
                                // from null to 0 or from 0 to null is not counted as a difference.
                                whereColumnStatement = string.Format("nvl(a.{0}, 0) <> nvl(b.{0}, 0)", mapping.DestinationColumn);
                            }
                            else if (IsColumnBinary(r["DATA_TYPE"].ToString()))
                            {
                                whereColumnStatement = string.Format("a.{0} <> b.{1}", mapping.DestinationColumn, mapping.DestinationColumn);
                            }
                            else if (IsColumnDate(r["DATA_TYPE"].ToString()))
                            {
                                // LastUpdateCompare only updates when the staged date is later, or
                                // the live date is null and the staged one is not; other modes
                                // treat any difference, including a change to or from null, as a
                                // change.
                                if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.LastUpdateCompare)
                                    whereColumnStatement = string.Format("a.{0} > b.{0} or a.{0} is not null and b.{0} is null", mapping.DestinationColumn);
                                else
                                    whereColumnStatement = string.Format("a.{0} <> b.{0} or a.{0} is null and b.{0} is not null or a.{0} is not null and b.{0} is null", mapping.DestinationColumn);
                            }
                            else
                            {
                                // As with keys, NVL(x,'') stays NULL in Oracle, so a change between
                                // a null and a non-null text value is tested explicitly.
                                whereColumnStatement = string.Format("a.{0} <> b.{0} or a.{0} is null and b.{0} is not null or a.{0} is not null and b.{0} is null", mapping.DestinationColumn);
                            }
                        }
                        else
                        {
                            // Non-nullable columns need no null handling, so a plain inequality is
                            // enough.
                            whereColumnStatement = string.Format("a.{0} <> b.{1}", mapping.DestinationColumn, mapping.DestinationColumn);
                        }
                    }

                    // Columns are OR'ed: one changed column is enough for the row to be updated.
                    if (whereStatement.Length > 0)
                        whereStatement += " or ";

                    whereStatement += whereColumnStatement;
                }
                else
                {
                    throw new Exception("Could not retrieve metadata from destination table. GetColumnUpdateWhereStatement");
                }
            }

            if (whereStatement.Length > 0)
            {
                // The parentheses keep the ORs from absorbing the row-flag AND that follows, e.g.
                // "(a.NAME <> b.NAME or a.AGE <> b.AGE) and a.FLAG = 'U'".
                whereStatement = string.Format("({0})", whereStatement);

                if (rowFlagColumnSettings != null)
                    whereStatement = whereStatement + " and " + GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue);
            }
            else if (rowFlagColumnSettings != null)
            {
                whereStatement += GetRowFlagWhereStatement(rowFlagColumnSettings, rowFlagColumnSettings.UpdateValue);
            }

            return whereStatement;
        }

        /// <summary>
        /// The last create statement built, exposed for logging; it is set before the statement
        /// runs, so it also holds a statement that failed.
        /// </summary>
        public string CreateTempTableStatement { get; private set; }

        /// <summary>
        /// Creates the staging table and its key structure. GetTableColumnsSql is called first
        /// because it also caches the destination metadata that the statement builders need; the
        /// name is then fixed, the table created, and the unique and primary key constraints
        /// copied. Without either, it throws unless onlyRunInserts is set.
        /// </summary>
        public void CreateTempTable(string tableName, List<ColumnMapping> columnMappings,
            RowFlagColumnSettings rowFlagColumnSettings = null, bool onlyRunInserts = false)
        {
            var sqlText = string.Empty;
            try
            {
                // Get the columns of the destination table
                var tableColumns = GetTableColumnsSql(tableName, columnMappings, rowFlagColumnSettings);


                // Write sql to create global temporary table
                _tempTableName = CreateTempTableName(tableName);

                // ON COMMIT PRESERVE ROWS keeps the staged rows across commits for the session, so
                // loading and merging can commit in between without losing them.
                sqlText = string.Format(CultureInfo.InvariantCulture,
                    "create GLOBAL TEMPORARY TABLE {0} ({1}) ON COMMIT PRESERVE ROWS",
                    _tempTableName, tableColumns);

                OnFireInformation(0, string.Empty, string.Format(CultureInfo.InvariantCulture, "Temp Table Script: {0}", sqlText));

                CreateTempTableStatement = sqlText;
                // The table must exist before the index and key steps, which add to TempTableName.
                Common.GetCommand(mConnectionManager, sqlText, mConn).ExecuteNonQuery();

                // Both steps run even when the first succeeds, so a table with both unique and
                // primary key constraints gets both on the temp table.
                var uniqueIndexAdded = CreateTempTableUniqueIndexes(tableName);
                var primaryKeyIndexAdded = CreatePrimaryKeyTableIndexes(tableName);

                // Without a unique index or key, the update's join view is not key-preserved;
                // insert-only runs do not need one.
                if (!uniqueIndexAdded && !primaryKeyIndexAdded && !onlyRunInserts)
                {
                    throw new Exception("Could not add the unique index or primary key index to the destination table because no unique indexes or primary key indexs are defined for '" +
                        tableName + "'");
                }
            }
            catch (Exception ex)
            {
                // Every failure in this method, including the missing-index case above, is
                // rethrown with its message and the create statement; the original exception
                // object is not kept.
                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not create temporary destination table: {0}. Statement was {1}", ex.Message, sqlText));
            }
        }

        public string DeleteTempTableStatement { get; private set; }

        /// <summary>
        /// Truncates and then drops the temp table, reporting the drop statement on failure.
        /// </summary>
        public void DeleteTempTable()
        {
            // A second call after a successful drop does nothing.
            if (_tempTableDeleted)
                return;

            var sqlText = string.Empty;

            try
            {

                // Oracle refuses to drop a global temporary table while the session still holds
                // rows in it, so the rows are truncated first.
                Common.GetCommand(mConnectionManager, string.Format("truncate TABLE {0}", _tempTableName), mConn).ExecuteNonQuery();
                sqlText = string.Format("drop TABLE {0}", _tempTableName);
                DeleteTempTableStatement = sqlText;
                Common.GetCommand(mConnectionManager, sqlText, mConn).ExecuteNonQuery();
                _tempTableDeleted = true;

            }
            catch (Exception ex)
            {
                // A failure leaves _tempTableDeleted false, so calling again retries both steps.
                throw new Exception(string.Format("Could not delete temporary destination table: {0}. Error was: {1}. Drop statement: {2}", _tempTableName, ex.Message, sqlText));
            }
        }

        /// <summary>
        /// Checks the data dictionary: true if the destination has any unique constraint, or
        /// failing that an enabled primary key. Nothing is created.
        /// </summary>
        internal bool DoesDestinationTableHaveUniqueIndexOrPrimaryKey(string tableName)
        {
            var tableOwner = string.Empty;
            var tableWithoutOwner = string.Empty;

            GetTableAndOwner(tableName, out tableWithoutOwner, out tableOwner);

            // Names are upper-cased to match how Oracle stores unquoted identifiers in the
            // dictionary, and single quotes are doubled before they are placed in the literal.
            var uniqueKeySql = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position " +
                                             "from all_constraints c " +
                                             "join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) " +
                                             "where c.constraint_type = 'U' " +
                                             "and c.table_name = '{0}' " +
                                             "and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA'))",
                tableWithoutOwner.ToUpper().Replace("'", "''"), tableOwner.ToUpper().Replace("'", "''"));

            var pkKeySql = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position " +
                                         "from all_constraints c " +
                                         "join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) " +
                                         "where c.constraint_type = 'P' " +
                                         "and c.status = 'ENABLED' " +
                                         "and c.table_name = '{0}' " +
                                         "and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA'))",
                tableWithoutOwner.ToUpper().Replace("'", "''"), tableOwner.ToUpper().Replace("'", "''"));

            // The primary key query runs only when no unique constraint row is found.
            var dt = GetDataTableFromBulkCopyWrapper(uniqueKeySql);
            if (dt == null || dt.Rows.Count == 0)
            {
                dt = GetDataTableFromBulkCopyWrapper(pkKeySql);
                if (dt == null || dt.Rows.Count == 0)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Runs a text query and returns the first result table, or null when the fill yields no
        /// table; the adapter comes from BulkCopyWrapper for this connection.
        /// </summary>
        private DataTable GetDataTableFromBulkCopyWrapper(string statement)
        {

            var cmd = Common.GetCommand(mConnectionManager, statement, mConn);
            cmd.CommandType = CommandType.Text;
            var helper = new BulkCopyWrapper(mConn);
            var adapter = helper.CreateNewNewDataAdapter(cmd);
            var ds = new DataSet();
            adapter.Fill(ds);

            if (ds.Tables.Count > 0)
            {
                return ds.Tables[0];
            }

            return null;
        }

        /// <summary>
        /// Copies each unique constraint of the destination onto the temp table as a unique index
        /// and returns true when at least one was created. Errors are rethrown with the table name.
        /// </summary>
        private bool CreateTempTableUniqueIndexes(string tableName)
        {
            try
            {
                var tableOwner = string.Empty;
                var tableWithoutOwner = string.Empty;

                GetTableAndOwner(tableName, out tableWithoutOwner, out tableOwner);

                // The ordering by constraint name and then position groups each constraint's
                // columns together in key order, which the loop below depends on.
                var uniqueKeySql = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position " +
                                                 "from all_constraints c " +
                                                 "join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) " +
                                                 "where c.constraint_type = 'U' " +
                                                 "and c.table_name = '{0}' " +
                                                 "and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA')) " +
                                                 "order by cc.constraint_name, cc.position",
                    tableWithoutOwner.ToUpper().Replace("'", "''"), tableOwner.ToUpper().Replace("'", "''"));

                OnFireInformation(0, string.Empty, string.Format("Query To Get Unique Constraints: {0}", uniqueKeySql));
                var uniqueConstraintsDt = GetDataTableFromBulkCopyWrapper(uniqueKeySql);

                var constraintName = string.Empty;
                var ixUnions = string.Empty;
                // Rows are ordered by constraint and then position, so each constraint's rows
                // arrive grouped for the name-change test.
                if (uniqueConstraintsDt.Rows.Count > 0)
                {
                    foreach (DataRow r in uniqueConstraintsDt.Rows)
                    {
                        // A new constraint name closes and runs the previous create-index
                        // statement before starting the next one.
                        if (r["constraint_name"].ToString() != constraintName)
                        {
                            if (!string.IsNullOrEmpty(ixUnions))
                            {
                                ixUnions += ")";
                                Common.GetCommand(mConnectionManager, ixUnions, mConn).ExecuteNonQuery();
                            }

                            // The index name is cut at 30 characters for the Oracle identifier
                            // limit. Substring(0, 30) needs at least 30 characters; because the
                            // 32-digit GUID is appended, the name always gets there.
                            var ixName = string.Format("ix{0}_{1}", IndexRebuilds.Count, _tableGuid.ToString().Replace("-", "")).Substring(0, 30);
                            constraintName = r["constraint_name"].ToString();
                            // The name includes IndexRebuilds.Count, which grows by one per
                            // constraint here, so the first index starts "ix0_" and the second
                            // "ix1_", keeping the 30-character names distinct.
                            IndexRebuilds.Add(string.Format(CultureInfo.InvariantCulture, "drop index {0}", ixName));
                            ixUnions = string.Format("create unique index {0} on {1} (", ixName, TempTableName);
                        }

                        // Positions start at 1, so a comma goes before every column except the
                        // first of each constraint.
                        if (Convert.ToInt32(r["position"]) > 1)
                        {
                            ixUnions += ",";
                        }

                        ixUnions += r["column_name"].ToString();
                    }
                    if (!string.IsNullOrEmpty(ixUnions))
                    {
                        ixUnions += ")";
                        // Only the last statement is run here; earlier ones were run when the
                        // constraint name changed.
                        IndexRebuilds.Add(ixUnions);
                        OnFireInformation(0, string.Empty, string.Format("Unique Index Creation Script: {0}", ixUnions));

                        var ix = Common.GetCommand(mConnectionManager, ixUnions, mConn);
                        ix.ExecuteNonQuery();

                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Could not create unique index for destination table '{0}'. Error was: '{1}'", tableName, ex.Message));
            }
        }

        /// <summary>
        /// Copies the destination's enabled primary key onto the temp table as a primary key
        /// constraint; returns true when one was added.
        /// </summary>
        private bool CreatePrimaryKeyTableIndexes(string tableName)
        {
            try
            {
                var tableOwner = string.Empty;
                var tableWithoutOwner = string.Empty;

                GetTableAndOwner(tableName, out tableWithoutOwner, out tableOwner);

                // Ordering by position alone is enough because a table has at most one primary
                // key, so all rows belong to one constraint.
                var keySql = string.Format("select cc.owner, cc.constraint_name, cc.column_name, cc.position " +
                                           "from all_constraints c " +
                                           "join all_cons_columns cc on (c.owner = cc.owner and c.constraint_name = cc.constraint_name) " +
                                           "where c.constraint_type = 'P' " +
                                           "and c.status = 'ENABLED' " +
                                           "and c.table_name = '{0}' " +
                                           "and c.owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA')) " +
                                           "order by cc.position",
                    tableWithoutOwner.ToUpper().Replace("'", "''"), tableOwner.ToUpper().Replace("'", "''"));


                OnFireInformation(0, string.Empty, string.Format("Query To Get Primary Key Constraints: {0}", keySql));

                var primaryKeyConstraintsDt = GetDataTableFromBulkCopyWrapper(keySql);

                var constraintName = string.Empty;
                var pkStatement = string.Empty;
                //all_constraints.constraint_type

                //           C (check constraint on a table) 
                //           P (primary key)
                //           R (referential integrity)
                //           U (unique key)
                //           V (with check option, on a view) 
                //           O (with read only, on a view)
                if (primaryKeyConstraintsDt.Rows.Count > 0)
                {
                    foreach (DataRow r in primaryKeyConstraintsDt.Rows)
                    {
                        if (r["constraint_name"].ToString() != constraintName)
                        {
                            if (!string.IsNullOrEmpty(pkStatement))
                            {
                                pkStatement += ")";
                                Common.GetCommand(mConnectionManager, pkStatement, mConn).ExecuteNonQuery();
                            }

                            // This is the same 30-character cut as for unique indexes.
                            var pkName = string.Format("pk_{0}", _tableGuid.ToString().Replace("-", "")).Substring(0, 30);

                            constraintName = r["constraint_name"].ToString();
                            // The temp table is altered in place, using the name fixed by
                            // CreateTempTable; "pk_" plus the GUID cut to 30 characters is the
                            // constraint name.
                            pkStatement = string.Format("alter table {1} add constraint {0} primary key (", pkName, TempTableName);
                        }

                        if (Convert.ToInt32(r["position"]) > 1)
                        {
                            pkStatement += ",";
                        }

                        pkStatement += r["column_name"].ToString();
                    }

                    // Unlike unique indexes, the primary key statement is not added to
                    // IndexRebuilds.
                    if (!string.IsNullOrEmpty(pkStatement))
                    {
                        pkStatement += ")";

                        var pk = Common.GetCommand(mConnectionManager, pkStatement, mConn);

                        OnFireInformation(0, string.Empty, string.Format("Primary Key Creation Script: {0}", pkStatement));
                        pk.ExecuteNonQuery();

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
        /// Splits "HR.EMPLOYEES" into owner HR and table EMPLOYEES; only the first two
        /// dot-separated parts are used.
        /// </summary>
        public void GetTableAndOwner(string tableName, out string tableWithoutOwner, out string tableOwner)
        {
            if (tableName.Contains("."))
            {
                var owner = tableName.Split(new char[] { '.' });
                tableOwner = owner[0];
                tableWithoutOwner = owner[1];
            }
            else
            {
                // With no owner, the metadata queries fall back to the session's current schema.
                tableOwner = string.Empty;
                // Spaces become underscores only when there is no owner, so "MY TABLE" is looked
                // up as MY_TABLE.
                tableWithoutOwner = tableName.Replace(" ", "_");
            }

        }


        /// <summary>
        /// Returns everything after the first dot, so "HR.EMP" gives "EMP" and "A.B.C" gives "B.C";
        /// without a dot, spaces become underscores.
        /// </summary>
        public string GetTableWithoutSchema(string tableName)
        {
            if (tableName.Contains("."))
            {
                return tableName.Substring(tableName.IndexOf(".") + 1);

            }
            else
            {
                return tableName.Replace(" ", "_");
            }
        }

        /// <summary>
        /// Reads all_tab_columns rows for the table in the given owner or the session's current
        /// schema, and throws when no columns are found, so a missing or inaccessible table fails
        /// here.
        /// </summary>
        private DataTable GetTableDefinition(string tableName)
        {
            var tableOwner = string.Empty;
            var tableWithoutOwner = string.Empty;

            GetTableAndOwner(tableName, out tableWithoutOwner, out tableOwner);

            // Upper-casing and quote doubling follow the same rule as the constraint queries.
            var cmd = Common.GetCommand(mConnectionManager, string.Format("select * from all_tab_columns where table_name = '{0}' and owner = nvl('{1}', sys_context('USERENV', 'CURRENT_SCHEMA'))",
                tableWithoutOwner.ToUpper().Replace("'", "''"), tableOwner.ToUpper().Replace("'", "''")), mConn);
            cmd.CommandType = CommandType.Text;
            var helper = new BulkCopyWrapper(mConn);
            var adapter = helper.CreateNewNewDataAdapter(cmd);
            var ds = new DataSet();
            adapter.Fill(ds);

            if (ds.Tables[0] != null && ds.Tables[0].Rows.Count > 0)
            {
                return ds.Tables[0];
            }

            throw new Exception("Could not retrieve the metadata of destination table " + tableName + ".");
        }

        /// <summary>
        /// Returns the destination's column names in dictionary order, or an empty list when there
        /// is no connection; any lookup failure is rethrown with the table name.
        /// </summary>
        public List<string> GetColumnsFromTable(string tableName)
        {
            var returnList = new List<string>();

            if (mConn != null)
            {
                try
                {
                    var destinationColumns = GetTableDefinition(tableName);
                    if (destinationColumns != null)
                    {
                        foreach (DataRow dr in destinationColumns.Rows)
                        {
                            returnList.Add(dr["COLUMN_NAME"].ToString());
                        }
                    }
                    else
                    {
                        throw new Exception("Could not retrieve a the metadata of destination table " + tableName + ".");
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception(string.Format("An error occurred while trying to retrieve the table columns for the destination table {0}. Error was : {1}",
                        tableName, ex.Message));
                }
            }
            return returnList;
        }

        /// <summary>
        /// Builds the column list of the temp table from the destination's full definition, mapped
        /// or not, so the temp table has every live column. As a side effect it stores the metadata
        /// in mDestinationSchemaTable for the key and change tests.
        /// </summary>
        public string GetTableColumnsSql(string tableName, List<ColumnMapping> columnMappings,
            RowFlagColumnSettings rowFlagColumnSettings = null)
        {
            var structStatement = new StringBuilder(100);

            if (mConn != null)
            {
                try
                {
                    var destinationColumns = GetTableDefinition(tableName);
                    var foundRowFlagColumn = false;

                    if (destinationColumns != null)
                    {
                        // This assignment is what later statement builders rely on; it happens
                        // before the loop, so it is set even if a later row fails.
                        mDestinationSchemaTable = destinationColumns;
                        foreach (DataRow dr in destinationColumns.Rows)
                        {
                            // if sb holds something, seperate each entry with a comma  
                            if (structStatement.Length > 0)
                                structStatement.Append(",\n");

                            // add the destination table's columns
                            var column_Null = "";
                            // Nullability is copied, so a staged row with null in a not-null
                            // column fails on load rather than on merge.
                            if (dr["NULLABLE"].ToString() == "N")
                                column_Null = "not null";

                            // Each entry is name, type, size, an empty collation slot and the
                            // not-null marker, e.g. "AMOUNT NUMBER (10,2)  not null  ", separated
                            // by a comma and a newline.
                            structStatement.AppendFormat("{0} {1} {2} {3} {4} {5} ",
                                dr["COLUMN_NAME"].ToString(), // column name
                                dr["DATA_TYPE"].ToString(), // data type
                                GetLengthPrecisionAndScale(dr) ,
                                GetCollationForColumn(dr), // collation
                                column_Null, // is nullable
                                string.Empty
                                );

                            // Did we match the row flag column name
                            if (rowFlagColumnSettings != null && !string.IsNullOrEmpty(rowFlagColumnSettings.RowFlagColumn)
                                && dr["COLUMN_NAME"].ToString() == rowFlagColumnSettings.RowFlagColumn)
                            {
                                foundRowFlagColumn = true;
                            }

                        }

                        // If we have a flag column and didn't find it's column above, add it here
                        if (rowFlagColumnSettings != null && !string.IsNullOrEmpty(rowFlagColumnSettings.RowFlagColumn)
                            && !foundRowFlagColumn)
                        {
                            if (structStatement.Length > 0)
                                structStatement.Append(",\n");


                            // A flag column missing from the destination is added as nullable
                            // varchar2(50) for string flags and number otherwise, so it exists
                            // only in the temp table.
                            var rowFlagDataType = "number";
                            if (rowFlagColumnSettings.ValueType == typeof(string))
                            {
                                rowFlagDataType = "varchar2 (50)";
                            }



                            structStatement.AppendFormat("{0} {1} {2} {3} {4} {5} ",
                                    rowFlagColumnSettings.RowFlagColumn, // column name
                                    rowFlagDataType, // data type
                                    string.Empty,
                                    string.Empty, // collation
                                    "null", // is nullable
                                    string.Empty);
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
            return structStatement.ToString();
        }

        /// <summary>
        /// Types treated as numeric when choosing NVL with 0 for key joins and change tests; the
        /// match ignores case.
        /// </summary>
        private bool IsColumnNumeric(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "NUMBER":
                case "NUMERIC":
                case "DECIMAL":
                case "DEC":
                case "FLOAT":
                case "BINARY_FLOAT":
                case "BINARY_DOUBLE":
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Types that get a plain equality or inequality instead of NVL in key joins and change
        /// tests.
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
        /// DATE or any type containing TIMESTAMP, such as "TIMESTAMP(6) WITH TIME ZONE", counts as
        /// a date for the LastUpdateCompare rule.
        /// </summary>
        private bool IsColumnDate(string columnType)
        {
            switch (columnType.ToUpper())
            {
                case "DATE":
                    return true;
            }
            if (columnType.ToUpper().Contains("TIMESTAMP"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// True when a mapping names the column and is not marked "&lt;ignore&gt;"; comparison is
        /// case-sensitive.
        /// </summary>
        private bool IsColumnMapped(string columnName, List<ColumnMapping> columnMappings)
        {
            foreach (var mapping in columnMappings)
            {
                if (mapping.DestinationColumn == columnName && mapping.DestinationColumn != "<ignore>")
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Builds the size suffix for a column definition from all_tab_columns values, or an empty
        /// string for types that take none, such as DATE or CLOB.
        /// </summary>
        private string GetLengthPrecisionAndScale(DataRow dr)
        {

            var returnString = "({0})";
            switch (dr["DATA_TYPE"].ToString().ToUpper())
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
                        if (!Convert.IsDBNull(dr["CHAR_USED"]))
                        {
                            returnString = "({0} {1})";
                            // With CHAR_USED present, length semantics are written out:
                            // DATA_LENGTH 100 with C gives "(100 CHAR)", and any other value gives
                            // "(100 BYTE)".
                            return string.Format(returnString, dr["DATA_LENGTH"], dr["CHAR_USED"].ToString() == "C" ? "CHAR" : "BYTE");
                        }

                        return string.Format(returnString, dr["DATA_LENGTH"]);
                    }
                    break;
                case "NVARCHAR2":
                    if (!Convert.IsDBNull(dr["DATA_LENGTH"]))
                    {
                        // NVARCHAR2 lengths cannot use CHAR or BYTE qualifiers, so only the
                        // CHAR_LENGTH is written.
                        return string.Format(returnString, dr["CHAR_LENGTH"]);
                    }
                    break;
                case "DECIMAL":
                case "DEC":
                case "NUMBER":
                case "NUMERIC":
                    if (!Convert.IsDBNull(dr["DATA_PRECISION"]))
                    {
                        // Precision 10 and scale 2 give "(10,2)"; a NUMBER without precision gets
                        // no suffix and stays unconstrained.
                        return string.Format(returnString, dr["DATA_PRECISION"] + "," + dr["DATA_SCALE"]);
                    }
                    break;
                case "FLOAT":
                    if (!Convert.IsDBNull(dr["DATA_PRECISION"]))
                    {
                        // FLOAT takes only a precision, e.g. "(126)".
                        return string.Format(returnString, dr["DATA_PRECISION"]);
                    }
                    break;
                default:
                    return string.Empty;
            }
            return string.Empty;
        }

        /// <summary>
        /// Always returns an empty string.
        /// </summary>
        private string GetConstraintForColumn(DataRow dr)
        {
            return string.Empty;
        }
        /// <summary>
        /// Always returns an empty string, so the collation slot in every column definition is
        /// blank.
        /// </summary>
        private string GetCollationForColumn(DataRow dr)
        {
            return string.Empty;
        }


    }
}
