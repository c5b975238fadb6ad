/*
 * Keeps in-memory schema containers for one primary SQL Server database and for any databases or
 * linked servers added later, loads them in the background, and resolves dotted SQL identifiers to
 * schema entries for code completion. LoadSchema and ExtendSchemaCoverage both lead into
 * _loadSchema. It records the source in _loadingDictionary and queues either a snapshot-file
 * reader or a direct database reader on the thread pool. Every reader path ends in
 * _objectReadComplete, which registers the container through AddContainer and raises SchemaLoaded.
 * It then either starts the next queued extension source or clears Loading and runs the completion
 * callback. The primary container is inserted at index 0 of _containers, and lookups by server and
 * database go through two case-insensitive dictionaries that AddContainer fills.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Threading;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Events;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.SqlEditor.IntelliPrompt;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders;
using GarbeNix.SqlEditor.Options;

namespace GarbeNix.SqlEditor.SchemaHandling
{
    /// <summary>
    /// Acts as the schema broker, as the resolver that synonym resolution calls back into, and as a
    /// sequence of the loaded containers in list order with the primary first.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
        Justification = "Impact from LINQ")]
    public class DynamicLanguageBroker : ISchemaBroker, IContainerResolver, IEnumerable<SchemaContainer>
    {
        /// <summary>
        /// Maps "server.database" keys, compared ignoring case, to containers. AddContainer fills
        /// it and keeps the first container registered under a key.
        /// </summary>
        private readonly Dictionary<string, SchemaContainer> _containerDictionary =
            new Dictionary<string, SchemaContainer>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Holds the representative keys of sources whose read is still running; the values are
        /// always null. It is read and changed only under _lockObject, and it stops the same source
        /// from being queued twice at once.
        /// </summary>
        private readonly Dictionary<string, object> _loadingDictionary =
            new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Maps a server name to the container registered for it when that container was the first
        /// load for its server. GetContainerForServer, _getDatabase and the firstServerLoad check
        /// in _loadSchema all use it.
        /// </summary>
        private readonly Dictionary<string, SchemaContainer> _serverDictionary =
            new Dictionary<string, SchemaContainer>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Records every (linked server, database) pair passed to ExtendSchemaCoverage. The record
        /// is made before the credential prompt, so pairs whose prompt was cancelled are kept as
        /// well.
        /// </summary>
        private readonly List<PairedEntry<string, string>> _extensionSources =
            new List<PairedEntry<string, string>>();

        /// <summary>
        /// Queue of extension pairs waiting to be loaded. The front entry is removed and passed to
        /// ExtendSchemaCoverage each time a load completes or a credential prompt is cancelled
        /// while a load is active.
        /// </summary>
        private readonly List<PairedEntry<string, string>> _reloadableExtensionSources =
            new List<PairedEntry<string, string>>();

        /// <summary>
        /// Loaded containers in load order. A primary load inserts at index 0, so every "primary"
        /// member reads element 0.
        /// </summary>
        private readonly List<SchemaContainer> _containers = new List<SchemaContainer>();
        /// <summary>
        /// Guards _loading, _loadingDictionary and the AddContainer call made from worker threads.
        /// </summary>
        private readonly object _lockObject = new object();

        /// <summary>
        /// Completion-item provider that caches items built from the containers. It is cleared
        /// whenever a new container is read or the schema is cleared, so stale items are not
        /// offered.
        /// </summary>
        private readonly CachedDatabaseMemberListItemProvider _itemProvider =
            new CachedDatabaseMemberListItemProvider();

        /// <summary>
        /// Copies both option sets from the provider, then makes sure the snapshot cache directory
        /// exists so later snapshot writes have somewhere to go.
        /// </summary>
        public DynamicLanguageBroker(IOptionsProvider optionsProvider)
        {
            #region Validate arguments

            if (optionsProvider == null)
                throw new ArgumentNullException("optionsProvider");

            #endregion

            ComparisonOptions = optionsProvider.ComparisonOptions;
            CompletionOptions = optionsProvider.CompletionOptions;

            // Nothing more to do when the directory is already there.
            if (Directory.Exists(CacheLocation))
                return;

            // Only IOException is caught here. A directory that cannot be created leaves snapshot
            // saving to fail later inside _schemaCacheThreadProc, which handles its own errors.
            try
            {
                Directory.CreateDirectory(CacheLocation);
            }
            catch (IOException)
            {
                // Nothing we can do about a problem here
            }
        }

        /// <summary>
        /// Gets the comparison options.
        /// </summary>
        public ComparisonOptions ComparisonOptions { get; }

        /// <summary>
        /// Gets the names of loaded databases.
        /// </summary>
        public IEnumerable<string> Databases
        {
            // Reads database names from the primary container alone, not from the extension
            // containers. An empty sequence is returned when nothing is loaded.
            get
            {
                var i = _containers.FirstOrDefault();

                var e = (i == null) ? null : i.Databases.Select(x => x.Name);

                return e ?? Enumerable.Empty<string>();
            }
        }

        /// <summary>
        /// Gets a value indicating whether a schema is currently loading.
        /// </summary>
        public bool Loading
        {
            // The lock makes reads agree with the setter, which runs on worker threads as well as
            // the calling thread.
            get { lock (_lockObject) return _loading; }
            // LoadingChanged is raised only on a real change and while the lock is held. Handlers
            // therefore run inside the lock and must not wait on another thread that needs it.
            private set
            {
                lock (_lockObject)
                {
                    if (_loading == value)
                        return;

                    _loading = value;

                    LoadingChanged.Raise(this);
                }
            }
        }

        /// <summary>
        /// Gets the primary connection details.
        /// </summary>
        /// <value>The connection details.</value>
        public string PrimaryConnectionDetails { get; private set; }

        /// <summary>
        /// Gets the primary <see cref="SchemaContainer"/>.
        /// </summary>
        public SchemaContainer PrimaryContainer
        {
            get
            {
                // Null until the first container has been added.
                return _containers.FirstOrDefault();
            }
        }

        /// <summary>
        /// Gets the primary database name.
        /// </summary>
        public string PrimaryDatabaseName
        {
            get
            {
                // Empty string rather than null when no container is loaded, so callers can
                // compare without a null check.
                return _containers.Select(x => x.DatabaseName).FirstOrDefault() ?? string.Empty;
            }
        }

        /// <summary>
        /// Gets the primary server name.
        /// </summary>
        public string PrimaryServerName
        {
            get
            {
                // Same empty-string rule as PrimaryDatabaseName.
                return _containers.Select(x => x.ServerName).FirstOrDefault() ?? string.Empty;
            }
        }

        /// <summary>
        /// Finds an assembly by name in the primary container, then one of its classes by
        /// case-insensitive name. Returns null if either lookup fails.
        /// </summary>
        private SysAssemblyClass _getAssemblyClass(string assemblyName, string className)
        {
            SysAssembly a = GetSysAssemblyForIdentifier(assemblyName);
            if (a == null)
                return null;

            return a.Classes.FirstOrDefault(sac => string.Equals(sac.Name, className, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Resolves a member on a CLR user-defined column type. The column's user type id is looked
        /// up as a type in the column's own container. Methods are checked before properties, so a
        /// method wins over a property of the same name. Returns null when CLR reflection is turned
        /// off or the type is not an assembly type.
        /// </summary>
        private SysEntry _getCLRMemberForColumn(SysColumn column, string memberName)
        {
            if (!CompletionOptions.UseClrMemberReflection)
                return null;

            var t = column.Container.GetClassedObject(DatabaseObjectClass.Type, column.UserTypeID) as SysAssemblyType;

            if (t != null)
            {
                SysAssemblyTypeMethod atm = t.Methods.Where(satm => string.Equals(satm.Name, memberName, StringComparison.OrdinalIgnoreCase)).FirstOrDefault();
                if (atm != null)
                    return atm;

                return t.Properties.FirstOrDefault(satp => string.Equals(satp.Name, memberName, StringComparison.OrdinalIgnoreCase));
            }

            return null;
        }

        /// <summary>
        /// The server must be an exact key of _serverDictionary, so only servers registered by a
        /// first server load are found. The database is then matched by name, ignoring case, within
        /// that container.
        /// </summary>
        private SysDatabaseEntry _getDatabase(string serverName, string databaseName)
        {
            SchemaContainer c;
            if (!_serverDictionary.TryGetValue(serverName, out c))
                return null;

            return c.Databases.FirstOrDefault(
                sde => string.Equals(sde.Name, databaseName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Looks up one identifier inside one container. With a schema, the first class lookup that
        /// finds an entry supplies the single result. Without a schema, the container's default
        /// schema is tried before a name-only search, which may return several entries. Each single
        /// hit is passed through GetResolvedSysEntry.
        /// </summary>
        private IEnumerable<SysEntry> _getEntryListForIdentifier(SchemaContainer container,
            string schema, string objectName)
        {
            if (!string.IsNullOrEmpty(schema))
            {
                // the outcome could be a table, user type or synonym

                var entryList = new List<SysEntry>(1);

                SysEntry se = container.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, schema,
                    objectName, ComparisonOptions);
                if (se != null)
                {
                    // Passing this broker as the resolver lets a synonym that points at another
                    // server or database be followed into that container through ResolveContainer.
                    se = se.GetResolvedSysEntry(this, CompletionOptions.UseSynonymResolution);
                    entryList.Add(se);
                }
                else
                {
                    // A user-defined type is tried when no object or column matched, so
                    // "dbo.SomeType" can still resolve.
                    se = container.GetEntryByClassSchemaAndName(DatabaseObjectClass.Type, schema,
                        objectName, ComparisonOptions);
                    if (se != null)
                    {
                        se = se.GetResolvedSysEntry(this, CompletionOptions.UseSynonymResolution);
                        entryList.Add(se);
                    }
                    else
                    {
                        se = container.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, schema,
                            objectName, ComparisonOptions);
                        if (se != null)
                        {
                            se = se.GetResolvedSysEntry(this, CompletionOptions.UseSynonymResolution);
                            entryList.Add(se);
                        }
                    }
                }

                // Holds at most one entry and is empty rather than null when nothing matched.
                return entryList;
            }

            // For an unqualified name, e.g. "Orders" with default schema "dbo", this looks up
            // "dbo.Orders" first, so the default schema takes priority over same-named objects in
            // other schemas.
            SysEntry entry = container.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn,
                container.DefaultSchemaName,
                objectName, ComparisonOptions);
            if (entry != null)
            {
                entry = entry.GetResolvedSysEntry(this, CompletionOptions.UseSynonymResolution);

                return new List<SysEntry>(1)
                {
                    entry
                };
            }

            // The name-only search across schemas is the last resort and may yield several
            // candidates. Synonym resolution is handed to the container here instead of being done
            // per entry.
            return container.GetEntryListByName(
                objectName,
                ComparisonOptions,
                this,
                CompletionOptions.UseSynonymResolution);
        }

        /// <summary>
        /// Resolves the table through the four-argument lookup, gathers the columns of every
        /// storage object found (tables, views and the like), and returns the first column whose
        /// name matches ignoring case. Returns null when no container matches the server and
        /// database.
        /// </summary>
        private SysColumn _getTableColumn(string serverName, string databaseName, string schemaName, string tableName,
            string columnName)
        {
            IEnumerable<SysEntry> l = GetEntryListForIdentifier(serverName, databaseName, schemaName, tableName);
            if (l == null)
                return null;

            return
                l.OfType<IDataStorageObject>()
                    .SelectMany(idso => idso.Columns)
                    .FirstOrDefault(sc => string.Equals(sc.Name, columnName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Given the connection details, ensure that there is a matching Schema Container and return it.
        /// </summary>
        /// <param name="connectionDetails">The connection details string.</param>
        public SchemaContainer GetContainerForConnectionDetails(string connectionDetails)
        {
            // Only DataSource and InitialCatalog are used. For example "Data Source=SRV;Initial
            // Catalog=Sales" is looked up as server "SRV" and database "Sales".
            var csb = new SqlConnectionStringBuilder(connectionDetails);
            return GetContainerForServerAndDatabase(csb.DataSource, csb.InitialCatalog);
        }

        /// <summary>
        /// Attempts to find the container for the given server name.
        /// </summary>
        /// <param name="server">Name of the server to retrieve the container for.</param>
        public SchemaContainer GetContainerForServer(string server)
        {
            // An empty or null server means the primary container, or null when nothing is loaded.
            if (string.IsNullOrEmpty(server))
            {
                if (_containers.Count > 0)
                    return _containers[0];
            }
            else
            {
                SchemaContainer sc;
                if (_serverDictionary.TryGetValue(server, out sc))
                    return sc;
            }

            return null;
        }

        /// <summary>
        /// Attempts to find the container for the given server:database pairing.
        /// </summary>
        /// <param name="server">Server to find the container for.</param>
        /// <param name="database">Database to find the container for.</param>
        public SchemaContainer GetContainerForServerAndDatabase(string server, string database)
        {
            // With no containers loaded, every combination yields null.
            if (_containers.Count == 0)
                return null;

            // Easiest case: Empty server (so primary server)
            //               And empty database (primary database)
            if (string.IsNullOrEmpty(server))
            {
                if (string.IsNullOrEmpty(database))
                    return _containers[0];

                SchemaContainer sc;
                // With no server but a database, the primary container's server name forms the
                // key. A primary on "SRV" and database "Sales" looks up "SRV.Sales", compared
                // ignoring case.
                if (_containerDictionary.TryGetValue(_containers[0].ServerName + "." + database, out sc))
                    return sc;
            }
            // Next easiest case, empty database with non-empty server
            else if (string.IsNullOrEmpty(database))
            {
                SchemaContainer sc;
                // With a server but no database, the container first registered for that server is
                // returned.
                if (_serverDictionary.TryGetValue(server, out sc))
                    return sc;
            }
            else
            {
                SchemaContainer sc;
                // Both parts given: the key is "server.database" exactly as AddContainer builds
                // it.
                if (_containerDictionary.TryGetValue(server + "." + database, out sc))
                    return sc;
            }

            return null;
        }

        /// <summary>
        /// Gets a SysEntry that corresponds to a data storage object (primarily a table or a view) with the supplied identifier.
        /// </summary>
        /// <param name="identifier">Fully or partially qualified identifier</param>
        /// <param name="server">Name of the server the object can be found on the server.</param>
        /// <param name="database">Name of the database the object can be found on the server.</param>
        /// <param name="isFromPrimaryContainer">
        /// An out parameter that indicates whether this <see cref="SysEntry"/> was found in the primary container.
        /// </param>
        /// <returns>A SysEntry subclass that represents tabular data.</returns>
        public SysEntry GetDataStorageSysEntryForIdentifier(string identifier, out string server, out string database,
            out bool isFromPrimaryContainer)
        {
            // Runs the general identifier resolution and keeps only the first entry that is
            // tabular. The out values come from that resolution even when null is returned.
            IEnumerable<SysEntry> l = GetEntryListForIdentifier(identifier, out server, out database,
                out isFromPrimaryContainer);
            if (l != null)
            {
                foreach (SysEntry se in l)
                {
                    if (se is ITabularObject)
                        return se;
                }
            }

            return null;
        }

        /// <summary>
        /// Gets a SysEntry that corresponds to a CLR Assembly with the supplied identifier.
        /// </summary>
        /// <param name="identifier">Fully or partially qualified identifier.</param>
        /// <returns>A <see cref="SysAssembly"/> subclass that represents a CLR Assembly.</returns>
        public SysAssembly GetSysAssemblyForIdentifier(string identifier)
        {
            // Delimiters such as brackets are removed before the lookup. Only the primary
            // container is searched, and null is returned when none is loaded.
            string trueIdentifier = identifier.RemoveEnclosingDelimiters();
            IEnumerable<SysEntry> l = PrimaryContainer?.GetEntryListByClassAndName(
                DatabaseObjectClass.Assembly,
                trueIdentifier,
                ComparisonOptions);

            return l?.OfType<SysAssembly>().FirstOrDefault();
        }

        public IEnumerable<SysEntry> GetEntryListForIdentifier(string identifier)
        {
            // Convenience overload that discards where the entries were found.
            return GetEntryListForIdentifier(identifier, out _, out _, out _);
        }

        /// <summary>
        /// Retrieves an entry list for a given identifier.
        /// </summary>
        /// <param name="identifier">Fully or partially qualified name.</param>
        /// <param name="server">Name of the server the identifier can be found on (empty if original server).</param>
        /// <param name="database">Name of the database the object can be found on the server (empty if original database).</param>
        /// <param name="isFromPrimaryContainer">An out parameter that indicates whether or not this search is exclusively within the primary container.</param>
        /// <returns>A set of <see cref="SysEntry"/> objects that represent the identifier.</returns>
        public IEnumerable<SysEntry> GetEntryListForIdentifier(
            string identifier,
            out string server,
            out string database,
            out bool isFromPrimaryContainer)
        {
            // Returns null, not an empty list, for an empty identifier or when nothing is loaded.
            // Every other path returns a list or the result of a container lookup.
            if (string.IsNullOrEmpty(identifier) || _containers.Count == 0)
            {
                isFromPrimaryContainer = false;
                server = string.Empty;
                database = string.Empty;
                return null;
            }

            // IdentifierList
            string wrk = identifier;

            // A "::" marks a CLR static member such as "Type::Member", which is tried first. If
            // nothing is found, the first two characters are dropped, which turns a leading
            // "::name" into "name". The out values from that attempt are overwritten by the
            // part-count resolution below.
            if (wrk.Contains("::"))
            {
                var statics = _getEntryListForCLRStaticIdentifier(identifier, out server, out database, out isFromPrimaryContainer);
                if (statics.Count > 0)
                    return statics;
                else if (wrk.Length > 2)
                    wrk = wrk.Substring(2);
            }

            var entryList = new List<SysEntry>();
            string id = wrk;

            int j = id.Length;

            // Trailing period is a carry-over from the intellisense
            if (id.EndsWith(".", StringComparison.Ordinal) && j > 1)
                id = id.Substring(0, j - 1);

            // Splitting follows SQL identifier rules, so a delimited part such as "[a.b]" is not
            // split at its inner dot.
            string[] parts = id.SplitToSqlIdentifierParts();

            // Each part count has its own resolver with a fixed order of interpretations, and the
            // first match wins. Five and six parts can fail and fall through. So can zero or more
            // than six parts, which end with an empty list attributed to the primary container.
            switch (parts.Length)
            {
                case 1:
                    return GetEntryListForOnePartIdentifier(out server, out database, out isFromPrimaryContainer, parts, entryList);

                case 2:
                    return GetEntryListForTwoPartIdentifier(out server, out database, out isFromPrimaryContainer, parts, entryList);

                case 3:
                    return GetEntryListForThreePartIdentifier(out server, out database, out isFromPrimaryContainer, parts, entryList);

                case 4:
                    return GetEntryListForFourPartIdentifier(out server, out database, out isFromPrimaryContainer, parts, entryList);

                case 5:
                    if (GetEntryListForFivePartIdentifier(out server, out database, out isFromPrimaryContainer, parts, entryList))
                        return entryList;
                    break;

                case 6:
                    if (GetEntryListForSixPartIdentifier(out server, out database, out isFromPrimaryContainer, parts, entryList))
                        return entryList;
                    break;
            }

            // Fallback attribution: the primary container's server and database, with the primary
            // flag set.
            server = _containers[0].ServerName;
            database = _containers[0].DatabaseName;
            isFromPrimaryContainer = true;
            return entryList;
        }

        /// <summary>
        /// Reads six parts as server.database.schema.table.column.member and only succeeds for a
        /// CLR member of a CLR-typed column. The primary flag compares names with ==, which is
        /// case-sensitive, unlike the dictionary lookups.
        /// </summary>
        private bool GetEntryListForSixPartIdentifier(out string server, out string database, out bool isFromPrimaryContainer, IList<string> parts, ICollection<SysEntry> entryList)
        {
            string serverName = parts[0];
            string databaseName = parts[1];
            string schemaName = parts[2];
            string tableName = parts[3];
            string columnName = parts[4];
            string memberName = parts[5];

            SysColumn sc = _getTableColumn(serverName, databaseName, schemaName, tableName, columnName);

            if (sc != null)
            {
                SysEntry at = _getCLRMemberForColumn(sc, memberName);
                if (at != null)
                {
                    entryList.Add(at);

                    server = serverName;
                    database = databaseName;
                    isFromPrimaryContainer = (serverName == _containers[0].ServerName && databaseName == _containers[0].DatabaseName);

                    return true;
                }
            }

            // On failure the outs are null. The caller then overwrites them with the primary
            // container's names.
            server = null;
            database = null;
            isFromPrimaryContainer = false;

            return false;
        }

        /// <summary>
        /// Tries database.schema.table.column.member on the primary server first. Then it tries
        /// server.database.schema.table.column. The first reading that yields an entry wins.
        /// </summary>
        private bool GetEntryListForFivePartIdentifier(out string server, out string database, out bool isFromPrimaryContainer, IList<string> parts, ICollection<SysEntry> entryList)
        {
            string[] wrkParts = parts.ToArray();

            string ch = wrkParts[0];
            string st = wrkParts[1];
            string ta = wrkParts[2];
            string co = wrkParts[3];
            string me = wrkParts[4];

            // Assembly with Type Column Name & Assembly Method with Type Column Name

            SysColumn sc = _getTableColumn(string.Empty, ch, st, ta, co);

            if (sc != null)
            {
                SysEntry at = _getCLRMemberForColumn(sc, me);
                if (at != null)
                {
                    entryList.Add(at);

                    server = _containers[0].ServerName;
                    database = ch;
                    // The server is the primary's, so only the database name decides the primary
                    // flag, compared case-sensitively.
                    isFromPrimaryContainer = (ch == _containers[0].DatabaseName);

                    return true;
                }
            }

            // table column DatabaseName.Schema.Table.Column
            sc = _getTableColumn(ch, st, ta, co, me);

            if (sc != null)
            {
                entryList.Add(sc);

                server = ch;
                database = st;
                isFromPrimaryContainer = (ch == _containers[0].ServerName && st == _containers[0].DatabaseName);

                return true;
            }

            server = null;
            database = null;
            isFromPrimaryContainer = false;

            return false;
        }

        /// <summary>
        /// Tries, in order, a CLR member of a column in the primary database, a column addressed as
        /// database.schema.table.column on the primary server, and finally an object addressed as
        /// server.database.schema.name. The last step's result is returned as is and may be null
        /// when no container matches.
        /// </summary>
        private IEnumerable<SysEntry> GetEntryListForFourPartIdentifier(out string server, out string database, out bool isFromPrimaryContainer, IList<string> parts, ICollection<SysEntry> entryList)
        {
            // table column SchemaName.Table.Column.PropertyName
            // table column Database.Schema.Table.Column
            // table column Server.Database.Schema.Table
            // Assembly.Class.Method.Method
            string[] wrkParts = parts.ToArray();
            string s = wrkParts[0];
            string d = wrkParts[1];
            string ta = wrkParts[2];
            string el = wrkParts[3];

            // Both server and database are empty, so this searches the primary container with the
            // first part as the schema.
            SysColumn sc = _getTableColumn(string.Empty, string.Empty, s, d, ta);

            if (sc != null)
            {
                SysEntry at = _getCLRMemberForColumn(sc, el);
                if (at != null)
                {
                    entryList.Add(at);

                    server = _containers[0].ServerName;
                    database = _containers[0].DatabaseName;
                    isFromPrimaryContainer = true;

                    return entryList;
                }
            }

            // Empty server only: the first part is read as a database on the primary server.
            sc = _getTableColumn(string.Empty, s, d, ta, el);
            if (sc != null)
            {
                entryList.Add(sc);

                server = _containers[0].ServerName;
                database = s;
                isFromPrimaryContainer = (s == _containers[0].DatabaseName);

                return entryList;
            }

            // The outs are set before the lookup, so they describe the attempted location even if
            // nothing is found there.
            server = s;
            database = d;
            isFromPrimaryContainer = (s == _containers[0].ServerName && d == _containers[0].DatabaseName);

            return GetEntryListForIdentifier(s, d, ta, el);
        }

        /// <summary>
        /// Tries, in order: table.column.member, where the table is found by default schema then by
        /// name across schemas; schema.table.column; assembly.class.staticMethod; a default-schema
        /// object on server.database; and finally database.schema.object on the primary server.
        /// Only the last step can return null.
        /// </summary>
        private IEnumerable<SysEntry> GetEntryListForThreePartIdentifier(out string server, out string database, out bool isFromPrimaryContainer, IList<string> parts, List<SysEntry> entryList)
        {
            string[] wrkParts = parts.ToArray();
            string s = wrkParts[0];
            string d = wrkParts[1];
            string ta = wrkParts[2];

            // All three qualifiers are empty, so the table is resolved in the primary container by
            // the default-schema-then-name rule.
            SysColumn sc = _getTableColumn(string.Empty, string.Empty, string.Empty, s, d);
            if (sc != null)
            {
                SysEntry at = _getCLRMemberForColumn(sc, ta);
                if (at != null)
                {
                    entryList.Add(at);

                    server = _containers[0].ServerName;
                    database = _containers[0].DatabaseName;
                    isFromPrimaryContainer = true;

                    return entryList;
                }
            }

            sc = _getTableColumn(string.Empty, string.Empty, s, d, ta);

            // Dot Dot Pattern
            if (sc != null)
            {
                entryList.Add(sc);

                server = _containers[0].ServerName;
                database = _containers[0].DatabaseName;
                isFromPrimaryContainer = true;

                return entryList;
            }

            // Maybe this is Assembly.Class.SomethingUsefulOrPossibleNotExist
            SysAssemblyClass ac = _getAssemblyClass(s, d);
            if (ac != null)
            {
                // Only static methods match, because they can be called as Assembly.Class.Method
                // without an instance.
                foreach (SysAssemblyClassMethod acm in ac.Methods)
                {
                    if (acm.IsStatic && string.Equals(acm.Name, ta, StringComparison.OrdinalIgnoreCase))
                    {
                        entryList.Add(acm);

                        server = _containers[0].ServerName;
                        database = _containers[0].DatabaseName;
                        isFromPrimaryContainer = true;

                        return entryList;
                    }
                }
            }

			// SchemaName.TableName.ColumnName
			IEnumerable<SysEntry> l = GetEntryListForIdentifier(s, d, string.Empty, ta);

			if (l != null)
			{
				// The lookup result is copied into a new list. The caller returns whatever this
				// method returns, so the list passed in is no longer needed.
				entryList = new List<SysEntry>(l);

                if (entryList.Count > 0)
                {
                    server = s;
                    database = d;
                    isFromPrimaryContainer = (s == _containers[0].ServerName && d == _containers[0].DatabaseName);

                    return entryList;
                }
			}
            
            // SchemaName.TableName - in the case we want to return everything.
            server = _containers[0].ServerName;
            // Final reading: the first part is a database on the primary server, and the flag
            // compares it case-sensitively with the primary database name.
            database = s;
            isFromPrimaryContainer = (s == _containers[0].DatabaseName);

            return GetEntryListForIdentifier(string.Empty, s, d, ta);
        }

        /// <summary>
        /// Tries, in order, database.schema, server.database, table.column in the primary
        /// container, assembly.class, and then schema.object in the primary container. Each test
        /// returns on the first hit, so a name that is both a database and a table resolves as the
        /// database.
        /// </summary>
        private IEnumerable<SysEntry> GetEntryListForTwoPartIdentifier(out string server, out string database, out bool isFromPrimaryContainer, IList<string> parts, ICollection<SysEntry> entryList)
        {
            // SchemaName.ObjectName (Table, View)
            // Database.Schema (Schema)
            // Server.Database (Database)
            // Server.LiteralValue - AlwaysOn
            // SP.ParamName (First Column to SP)
            // Table.ColumnName (Table, Column)

            // Check simpler constructs first
            string[] wrkParts = parts.ToArray();
            string s = wrkParts[0];
            string d = wrkParts[1];

            // The first part is a database on the primary server and the second is a schema within
            // it.
            SysSchema sysSchema = GetSchema(string.Empty, s, d);
            if (sysSchema != null)
            {
                entryList.Add(sysSchema);

                server = _containers[0].ServerName;
                database = s;
                isFromPrimaryContainer = (s == _containers[0].DatabaseName);

                return entryList;
            }

            // Succeeds only when the first part is a server registered by a first server load.
            SysDatabaseEntry de = _getDatabase(s, d);
            if (de != null)
            {
                entryList.Add(de);

                server = s;
                database = d;
                isFromPrimaryContainer = (s == _containers[0].ServerName && d == _containers[0].DatabaseName);

                return entryList;
            }

            // Table.ColumnName - either column with no prefix or with a Server.Literal Property
            // Database.Schema.Table.Column
            SysColumn sc = _getTableColumn(string.Empty, string.Empty, string.Empty, s, d);
            if (sc != null)
            {
                entryList.Add(sc);

                server = _containers[0].ServerName;
                database = _containers[0].DatabaseName;
                isFromPrimaryContainer = true;

                return entryList;
            }

            SysAssemblyClass ac = _getAssemblyClass(s, d);
            if (ac != null)
            {
                entryList.Add(ac);

                server = _containers[0].ServerName;
                database =_containers[0].DatabaseName;
                isFromPrimaryContainer = true;

                return entryList;
            }

            server = _containers[0].ServerName;
            database = _containers[0].DatabaseName;
            isFromPrimaryContainer = true;

            // Last resort: schema.object in the primary container, which may return an empty list.
            return _getEntryListForIdentifier(_containers[0], s, d);
        }

        /// <summary>
        /// Tries, in order, a schema in the primary container, a database under the empty server
        /// key, a server or linked server, and then an object in the primary container. The outs
        /// report the server or database where the match was made.
        /// </summary>
        private IEnumerable<SysEntry> GetEntryListForOnePartIdentifier(out string server, out string database, out bool isFromPrimaryContainer, IList<string> parts,
            ICollection<SysEntry> entryList)
        {
            // Database
            // Schema
            // Table
            // View
            // SP
            // TVF
            string s = parts[0];

            SysSchema sysSchema = GetSchema(string.Empty, string.Empty, s);
            if (sysSchema != null)
            {
                entryList.Add(sysSchema);

                server = _containers[0].ServerName;
                database =  _containers[0].DatabaseName;
                isFromPrimaryContainer = true;

                return entryList;
            }

            // _getDatabase is called with an empty server, so this only finds databases of a
            // container registered under an empty server name.
            SysDatabaseEntry de = _getDatabase(string.Empty, s);
            if (de != null)
            {
                entryList.Add(de);

                server = _containers[0].ServerName;
                database = s;
                isFromPrimaryContainer = (_containers[0].DatabaseName == s);

                return entryList;
            }

            // Covers both the server of any loaded container and linked servers those containers
            // list. A server match is never reported as primary.
            SysLinkedServer ss = GetServer(s);
            if (ss != null)
            {
                entryList.Add(ss);

                server = s;
                database = string.Empty;
                isFromPrimaryContainer = false;

                return entryList;
            }

            server = _containers[0].ServerName;
            database = _containers[0].DatabaseName;
            isFromPrimaryContainer = true;

            // With no schema, _getEntryListForIdentifier tries the default schema and then
            // searches every schema by name.
            return _getEntryListForIdentifier(_containers[0], string.Empty, s);
        }

        /// <summary>
        /// Resolves "Type::Member" against CLR types in the primary container, where the type part
        /// may be "type" or "schema.type". A method is returned before a property of the same name.
        /// The outs are always the primary flag with empty names. An empty list means no match, no
        /// "::", no primary container, or CLR reflection turned off.
        /// </summary>
        private List<SysEntry> _getEntryListForCLRStaticIdentifier(string identifier, out string server,
            out string database, out bool isFromPrimaryContainer)
        {
            isFromPrimaryContainer = true;
            server = string.Empty;
            database = string.Empty;

            int sepIx = identifier.IndexOf("::", StringComparison.Ordinal);
            SchemaContainer sc = PrimaryContainer;

            if (sepIx < 0 || sc == null || !CompletionOptions.UseClrMemberReflection)
                return new List<SysEntry>(0);

            string classIdentifier = identifier.Substring(0, sepIx);
            // Delimiters are stripped from the member name only. The type part is split with SQL
            // identifier rules below.
            string method = identifier.Substring(sepIx + 2).RemoveEnclosingDelimiters();

            string[] typeParts = classIdentifier.SplitToSqlIdentifierParts();

            List<SysEntry> l = null;

            // A one-part type name can match several schemas. With two or more parts, only the
            // first two are used as schema and name.
            if (typeParts.Length == 1)
            {
                l = new List<SysEntry>(
                        sc.GetEntryListByClassAndName(
                        DatabaseObjectClass.Type, 
                        typeParts[0],
                        ComparisonOptions));
            }
            else
            {
                SysEntry e = sc.GetEntryByClassSchemaAndName(
                        DatabaseObjectClass.Type,
                        typeParts[0],
                        typeParts[1],
                        ComparisonOptions);
                if (e != null)
                    l = new List<SysEntry>(1) { e };
            }

            if (l == null)
                return new List<SysEntry>(0);

            // The first assembly type with a matching method or property ends the search.
            // Non-assembly types in the list are skipped.
            foreach (SysEntry se in l)
            {
                var sat = se as SysAssemblyType;
                if (sat != null)
                {
                    foreach (SysAssemblyTypeMethod svpm in sat.Methods.Where(satm => string.Equals(satm.Name, method, StringComparison.OrdinalIgnoreCase)))
                        return new List<SysEntry>(1) { svpm };

                    foreach (SysAssemblyTypeProperty vpm in sat.Properties.Where(satp => string.Equals(satp.Name, method, StringComparison.OrdinalIgnoreCase)))
                        return new List<SysEntry>(1) { vpm };
                }
            }

            return new List<SysEntry>(0);
        }
        /// <summary>
        /// Gets a set of <see cref="SysEntry">SysEntries</see> for a given identifier.
        /// </summary>
        /// <param name="server">Server name.</param>
        /// <param name="database">Database name.</param>
        /// <param name="schema">Schema, database object class, object name group</param>
        /// <param name="objectName">Rightmost part of the identifier.</param>
        public IEnumerable<SysEntry> GetEntryListForIdentifier(string server, string database, string schema, string objectName)
        {
            // Returns null when no container matches, which callers such as _getTableColumn and
            // GetEntryListForFourPartIdentifier pass on.
            SchemaContainer sc = GetContainerForServerAndDatabase(server, database);
            if (sc == null)
                return null;

            return _getEntryListForIdentifier(sc, schema, objectName);
        }

        /// <summary>
        /// Retrieves a particular schema by name.
        /// </summary>
        /// <param name="server">Server name where the schema resides(empty if original).</param>
        /// <param name="database">Database name where the schema resides(empty if original)</param>
        /// <param name="schema">Name of the schema</param>
        /// <returns>The schema.</returns>
        public SysSchema GetSchema(string server, string database, string schema)
        {
            // Null when no container matches or the entry found is not a schema.
            return GetContainerForServerAndDatabase(server, database)?.GetEntryByClassSchemaAndName(
                    DatabaseObjectClass.Schema, 0, schema,
                    ComparisonOptions) as SysSchema;
        }

        /// <summary>
        /// Walks containers in load order. A container whose own server name equals the request,
        /// compared case-sensitively, yields a newly built linked-server entry with ServerID 0 and,
        /// when set, the qualification data source. Otherwise the container's linked servers are
        /// matched ignoring case, and the first hit wins.
        /// </summary>
        public SysLinkedServer GetServer(string serverName)
        {
            foreach (SchemaContainer sc in _containers)
            {
                if (sc.ServerName == serverName)
                {
                    var sls = new SysLinkedServer { Container = sc, Name = serverName };

                    var icd = sc.Tag as IntelliPromptCacheDetails;
                    if (icd?.QualificationSettings != null)
                        sls.DataSource = icd.QualificationSettings.ServerDataSourceName;


                    sls.ServerID = 0;
                    return sls;
                }

                foreach (SysLinkedServer sls in sc.LinkedServers)
                {
                    if (string.Equals(sls.Name, serverName, StringComparison.OrdinalIgnoreCase))
                        return sls;
                }
            }

            return null;
        }

        /// <summary>
        /// Gets the name of the server associated with a named database.
        /// </summary>
        /// <param name="databaseName">Name of the database.</param>
        public string GetServerDataSourceForDatabase(string databaseName)
        {
            // Returns the server name of the first container, in load order, that lists the
            // database ignoring case, or an empty string when none does.
            foreach (SchemaContainer sc in _containers)
            {
                if (sc.Databases.Any(sde => string.Equals(sde.Name, databaseName, StringComparison.OrdinalIgnoreCase)))
                    return sc.ServerName;
            }

            return string.Empty;
        }

        /// <summary>
        /// Retrieves a SysEntry object that represents the type, given an identifier.
        /// </summary>
        /// <param name="identifier">User type.</param>
        public SysEntry GetTypeEntryForIdentifier(string identifier)
        {
            // Looks up a user-defined type in the primary container only. "dbo.MyType" becomes
            // schema "dbo" and type "MyType". A bare "MyType" is searched across schemas and the
            // first result is taken. Parts beyond the second are ignored.
            if (string.IsNullOrEmpty(identifier))
                return null;

            if (_containers.Count == 0)
                return null;

            var sa = identifier.SplitToSqlIdentifierParts();
            string s, t;
            if (sa.Length > 1)
            {
                s = sa[0];
                t = sa[1];
            }
            else
            {
                s = string.Empty;
                t = sa[0];
            }

            if (!string.IsNullOrEmpty(s))
                return _containers[0].GetEntryByClassSchemaAndName(DatabaseObjectClass.Type, s, t, ComparisonOptions);

            return _containers[0].GetEntryListByClassAndName(DatabaseObjectClass.Type, t, ComparisonOptions).FirstOrDefault();
        }

        /// <summary>
        /// Adds another database, optionally on a linked server, to the loaded set. The connection
        /// is derived from the primary connection string, the host may supply credentials, and the
        /// load is always forced so it bypasses reuse and snapshot files. An empty linked server
        /// name means the primary's data source.
        /// </summary>
        public void ExtendSchemaCoverage(string linkedServerName, string databaseName, Action onComplete)
        {
            var csb = new SqlConnectionStringBuilder(PrimaryConnectionDetails);
            string server = string.IsNullOrEmpty(linkedServerName) ? csb.DataSource : linkedServerName;

            _extensionSources.Add(new PairedEntry<string, string>(linkedServerName, databaseName));
            string userName = csb.UserID;
            string password = csb.Password;

            // Query the event.
            var cn = new CredentialNeededEventArgs(server, databaseName);
            // Handlers may supply a credential, cancel, or leave both alone, in which case the
            // primary's user name and password are used.
            CredentialNeeded.Raise(this, cn);
            if (cn.Cancel)
            {
                // During a refresh, a cancelled prompt moves on to the next saved source.
                bool resume;
                // A cancel continues the queue only while a load is active and no read is in
                // flight. Otherwise the cancel simply ends this call with no load queued.
                lock (_lockObject)
                    resume = _loading && _loadingDictionary.Count == 0;

                if (!resume)
                    return;

                if (_reloadableExtensionSources.Count > 0)
                {
                    PairedEntry<string, string> next = _reloadableExtensionSources[0];
                    _reloadableExtensionSources.RemoveAt(0);
                    ExtendSchemaCoverage(next.Entry, next.AssociatedEntry, onComplete);
                }
                else
                {
                    Loading = false;
                    // Ending the queue here mirrors the end of _objectReadComplete, so Loading is
                    // cleared and the caller's callback still runs.
                    onComplete.Raise();
                }

                return;
            }

            if (cn.Credential != null)
            {
                userName = cn.Credential.UserName;
                password = cn.Credential.Password;
            }

            // Only these five settings are carried over from the primary connection string. Any
            // other keywords it contains are not part of the extension connection.
            string cd = new SqlConnectionStringBuilder
            {
                DataSource = server,
                InitialCatalog = databaseName,
                UserID = userName,
                Password = password,
                IntegratedSecurity = csb.IntegratedSecurity
            }.ConnectionString;

            var extensionCsb = new SqlConnectionStringBuilder(cd);

            // SchemaLoading gets false for its third argument here and true from LoadSchema.
            SchemaLoading.Raise(this, new SchemaLoadingEvent(extensionCsb.InitialCatalog, server, false));
            _loadSchema(cd, true, false, linkedServerName, onComplete);
        }

        /// <summary>
        /// Starts one background load. The representative key guards against duplicates, a primary
        /// load resets all state first, the qualification flags describe where the container sits
        /// relative to the primary, and the reader is chosen by the caching options.
        /// </summary>
        private void _loadSchema(string dbcd, bool forceRefresh, bool asPrimary, string serverName,
            Action onComplete)
        {
            var csb = new SqlConnectionStringBuilder(dbcd);
            string key = csb.RepresentativeName();

            // Check the container dictionary to see if we've already got the object cached

            if (!asPrimary && !forceRefresh)
            {
                // A non-primary, non-forced load reuses a container already registered under the
                // same key. It reports that container through SchemaLoaded and clears Loading
                // without reading anything.
                if (_containerDictionary.ContainsKey(key))
                {
                    SchemaLoaded.Raise(
                        this,
                        new SchemaLoadedEvent(
                            _containerDictionary[key],
                            true,
                            true,
                            false,
                            string.Empty,
                            null));

                    Loading = false;

                    return;
                }
            }

            // OK, we're going for a cold start; set the Loading flag.
            Loading = true;

            // Update the loading dictionary.
            lock (_lockObject)
            {
                // The check and insert share the lock because completions remove keys from worker
                // threads. A duplicate request returns after Loading was set and leaves the first
                // load to finish.
                if (_loadingDictionary.ContainsKey(key))
                    return;

                _loadingDictionary.Add(key, null);
            }

            bool localsFlag = false;
            bool otherServerFlag = false;

            if (asPrimary)
            {
                // ClearSchema empties PrimaryConnectionDetails, so it is set again afterwards.
                ClearSchema();
                PrimaryConnectionDetails = dbcd;
            }
            else if (_containers.Count > 0)
            {
                string pd = _containers[0].DatabaseName;

                // Example: primary on "SRV1" and serverName "LINK2" gives otherServerFlag true and
                // so localsFlag true. An empty serverName gives false, and localsFlag is then true
                // only when the database differs from the primary's.
                otherServerFlag = !string.IsNullOrEmpty(serverName) &&
                    !string.Equals(_containers[0].ServerName, serverName, StringComparison.OrdinalIgnoreCase);

                // Test first for another other server flag
                if (otherServerFlag)
                    localsFlag = true;
                else
                    localsFlag = !string.Equals(pd, csb.InitialCatalog, StringComparison.OrdinalIgnoreCase);
            }

            bool checkSchemaCacheFlag = CompletionOptions.SchemaCachingEnabled && !forceRefresh;

            // A snapshot is tried only with schema caching on and no forced refresh. The snapshot
            // reader still falls back to a direct read itself.
            var loaderProc = checkSchemaCacheFlag ? (Action<DatabaseLoadingDetails>)_readDatabaseSnapshotThreadProc : _readDatabaseDirectThreadProc;

            var sqd = new QualificationOptions(otherServerFlag, localsFlag, serverName, csb.DataSource, csb.InitialCatalog);

            // True when no container has been registered for this server name yet. After
            // ClearSchema the dictionary is empty, so a primary load is always a first server
            // load.
            bool fs = !(_serverDictionary.ContainsKey(serverName));

            var loadDetails = new DatabaseLoadingDetails(dbcd, asPrimary, sqd, CompletionOptions, fs, onComplete);

            // The read runs on a thread-pool thread, so everything from here to SchemaLoaded
            // happens off the calling thread.
            ThreadPool.QueueUserWorkItem(_ => loaderProc(loadDetails));
        }

        /// <summary>
        /// Clears the schema.
        /// </summary>
        public void ClearSchema()
        {
            // Resets every collection of loaded state. _loadingDictionary and Loading are not
            // touched, so a read already in flight still completes and adds its container
            // afterwards.
            PrimaryConnectionDetails = string.Empty;
            _containers.Clear();
            _containerDictionary.Clear();
            _serverDictionary.Clear();
            _itemProvider.Clear();
            _extensionSources.Clear();
            _reloadableExtensionSources.Clear();
        }

        /// <summary>
        /// Loads the database details for intellisense and other background features.
        /// </summary>
        /// <param name="connectionDetails">The database connection details (note: this should be a clean connection string, with no app name property).</param>
        /// <param name="forceRefresh">If caching is enabled, this flag can be used to force a refresh of the intellisense snapshot.</param>
        public void LoadSchema(string connectionDetails, bool forceRefresh)
        {
            #region Validate arguments

            // A blank string is rejected with ArgumentNullException, not only null.
            if (string.IsNullOrWhiteSpace(connectionDetails))
                throw new ArgumentNullException("connectionDetails");

            #endregion

            // The same connection string, compared ignoring case, is a no-op unless a refresh is
            // forced.
            if (string.Equals(connectionDetails, PrimaryConnectionDetails, StringComparison.OrdinalIgnoreCase) && !forceRefresh)
                return;

            var csb = new SqlConnectionStringBuilder(connectionDetails);

            SchemaLoading.Raise(this, new SchemaLoadingEvent(csb.InitialCatalog, csb.DataSource, true));

            PrimaryConnectionDetails = connectionDetails;

            // An empty server name and no callback: the primary is never tied to a linked server
            // and its completion is reported through events only.
            _loadSchema(connectionDetails, forceRefresh, true, string.Empty, null);
        }

        /// <summary>
        /// Refreshes the intellisense schema.
        /// </summary>
        public void RefreshSchema()
        {
            // Nothing is refreshed before a primary schema has been loaded.
            if (string.IsNullOrEmpty(PrimaryConnectionDetails))
                return;

            // The recorded extension pairs are appended to the reload queue before the primary
            // reload starts.
            _reloadableExtensionSources.AddRange(_extensionSources);

            LoadSchema(PrimaryConnectionDetails, true);
        }

        /// <summary>
        /// Shared end point of every read, on success or failure, and run on a worker thread. It
        /// drops the in-flight key, registers any container, raises SchemaLoaded outside the lock,
        /// and then moves the extension queue on or finishes loading.
        /// </summary>
        private void _objectReadComplete(SchemaContainer container, bool readComplete, bool fromCache,
            Exception exception, DatabaseLoadingDetails details)
        {
            #region Validate arguments

            if (details == null)
                throw new ArgumentNullException(nameof(details));

            #endregion

            bool asPrimary = details.AsPrimary;
            bool firstServerLoad = details.FirstServerLoad;
            // The name is kept as is but the value is the full connection string, which is parsed
            // into the same key _loadSchema used.
            string databaseName = details.ConnectionDetails;
            Action onComplete = details.OnComplete;

            // The message is empty on success so SchemaLoadedEvent always gets a string.
            string m = exception?.Message ?? string.Empty;

            lock (_lockObject)
            {
                var csb = new SqlConnectionStringBuilder(databaseName);
                string key = csb.RepresentativeName();

                if (_loadingDictionary.ContainsKey(key))
                    _loadingDictionary.Remove(key);

                // On failure the container is null. The in-flight key is still removed, so the
                // source can be requested again.
                if (container != null)
                    AddContainer(container, asPrimary, firstServerLoad);
            }


            SchemaLoaded.Raise(this, new SchemaLoadedEvent(container, readComplete, fromCache, asPrimary, m, exception));

            // The same callback travels with each chained extension, so it runs once when the
            // queue empties or a prompt is cancelled at its end.
            if (_reloadableExtensionSources.Count > 0)
            {
                PairedEntry<string, string> i = _reloadableExtensionSources[0];
                _reloadableExtensionSources.RemoveAt(0);
                ExtendSchemaCoverage(i.Entry, i.AssociatedEntry, onComplete);
            }
            else
            {
                Loading = false;

                onComplete.Raise();
            }
        }

        /// <summary>
        /// Puts a container in the list, with the primary at index 0, and registers it in the
        /// lookup dictionaries. Without an IntelliPromptCacheDetails tag carrying qualification
        /// settings, the container is only added to the list.
        /// </summary>
        internal void AddContainer(SchemaContainer container, bool asPrimary, bool serverLoad)
        {
            if (asPrimary)
                _containers.Insert(0, container);
            else
                _containers.Add(container);

            var icd = container.Tag as IntelliPromptCacheDetails;

            if (icd?.QualificationSettings == null)
                return;

            string repName;

            // Example: qualification server "LINK2" and database "Sales" give "LINK2.Sales".
            // Without a qualification server the container's own server name is used.
            if (!string.IsNullOrEmpty(icd.QualificationSettings.ServerName))
                repName = icd.QualificationSettings.ServerName + "." + container.DatabaseName;
            else
                repName = container.ServerName + "." + container.DatabaseName;

            // An existing key keeps its first container, so a reloaded extension with the same key
            // does not replace it here.
            if (!_containerDictionary.ContainsKey(repName))
                _containerDictionary.Add(repName, container);

            // Only a first load for its server is recorded as that server's container.
            if (!serverLoad)
                return;

            string serverName;
            if (!string.IsNullOrEmpty(icd.QualificationSettings.ServerName))
                serverName = icd.QualificationSettings.ServerName;
            else
                serverName = container.ServerName;

            if (!_serverDictionary.ContainsKey(serverName))
                _serverDictionary.Add(serverName, container);
        }

        /// <summary>
        /// Builds completion caches after a container is read. With caching on, it rebuilds the
        /// caches of synonyms in the other containers and tags every entry of the new container
        /// except the excluded kinds. It then reflects the container's assembly objects and
        /// announces that completion is available, whether or not caching is on.
        /// </summary>
        private void _intellipromptCacheThreadProc(IntelliPromptCacheDetails icd)
        {
            if (icd.CompletionOptions.CachingEnabled)
            {
                List<SchemaContainer> others;
                // The list is copied under the lock because other loads may add containers while
                // this thread walks them.
                lock (_lockObject)
                    others = _containers.Where(ss => ss != icd.Container).ToList();

                foreach (SchemaContainer ss in others)
                {
                    foreach (SysSynonym ssn in ss.Synonyms)
                        ssn.Tag = new IntelliPromptCache(ssn, icd.QualificationSettings, CompletionOptions, this);
                }

                foreach (var entry in icd.Container)
                {
                    // Comments, parameters, columns, collations, attachable properties and
                    // constraints get no cache of their own.
                    if (entry is SysComment || entry is SysParameter || entry is SysColumn ||
                        entry is SysSystemProcedureParameter || entry is SysUserSystemProcedureParameter ||
                        entry is SysCollation || entry is SysAttachableProperty || entry is SysConstraint)
                        continue;

                    entry.Tag = new IntelliPromptCache(entry, icd.QualificationSettings, CompletionOptions, this);
                }
            }

            icd.Container.ReflectAllAssemblyObjects();
            CodeCompletionAvailable.Raise(this, EventArgs.Empty);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Is marshalled.")]
        private void _readDatabaseDirectThreadProc(DatabaseLoadingDetails details)
        {
            #region Catch thread crash

            try
            {
                #endregion

                // Only the first load for a server uses Primary mode. Later loads for the same
                // server use ServerImpliesSavedDefinition.
                ContainerMode cMode = ContainerMode.Primary;
                if (!details.FirstServerLoad)
                    cMode = ContainerMode.ServerImpliesSavedDefinition;

                SchemaReader sr;

                try
                {
                    sr = SchemaReaderFactory.CreateSchemaReaderForSource(
                        details.ConnectionDetails, ContainerType.DatabaseDirect, cMode);
                }
                catch (Exception ex)
                {
                    // Failure to create the reader is reported like any other failed read, with no
                    // container.
                    _objectReadComplete(null, false, false, ex, details);
                    return;
                }

                // Lazy loading is inhibited when definitions are not cached.
                sr.InhibitLazyLoading = !CompletionOptions.DefinitionCachingEnabled;

                sr.Tag = details.ConnectionDetails;

                // When definitions are cached, a primary load also saves a snapshot once
                // definitions arrive. A non-primary load only forwards the event.
                if (CompletionOptions.DefinitionCachingEnabled)
                {
                    if (details.AsPrimary)
                        sr.DefinitionsAvailable += _sr_DefinitionsAvailable;
                    else
                        sr.DefinitionsAvailable += _sr_DefinitionsAvailableNoCache;
                }

                SchemaContainer sc = sr.ReadObjects();

                // With definition caching off but schema caching on, the snapshot is saved right
                // after the objects are read, since no definitions event will trigger it.
                if (!CompletionOptions.DefinitionCachingEnabled && CompletionOptions.SchemaCachingEnabled)
                {
                    ThreadPool.QueueUserWorkItem(
                        _ =>
                            _schemaCacheThreadProc(new SchemaCacheDetails(sc, details.ConnectionDetails)));
                }

                // A missing qualification server name is filled from the container, so
                // AddContainer can build its dictionary keys.
                if (string.IsNullOrEmpty(details.QualificationSettings.ServerName))
                    details.QualificationSettings.ServerName = sc.ServerName;
                // The tag must be set before _objectReadComplete, because AddContainer reads it to
                // register the container.
                sc.Tag = new IntelliPromptCacheDetails(sc, details.QualificationSettings, details.CompletionOptions);

                // Cached completion items were built from the previous containers and are dropped.
                _itemProvider.Clear();

                // Cache building is queued separately, so completion data may appear after
                // SchemaLoaded has been raised.
                ThreadPool.QueueUserWorkItem(
                    _ => _intellipromptCacheThreadProc(new IntelliPromptCacheDetails(sc, details.QualificationSettings, details.CompletionOptions)));

                _objectReadComplete(sc, true, false, null, details);

                #region Catch thread crash

            }
            catch (Exception ex)
            {
                // Any other failure is reported as a failed read, so the loading key and Loading
                // are still cleaned up.
                _objectReadComplete(null, false, false, ex, details);
            }

            #endregion
        }

        /// <summary>
        /// Used for non-primary loads: forwards definitions without saving a snapshot.
        /// </summary>
        private void _sr_DefinitionsAvailableNoCache(object sender, SchemaReadCompleteEvent e)
        {
            DefinitionsAvailable.Raise(
                this,
                new DefinitionsAvailableEvent(e.Container, e.Container.OriginalSource));
        }

        /// <summary>
        /// Used for primary loads: saves a snapshot on a worker thread when schema caching is on,
        /// then forwards the event.
        /// </summary>
        private void _sr_DefinitionsAvailable(object sender, SchemaReadCompleteEvent e)
        {
            if (CompletionOptions.SchemaCachingEnabled)
            {
                ThreadPool.QueueUserWorkItem(
                    _ =>
                        _schemaCacheThreadProc(new SchemaCacheDetails(e.Container, e.Container.OriginalSource)));
            }

            DefinitionsAvailable.Raise(
                this,
                new DefinitionsAvailableEvent(e.Container, e.Container.OriginalSource));
        }

        /// <summary>
        /// Reads the container from a snapshot file when a usable one exists and falls back to a
        /// direct database read otherwise. A missing, too old, empty or unreadable file all lead to
        /// the direct reader.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Is marshalled.")]
        private void _readDatabaseSnapshotThreadProc(DatabaseLoadingDetails details)
        {
            #region Catch thread crash

            try
            {
                #endregion

                // The file name is derived from the connection details, so each source has its own
                // snapshot in the cache directory.
                string cacheFileName = CacheableDatabaseConnectionDetails.GetCacheableFileName(details.ConnectionDetails, CacheLocation);

                if (!File.Exists(cacheFileName))
                {
                    _readDatabaseDirectThreadProc(details);
                    return;
                }

                var fi = new FileInfo(cacheFileName);
                // Example: a limit of 24 hours and a file written 30 hours ago gives a direct
                // read. A file exactly at the limit also counts as too old.
                if (
                    !((DateTime.UtcNow - fi.LastWriteTimeUtc).TotalHours <
                    details.CompletionOptions.SchemaCachingHoursLimit)
                    )
                {
                    _readDatabaseDirectThreadProc(details);
                    return;
                }

                // Completely empty?
                if (fi.Length == 0L)
                {
                    _readDatabaseDirectThreadProc(details);
                    return;
                }

                try
                {
                    // The container mode follows the same first-server rule as the direct reader.
                    ContainerMode cMode = ContainerMode.Primary;
                    if (!details.FirstServerLoad)
                        cMode = ContainerMode.ServerImpliesSavedDefinition;

                    SchemaReader sr =
                        SchemaReaderFactory.CreateSchemaReaderForSource(cacheFileName, ContainerType.Snapshot,
                            cMode);

                    sr.Tag = details.ConnectionDetails;

                    // Definitions from a snapshot are only forwarded, never saved again.
                    sr.DefinitionsAvailable += _snapshot_sr_DefinitionsAvailable;

                    SchemaContainer sc;

                    try
                    {
                        sc = sr.ReadObjects();
                    }
                    catch (Exception ex)
                    {
                        // wrap in another exception so the catch block falls back to a direct read
                        throw new InvalidDataException("Could not read from serialized schema container", ex);
                    }

                    // Unlike a direct read, the qualification server name is not filled here, so
                    // AddContainer falls back to the container's own server name.
                    sc.Tag = new IntelliPromptCacheDetails(sc, details.QualificationSettings, details.CompletionOptions);

                    // We know this doesn't need a server name qualifier; leave it empty
                    _itemProvider.Clear();

                    ThreadPool.QueueUserWorkItem(
                        _ => _intellipromptCacheThreadProc(new IntelliPromptCacheDetails(sc, details.QualificationSettings, details.CompletionOptions)));

                    // fromCache is true here, which SchemaLoaded consumers see.
                    _objectReadComplete(sc, true, true, null, details);
                }
                catch (InvalidDataException)
                {
                    // The snapshot is unusable, so read the database directly.
                    _readDatabaseDirectThreadProc(details);
                }

                #region Catch thread crash

            }
            catch (Exception ex)
            {
                // Failures outside the snapshot read itself, such as file checks, are reported as
                // failed loads with no container.
                _objectReadComplete(null, false, false, ex, details);
            }

            #endregion
        }

        /// <summary>
        /// Snapshot definitions are forwarded only, so a snapshot is not rewritten from itself.
        /// </summary>
        private void _snapshot_sr_DefinitionsAvailable(object sender, SchemaReadCompleteEvent e)
        {
            DefinitionsAvailable.Raise(this,
                new DefinitionsAvailableEvent(e.Container, e.Container.OriginalSource));
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "External exceptions unknown")]
        private void _schemaCacheThreadProc(SchemaCacheDetails scd)
        {
            // Saves a container snapshot to the cache file for its connection. SchemaCached is
            // raised whenever the save step does not throw, including when the container or
            // connection details are null and nothing was written. On any exception the partly
            // written file is deleted, so the next load will not use it.
            string s = CacheableDatabaseConnectionDetails.GetCacheableFileName(scd.ConnectionDetails, CacheLocation);

            try
            {
                // We want to serialize whatever we have so far.
                if (!(scd.Container == null || scd.ConnectionDetails == null))
                    scd.Container.SaveSnapshot(s);

                SchemaCached.Raise(this, EventArgs.Empty);
            }
            catch (Exception)
            {
                // Clean up after ourselves in case the serialization went wrong
                try
                {
                    File.Delete(s);
                }
                catch (IOException)
                {
                    // Obviously the file is in use.  Whatever has it will notice on the next load
                    // that it is bad and try again
                }
            }
        }

        /// <summary>
        /// Most of these events are raised from thread-pool threads. SchemaLoading is raised on the
        /// thread that called LoadSchema or ExtendSchemaCoverage.
        /// </summary>
        public event EventHandler<EventArgs> CodeCompletionAvailable;
        public event EventHandler<CredentialNeededEventArgs> CredentialNeeded;
        public event EventHandler<DefinitionsAvailableEvent> DefinitionsAvailable;
        public event EventHandler<EventArgs> SchemaCached;
        public event EventHandler<SchemaLoadedEvent> SchemaLoaded;
        public event EventHandler<SchemaLoadingEvent> SchemaLoading;

        /// <summary>
        /// Backing field for Loading. It is read and written only inside _lockObject.
        /// </summary>
        private bool _loading;

        /// <summary>
        /// Occurs when the Loading state of the broker changes.
        /// </summary>
        public event EventHandler<EventArgs> LoadingChanged;

        /// <summary>
        /// Directory for snapshot files, shared by all instances. The constructor creates it, and
        /// GetCacheableFileName builds file names inside it.
        /// </summary>
        private static readonly string CacheLocation = CoreStorageProvider.Path + "ContainerCache";

        #region Implementation of IContainerResolver

        /// <summary>
        /// Synonym resolution calls this to find the container a synonym points into, using the
        /// same server and database rules as direct lookups.
        /// </summary>
        public SchemaContainer ResolveContainer(string serverName, string databaseName)
        {
            return GetContainerForServerAndDatabase(serverName, databaseName);
        }

        #endregion

        #region Implementation of IEnumerable extensions

        /// <summary>
        /// Gets the list of available containers.
        /// </summary>
        public IEnumerable<SchemaContainer> Containers
        {
            // Exposes the live list itself, which worker threads may change while a caller
            // enumerates it.
            get { return _containers; }
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
        /// </returns>
        public IEnumerator<SchemaContainer> GetEnumerator()
        {
            return _containers.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>
        /// An <see cref="T:System.Collections.IEnumerator"/> object that can be used to iterate through the collection.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return _containers.GetEnumerator();
        }
        #endregion

        /// <summary>
        /// Set once in the constructor from the options provider and read by every lookup and
        /// loader.
        /// </summary>
        public CodeCompletionOptions CompletionOptions { get;  }

        public void ClearCompletionCache()
        {
            // Drops cached completion items so the next GetItemsFor call builds them again.
            _itemProvider.Clear();
        }

        public IEnumerable<ISqlCompletionItem> GetItemsFor(CodeCompletionListType listType, bool forceNonQualified)
        {
            // The provider receives every loaded container and this broker, so completion lists
            // cover extension databases as well as the primary.
            return _itemProvider.GetItemsFor(listType, _containers, CompletionOptions, this, forceNonQualified);
        }
    }
}
