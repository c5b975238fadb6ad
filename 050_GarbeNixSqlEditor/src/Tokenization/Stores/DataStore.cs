/*
 * Models one table-like source or target in a parsed SQL statement, with its alias, identifier,
 * columns and owning server and database, and resolves multi-part identifiers against it. Matching
 * is split into two checks, _serverAndDatabaseApply and _schemaAndObjectNameApply, and
 * ObjectPartsApply and _getColumn both require both checks to pass. GetColumn splits an identifier
 * into parts and tries each placement of column and optional CLR member, reading from the right.
 * When the object name matches but the column is not known, it falls back to a speculative column.
 * SimpleName is computed once and cached.
 */
using ActiproSoftware.Text;
using Garvibex.SchemaEngine.SchemaElements;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.SchemaHandling;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.SqlEditor.Tokenization.Stores
{
    public class DataStore
    {
        /// <summary>
        /// Cache for SimpleName, where null means not yet computed. Later changes to Alias,
        /// Identifier or AssociatedEntry do not reset it.
        /// </summary>
        private string _simpleName;

        /// <summary>
        /// The constructor removes enclosing delimiters from the alias, but a value assigned
        /// through this setter is stored as given.
        /// </summary>
        public string Alias { get; set; }

        /// <summary>
        /// The alias wins over the identifier. With neither set, the result is an empty string
        /// rather than null.
        /// </summary>
        public string EffectiveName
        {
            get
            {
                if (!string.IsNullOrEmpty(Alias))
                    return Alias;

                return !string.IsNullOrEmpty(Identifier)
                    ? Identifier
                    : string.Empty;
            }
        }
        public string Identifier { get; set; }
        public bool IdentifierPrefixable { get; private set; }
        public IList<DataStoreColumn> Columns { get; private set; }
        public RecursiveTokenStore Source { get; private set; }
        public DataStore PivotableDataStore { get; set; }
        public RecursiveTokenStore ColumnNameSource { get; private set; }
        public DataStoreType StoreType { get; set; }

        /// <summary>
        /// True when the store type is in the categorizer's source set and the source token is not
        /// an alias. A null Source counts as not an alias, because null compares unequal to Alias.
        /// </summary>
        public bool IsSourceType => Source?.WordType != TokenWordType.Alias && StoreType.IsSourceType();

        public bool IsPivoted { get; set; }

        /// <summary>
        /// Pivoted stores are never usable. Source types count unless they are insert or OUTPUT
        /// INTO targets. Subqueries and MERGE source subqueries count unless their source token is
        /// a CTE subquery, and every other type is not usable.
        /// </summary>
        public bool IsUsableDataStore
        {
            get
            {
                if (IsPivoted)
                    return false;
                if (IsSourceType && StoreType != DataStoreType.InsertTarget && StoreType != DataStoreType.OutputIntoTarget)
                    return true;

                if (StoreType == DataStoreType.SubQuery || StoreType == DataStoreType.MergeSourceSubQuery)
                    return Source.WordType != TokenWordType.CteSubQuery;

                return false;
            }
        }

        /// <summary>
        /// The name is resolved in this order: the alias, then the identifier when it has no dot or
        /// brackets, then the associated schema entry's object name, then the last part of the
        /// split identifier. The first result found is cached.
        /// </summary>
        public string SimpleName
        {
            get
            {
                if (_simpleName != null)
                    return _simpleName;

                if (!string.IsNullOrEmpty(Alias))
                {
                    _simpleName = Alias;
                    return Alias;
                }

                if (!string.IsNullOrEmpty(Identifier))
                {
                    if (Identifier.IndexOfAny(new[] { '.', '[', ']' }) < 0)
                    {
                        _simpleName = Identifier;
                        return Identifier;
                    }
                }

                if (AssociatedEntry != null)
                {
                    _simpleName = AssociatedEntry.ObjectName;
                    return _simpleName;
                }

                // Only the final part, the object name, is kept, so dbo.Orders gives Orders.
                var parts = Identifier.SplitToSqlIdentifierParts();
                _simpleName = parts[parts.Length - 1];
                
                return _simpleName;
            }
        }

        /// <summary>
        /// Variables, whose names start with @, are returned unchanged. Other names are rebuilt as
        /// SQL identifiers, delimited only where needed when onlyDelimitWhenNecessary is set and
        /// fully otherwise. An empty effective name gives an empty string.
        /// </summary>
        public string InsertableName(bool onlyDelimitWhenNecessary)
        {
            var name = EffectiveName;

            if (!string.IsNullOrEmpty(name))
            {
                if (name[0] == '@')
                    return name;

                if (onlyDelimitWhenNecessary)
                    return name.ReconstituteSqlIdentifierWithNoDelimitation();

                return name.ReconstituteSqlIdentifier();
            }

            return string.Empty;
        }

        /// <summary>
        /// A store whose column names are not tied to a store of their own.
        /// </summary>
        public DataStore(string identifier, string alias, bool identifierPrefixable, DataStoreType type, RecursiveTokenStore source)
            : this(identifier, alias, identifierPrefixable, type, source, null)
        {
        }

        /// <summary>
        /// Every store starts as coming from the primary container, with an empty column list. That
        /// list can only be filled through the list itself, because the Columns setter is private.
        /// </summary>
        public DataStore(string identifier, string alias, bool identifierPrefixable, DataStoreType type, RecursiveTokenStore source, RecursiveTokenStore columnNameSource)
        {
            IsFromPrimaryContainer = true;
            Columns = new List<DataStoreColumn>();
            Identifier = identifier;
            Alias = alias.RemoveEnclosingDelimiters();
            IdentifierPrefixable = identifierPrefixable;
            Source = source;
            ColumnNameSource = columnNameSource;
            StoreType = type;
        }

        public string Server { get; set; }
        public string Database { get; set; }
        /// <summary>
        /// When false, an identifier that names neither a server nor a database never matches this
        /// store in _serverAndDatabaseApply.
        /// </summary>
        public bool IsFromPrimaryContainer { get; set; }

        public SysEntry AssociatedEntry { get; set; }

        /// <summary>
        /// An empty server or database in the identifier matches any value, while a part that is
        /// given must equal Server or Database, ignoring case. For example, with Database set to
        /// Sales, an identifier database of sales matches and Hr does not. A bare object name equal
        /// to the alias matches at once. A store outside the primary container needs a server or a
        /// database to be named.
        /// </summary>
        private bool _serverAndDatabaseApply(string server, string database, string schema, string objectName)
        {
            //if our alias is the object name, we can skip this
            if (string.IsNullOrEmpty(schema) && string.Equals(objectName, Alias, StringComparison.OrdinalIgnoreCase))
                return true;

            var noServer = string.IsNullOrEmpty(server);
            var noDatabase = string.IsNullOrEmpty(database);

            if (!IsFromPrimaryContainer && noServer && noDatabase)
                return false;

            var seversApply = noServer || string.Equals(server, Server, StringComparison.OrdinalIgnoreCase);
            var databasesApply = noDatabase || string.Equals(database, Database, StringComparison.OrdinalIgnoreCase);

            return seversApply && databasesApply;
        }

        /// <summary>
        /// An identifier with neither schema nor object name matches any store, and so does a bare
        /// name equal to the alias. Once an alias exists, only that alias can match. Otherwise the
        /// object name must equal the identifier's last part and, when a schema is given, the
        /// schema must equal the part before it. For example, Identifier dbo.Orders matches object
        /// Orders with schema dbo or with no schema, but not sales.Orders.
        /// </summary>
        private bool _schemaAndObjectNameApply(string schema, string objectName)
        {
            var isNoSchema = string.IsNullOrEmpty(schema);

            if (isNoSchema && string.IsNullOrEmpty(objectName))
                return true;

            if (isNoSchema && string.Equals(objectName, Alias, StringComparison.OrdinalIgnoreCase))
                return true;

            //if we have an alias Identifier by itself will never match an object name
            if (!string.IsNullOrEmpty(Alias))
                return false;

            if (!string.IsNullOrEmpty(Identifier))
            {
                var parts = Identifier.SplitToSqlIdentifierParts();
                var name = parts[parts.Length - 1];
                var dbSchema = string.Empty;

                // With a one-part identifier, dbSchema stays empty, so any schema that is given
                // fails to match.
                if (parts.Length > 1)
                    dbSchema = parts[parts.Length - 2];

                var objectMatches = string.Equals(objectName, name, StringComparison.OrdinalIgnoreCase);

                var schemaMatches = true;

                if (!isNoSchema)
                    schemaMatches = string.Equals(schema, dbSchema, StringComparison.OrdinalIgnoreCase);

                return objectMatches && schemaMatches;
            }

            return false;
        }

        /// <summary>
        /// The last part is read as a column and ignored, and only the parts before it are checked.
        /// For a.b.c, schema a and object b are tested.
        /// </summary>
        public bool IdentifierApplies(string identifier)
        {
            string server, database, schema, objectName;
            SplitToColumns(identifier, out server, out database, out schema, out objectName, out _);

            return ObjectPartsApply(server, database, schema, objectName);
        }

        /// <summary>
        /// Here the last two parts are read as column and method, so x.Col.Method tests only object
        /// x.
        /// </summary>
        public bool IdentifierAppliesWithMethod(string identifier)
        {
            string server, database, schema, objectName;
            SplitToColumnsWithMethod(identifier, out server, out database, out schema, out objectName, out _,
                out _);

            return ObjectPartsApply(server, database, schema, objectName);
        }

        /// <summary>
        /// The identifier is resolved with an empty text range, and only a known, non-speculative
        /// column gives true. The output is the column name, delimited as requested, followed by a
        /// dot and the member name when the identifier ended in a CLR member of an assembly-typed
        /// column.
        /// </summary>
        public bool GetColumnAndMethodName(string identifier, ISchemaBroker broker, out string columnAndMethodName, bool onlyDelimitWhenNecessary)
        {
            ClrMemberSysEntry member;

            var column = GetColumn(identifier, new TextRange(0, 0), out member, out _, broker);

            if (column != null && !column.IsSpeculative)
            {
                if (member != null)
                {
                    columnAndMethodName = column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary) + "." + member.ObjectName;
                    return true;
                }
                else
                {
                    columnAndMethodName = column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary);
                    return true;
                }
            }

            columnAndMethodName = string.Empty;

            return false;
        }

        /// <summary>
        /// Parts are assigned from the right: the last part is always the column, then object,
        /// schema, database and server, with missing leading parts left empty. For example,
        /// db.dbo.T.Col gives database db, schema dbo, object T and column Col. With more than five
        /// parts, only the last five are used.
        /// </summary>
        public static void SplitToColumns(string tokenStoreText, out string server, out string database, out string schema,
            out string objectName, out string columnName)
        {
            var parts = tokenStoreText.SplitToSqlIdentifierParts();

            var len = parts.Length;

            if (len > 4)
            {
                server = parts[len - 5];
                database = parts[len - 4];
                schema = parts[len - 3];
                objectName = parts[len-2];
                columnName = parts[len - 1];
            }
            else if (len > 3)
            {
                server = string.Empty;
                database = parts[0];
                schema = parts[1];
                objectName = parts[2];
                columnName = parts[3];

            }
            else if (len > 2)
            {
                server = string.Empty;
                database = string.Empty;
                schema = parts[0];
                objectName = parts[1];
                columnName = parts[2];

            }
            else if (len > 1)
            {
                server = string.Empty;
                database = string.Empty;
                schema = string.Empty;
                objectName = parts[0];
                columnName = parts[1];
            }
            else
            {
                //could be just the column
                server = string.Empty;
                database = string.Empty;
                schema = string.Empty;
                objectName = string.Empty;
                columnName = parts[0];
            }
        }

        /// <summary>
        /// This is the same right-to-left split with a method name as the extra last part.
        /// T.Col.Method gives object T, column Col and method Method, and a single part is read as
        /// the method alone.
        /// </summary>
        public static void SplitToColumnsWithMethod(string tokenStoreText, out string server, out string database, out string schema,
            out string objectName, out string columnName, out string methodName)
        {
            var parts = tokenStoreText.SplitToSqlIdentifierParts();

            var len = parts.Length;

            if (len > 5)
            {
                server = parts[len - 6];
                database = parts[len - 5];
                schema = parts[len - 4];
                objectName = parts[len - 3];
                columnName = parts[len - 2];
                methodName = parts[len - 1];
            }
            else if (len > 4)
            {
                server = string.Empty;
                database = parts[0];
                schema = parts[1];
                objectName = parts[2];
                columnName = parts[3];
                methodName = parts[4];
            }
            else if (len > 3)
            {
                server = string.Empty;
                database = string.Empty;
                schema = parts[0];
                objectName = parts[1];
                columnName = parts[2];
                methodName = parts[3];

            }
            else if (len > 2)
            {
                server = string.Empty;
                database = string.Empty;
                schema = string.Empty;
                objectName = parts[0];
                columnName = parts[1];
                methodName = parts[2];
            }
            else if (len > 1)
            {
                server = string.Empty;
                database = string.Empty;
                schema = string.Empty;
                objectName = string.Empty;
                columnName = parts[0];
                methodName = parts[1];
            }
            else
            {
                server = string.Empty;
                database = string.Empty;
                schema = string.Empty;
                objectName = string.Empty;
                columnName = string.Empty;
                methodName = parts[0];
            }
        }

        /// <summary>
        /// The column name is matched ignoring case, and the first hit is returned through
        /// InheritColumn, tied to this store, the full identifier and the range. When nothing
        /// matches, the result is null.
        /// </summary>
        public DataStoreColumn GetColumn(string columnName, string identifier, TextRange expressionRange)
        {
            return Columns.Where(dsc => string.Equals(dsc.ColumnName, columnName, StringComparison.OrdinalIgnoreCase)).Select(dsc => DataStoreColumn.InheritColumn(identifier, dsc, expressionRange, this)).FirstOrDefault();
        }

        /// <summary>
        /// For each part count, the method first reads the final part as a CLR member of an
        /// assembly-typed column one place to its left, and otherwise reads the final part as the
        /// column. If an assembly-typed column is found but the member is not, the result is null
        /// with no fallback. tableQualified is false only for one part or for column.member. Null
        /// or empty input gives null.
        /// </summary>
        internal DataStoreColumn GetColumn(string identifier, TextRange expressionRange, out ClrMemberSysEntry member, out bool tableQualified, ISchemaBroker broker)
        {
            if (string.IsNullOrEmpty(identifier))
            {
                member = null;
                tableQualified = false;
                return null;
            }

            var parts = identifier.SplitToSqlIdentifierParts();

            var len = parts.Length;

            switch (len)
            {
                case 1://this is a column, or a variation of "me"
                    member = null;
                    tableQualified = false;
                    return GetColumn(parts[0], identifier, expressionRange);
                // Two parts are either column.member or object.column. For example, with an
                // assembly-typed column Geo, Geo.STX gives Geo with member STX; otherwise T.Col is
                // read as object T and column Col.
                case 2:
                    var maybeMe = GetColumn(parts[0], identifier, expressionRange);

                    //if it is an assembly we might have two parts only because of a method name
                    if (maybeMe != null && maybeMe.IsAssemblyType(broker))
                    {
                        tableQualified = false;
                        member = maybeMe.GetMember(parts[1], broker);
                        return member != null ? maybeMe : null;
                    }

                    member = null;
                    tableQualified = true;
                    return this._getColumn(string.Empty, string.Empty, string.Empty, parts[0], parts[1], identifier, expressionRange);
                // Three parts: object.column.member is tried before schema.object.column.
                case 3:
                    tableQualified = true;
                    var maybeThis = this._getColumn(string.Empty, string.Empty, string.Empty, parts[0], parts[1], identifier, expressionRange);

                    //if it is an assembly we might have two parts only because of a method name
                    if (maybeThis != null && maybeThis.IsAssemblyType(broker))
                    {
                        member = maybeThis.GetMember(parts[2], broker);
                        return member != null ? maybeThis : null;
                    }

                    member = null;
                    return _getColumn(string.Empty, string.Empty, parts[0], parts[1], parts[2], identifier, expressionRange);
                // Four parts: schema.object.column.member is tried before
                // database.schema.object.column.
                case 4:
                    tableQualified = true;
                    var maybeThat = this._getColumn(string.Empty, string.Empty, parts[0], parts[1], parts[2], identifier, expressionRange);

                    //if it is an assembly we might have two parts only because of a method name
                    if (maybeThat != null && maybeThat.IsAssemblyType(broker))
                    {
                        member = maybeThat.GetMember(parts[3], broker);
                        return member != null ? maybeThat : null;
                    }

                    member = null;
                    return _getColumn(string.Empty, parts[0], parts[1], parts[2], parts[3], identifier, expressionRange);
                // Five parts: database.schema.object.column.member is tried before the fully
                // qualified server.database.schema.object.column.
                case 5:
                    tableQualified = true;
                    var columnOrVar = this._getColumn(string.Empty, parts[0], parts[1], parts[2], parts[3], identifier, expressionRange);

                    //if it is an assembly we might have two parts only because of a method name
                    if (columnOrVar != null && columnOrVar.IsAssemblyType(broker))
                    {
                        member = columnOrVar.GetMember(parts[4], broker);
                        return member != null ? columnOrVar : null;
                    }

                    member = null;
                    return _getColumn(parts[0], parts[1], parts[2], parts[3], parts[4], identifier, expressionRange);
                // With six or more parts, the first five name server through column and the sixth
                // must be a member; any later parts are not read. Without a member, the result is
                // null.
                default:
                    tableQualified = true;

                    var three = this._getColumn(parts[0], parts[1], parts[2], parts[3], parts[4], identifier, expressionRange);

                    //if it is an assembly we might have two parts only because of a method name
                    if (three != null && three.IsAssemblyType(broker))
                    {
                        member = three.GetMember(parts[5], broker);
                    }
                    else
                    {
                        member = null;
                    }

                    return member != null ? three : null;
            }
        }

        /// <summary>
        /// Server and database are checked first, then schema and object name, and both checks must
        /// pass.
        /// </summary>
        public bool ObjectPartsApply(string server, string database, string schema, string objectName)
        {
            if (_serverAndDatabaseApply(server, database, schema, objectName) && _schemaAndObjectNameApply(schema, objectName))
                return true;

            return false;
        }

        /// <summary>
        /// When the parts match this store, a known column is returned through InheritColumn, which
        /// here receives the column name rather than the full identifier. Otherwise, if an object
        /// name was given, an unknown column is returned marked IsSpeculative. A bare column name
        /// that is not in Columns gives null.
        /// </summary>
        private DataStoreColumn _getColumn(string server, string database, string schema, string objectName, string columnName, string identifier, TextRange expressionRange)
        {
            if (_serverAndDatabaseApply(server, database, schema, objectName) && _schemaAndObjectNameApply(schema, objectName))
            {
                foreach (DataStoreColumn column in Columns)
                {
                    if (string.Equals(column.ColumnName, columnName, StringComparison.OrdinalIgnoreCase))
                    {
                        return DataStoreColumn.InheritColumn(columnName, column, expressionRange, this);
                    }
                }

                //assume that it applies
                if (!string.IsNullOrEmpty(objectName))
                {
                    return new DataStoreColumn(columnName, identifier, this, expressionRange) { IsSpeculative = true };
                }
            }

            return null;
        }
    }
}
