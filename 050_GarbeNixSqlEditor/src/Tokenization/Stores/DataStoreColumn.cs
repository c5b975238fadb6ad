/*
 * Models one column that a data store yields in parsed SQL. It keeps the sources that feed the
 * column, which are schema columns, typed expressions or bare text ranges, and builds
 * IntelliPrompt tips and completion items from them. A column starts either resolved with one
 * source, or deferred with a store, identifier and range that Resolve later looks up through
 * GetColumn. AddSource merges another column's sources and parks unresolved ones in a list.
 * _resolveUnresolvedSources drains that list once those columns resolve, and both ColumnTip and
 * Resolve run that drain first. InheritColumn copies a column into another store, carrying its
 * sources, ranges, ambiguity and pending sources along.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt;
using GarbeNix.SqlEditor.Properties;
using GarbeNix.SqlEditor.SchemaHandling;
using System.Text;
using System.Globalization;

namespace GarbeNix.SqlEditor.Tokenization.Stores
{
    public class DataStoreColumn
    {
        /// <summary>
        /// Current name. The ColumnName setter copies this value into _originalName the first time
        /// the name changes.
        /// </summary>
        private string _columnName;
        /// <summary>
        /// Editor ranges where this column was referenced. InheritColumn and Resolve copy ranges
        /// from the parent or resolved column, and InheritColumn also appends the new reference
        /// range.
        /// </summary>
        private readonly List<ActiproSoftware.Text.TextRange> _sourceRanges = new List<ActiproSoftware.Text.TextRange>();
        /// <summary>
        /// Null means the original name equals the current one, so OriginalName falls back to
        /// _columnName.
        /// </summary>
        private string _originalName;
        private readonly List<DataStoreColumnSource> _columnSources = new List<DataStoreColumnSource>();
        /// <summary>
        /// Assembly type found through the first source. Null means not found yet, so
        /// IsAssemblyType repeats the lookup on every call until one succeeds.
        /// </summary>
        private SysAssemblyType _typeCache;
        /// <summary>
        /// Only the deferred constructor sets this field and the two below it. Resolve and
        /// UnresolvedChoices use them to look the column up later.
        /// </summary>
        private readonly DataStore _resolvableStore;
        private readonly string _resolvableIdentifier;
        private readonly ActiproSoftware.Text.TextRange _resolvableTextRange;
        /// <summary>
        /// Columns handed to AddSource while still unresolved. They are merged through AddSource
        /// once they resolve, so the duplicate and ambiguity rules apply to them too.
        /// </summary>
        private List<DataStoreColumn> _unresolvedSources;
        /// <summary>
        /// Pending sources copied from an inherited column. When they resolve, their sources are
        /// appended directly, with no duplicate or ambiguity check.
        /// </summary>
        private List<DataStoreColumn> _inheritedUnresolvedSources;

        public string ColumnName
        {
            get { return _columnName; }
            // Only the first rename records the old name. For example, a column created as
            // "Total", renamed to "T" and then to "X", keeps OriginalName "Total".
            set
            {
                if (_originalName == null)
                {
                    _originalName = _columnName;
                }
                _columnName = value;
            }
        }

        public bool IsLValue { get; set; }

        /// <summary>
        /// When true, InheritColumn gives the new column this column's OriginalName; otherwise it
        /// gives the current ColumnName.
        /// </summary>
        public bool OriginalNameIsInheritable { get; set; }

        public string OriginalName
        {
            get
            {
                return _originalName ?? _columnName;
            }
            set
            {
                _originalName = value;
            }
        }

        public TextRange ResolvableTextRange
        {
            get { return _resolvableTextRange; }
        }

        public IList<TextRange> SourceRanges
        {
            get
            {
                return _sourceRanges;
            }
        }

        /// <summary>
        /// The source(s) in the SQL and DB that produce this column
        /// </summary>
        public IList<DataStoreColumnSource> ColumnSources
        {
            get { return _columnSources; }
        }

        /// <summary>
        /// Looks only at the first source. If that source has a schema column, the column's user
        /// type is looked up in its container. Otherwise a non-empty TypeName is resolved through
        /// the broker. A missing source, a non-assembly type or a null broker leaves the cache
        /// null.
        /// </summary>
        private void _seedTypeCache(ISchemaBroker broker)
        {
            if (_columnSources.Count > 0)
            {
                DataStoreColumnSource columnSource = _columnSources[0];
                if (columnSource != null)
                {
                    if (columnSource.ColumnEntry != null)
                    {
                        SysColumn column = columnSource.ColumnEntry;
                        if (column != null)
                        {
                            // The type is found by the column's UserTypeID inside the container
                            // that holds the column.
                            SysEntry type = column.Container.GetClassedObject(DatabaseObjectClass.Type, column.UserTypeID);
                            SysAssemblyType typeModelData = type as SysAssemblyType;
                            if (typeModelData != null)
                            {
                                _typeCache = typeModelData;
                                return;
                            }
                        }
                    }
                    else if (!string.IsNullOrEmpty(columnSource.TypeName) && broker != null)
                    {
                        SysEntry simpleModelData = broker.GetTypeEntryForIdentifier(columnSource.TypeName);
                        SysAssemblyType typeModelData = simpleModelData as SysAssemblyType;
                        if (typeModelData != null)
                        {
                            _typeCache = typeModelData;
                            return;
                        }
                    }
                }
            }
            _typeCache = null;
        }

        /// <summary>
        /// A null cache means the type has not been found, so each call with a null cache reruns
        /// _seedTypeCache, possibly with a different broker.
        /// </summary>
        public bool IsAssemblyType(ISchemaBroker broker)
        {
            if (_typeCache == null)
            {
                _seedTypeCache(broker);
            }

            return _typeCache != null;
        }

        /// <summary>
        /// Matches case-insensitively and checks methods before properties, so a method wins when
        /// both share a name. Returns null when the column has no assembly type or no member
        /// matches.
        /// </summary>
        public ClrMemberSysEntry GetMember(string memberName, ISchemaBroker broker)
        {
            if (!IsAssemblyType(broker))
            {
                return null;
            }

            foreach (SysAssemblyTypeMethod candidateMethod in _typeCache.Methods)
            {
                if (string.Equals(candidateMethod.Name, memberName, StringComparison.OrdinalIgnoreCase))
                {
                    return candidateMethod;
                }
            }

            return _typeCache.Properties.FirstOrDefault(satp => string.Equals(satp.Name, memberName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Set by the three resolved constructors and by inheritance. A deferred column becomes
        /// resolved only when Resolve finds a resolved match.
        /// </summary>
        public bool IsResolved { get; private set; }

        /// <summary>
        /// Set by AddResolvedSource when it merges a source that isn't treated as a duplicate.
        /// ColumnTip then lists every source instead of details.
        /// </summary>
        public bool IsAmbiguous { get; private set; }

        /// <summary>
        /// Set when the column inherited from, or resolved through, was ambiguous in either sense.
        /// ColumnTip then shows the type as "Ambiguous".
        /// </summary>
        public bool TypeIsAmbiguous { get; private set; }

        /// <summary>
        /// True only when there is exactly one source and that source's schema column is flagged
        /// hidden.
        /// </summary>
        public bool IsHidden
        {
            get
            {
                return _columnSources.Count == 1 && _columnSources[0].ColumnEntry != null && _columnSources[0].ColumnEntry.IsHidden;
            }
        }

        /// <summary>
        /// Speculative columns are columns that aren't in any source, because SELECT * was used somewhere.  
        /// The idea is that matching with one of these is meant to say that we aren't sure it exists in a source table/view/etc.
        /// This allows us to color reasonable columns without saying they absolutely exist
        /// </summary>
        public bool IsSpeculative { get; set; }

        /// <summary>
        /// Returns false when there are no sources or the first source has no store.
        /// </summary>
        public bool FirstSourceMatchesStoreType(DataStoreType type)
        {
            if (_columnSources.Count > 0)
            {
                DataStoreColumnSource ds = _columnSources[0];
                if (ds != null && ds.Store != null)
                {
                    return ds.Store.StoreType == type;
                }
            }
            return false;
        }

        /// <summary>
        /// Deferred constructor: it adds no sources and leaves IsResolved false, so Resolve must
        /// run before the column has content. Unlike the other constructors, it stores columnName
        /// unsplit.
        /// </summary>
        public DataStoreColumn(String columnName, String columnIdentifier, DataStore resolvableStore, TextRange resolvableTextRange)
        {
            _columnName = columnName;
            _resolvableStore = resolvableStore;
            _resolvableIdentifier = columnIdentifier;
            _resolvableTextRange = resolvableTextRange;
        }

        /// <summary>
        /// Keeps only the last part returned by SplitToSqlIdentifierParts. The single source
        /// carries only a store and a range, so ColumnTip treats it as an expression.
        /// </summary>
        public DataStoreColumn(String columnName, TextRange originalDataSourceRange, DataStore store)
        {
            _columnSources.Add(new DataStoreColumnSource(store, originalDataSourceRange));
            _columnName = columnName.SplitToSqlIdentifierParts().Last();
            IsResolved = true;
        }

        /// <summary>
        /// The name comes from the schema entry, and a null entry throws. The source's type
        /// description is taken from that entry.
        /// </summary>
        public DataStoreColumn(SysColumn columnEntry, TextRange originalDataSourceRange, DataStore store)
        {
            if (columnEntry == null)
            {
                throw new ArgumentNullException("columnEntry");
            }

            _columnSources.Add(new DataStoreColumnSource(store, originalDataSourceRange, columnEntry));
            _columnName = columnEntry.Name;
            IsResolved = true;
        }

        /// <summary>
        /// The source's TypeName lets _seedTypeCache resolve an assembly type through the broker,
        /// and its TypeDescription feeds the tip.
        /// </summary>
        public DataStoreColumn(String columnName, String typeDescription, String typeName, TextRange originalDataSourceRange, DataStore store)
        {
            _columnSources.Add(new DataStoreColumnSource(store, originalDataSourceRange, typeDescription, typeName));
            _columnName = columnName.SplitToSqlIdentifierParts().Last();
            IsResolved = true;
        }

        /// <summary>
        /// An empty name falls back to the parent's ColumnName. The initializer runs after the
        /// private constructor and sets _originalName directly, bypassing the setter. For example,
        /// a parent created as "Total" and renamed "T" gives OriginalName "Total" if
        /// OriginalNameIsInheritable is true, else "T".
        /// </summary>
        public static DataStoreColumn InheritColumn(string name, DataStoreColumn column, TextRange additionalSourceRange, DataStore store)
        {
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }

            var newColumn = new DataStoreColumn(string.IsNullOrEmpty(name) ? column.ColumnName : name,
                column,
                additionalSourceRange,
                store)
            {
                _originalName = column.OriginalNameIsInheritable ? column.OriginalName : column.ColumnName
            };

            return newColumn;
        }

        /// <summary>
        /// Each parent source is rewrapped so that Store becomes the new store, or stays the
        /// parent's store when store is null, while OriginalStore is kept. The parent's ambiguity
        /// is recorded only as TypeIsAmbiguous, so the new column is not itself shown as an
        /// ambiguous reference. The pending list is copied so that draining it here leaves the
        /// parent's list intact.
        /// </summary>
        private DataStoreColumn(string name, DataStoreColumn column, TextRange additionalSourceRange, DataStore store)
        {
            IsResolved = true;
            if (column._unresolvedSources != null)
            {
                _inheritedUnresolvedSources = new List<DataStoreColumn>(column._unresolvedSources);
            }

            foreach (DataStoreColumnSource src in column._columnSources)
            {
                _columnSources.Add(new DataStoreColumnSource(store ?? src.Store, src));
            }

            if ((column.IsAmbiguous || column.TypeIsAmbiguous))
            {
                TypeIsAmbiguous = true;
            }

            if (column._sourceRanges != null)
            {
                _sourceRanges.AddRange(column._sourceRanges);
            }

            // The parent's ranges are copied first, then the new reference range is appended.
            _sourceRanges.Add(additionalSourceRange);
            _columnName = name.SplitToSqlIdentifierParts().Last();
        }

        /// <summary>
        /// Constructs a list of collection items describing the possible sources for this column, if any.  This may be applicable
        /// for deferred DataStoreColumns that aren't resolved yet
        /// </summary>
        public IList<IntelliPromptMemberListItem> AmbiguousChoices(ISqlEditor editor)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            List<IntelliPromptMemberListItem> results = new List<IntelliPromptMemberListItem>(); ;

            if (_columnSources != null)
            {
                int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Column);
                foreach (DataStoreColumnSource dscs in _columnSources)
                {
                    if (dscs.Store != null)
                    {
                        string sourceName = dscs.Store.InsertableName(editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);
                        if (!string.IsNullOrEmpty(sourceName))
                        {
                            string display = string.Format(
                                CultureInfo.InvariantCulture,
                                Resources.DataStoreColumn_AmbiguousChoices__0___1_,
                                sourceName,
                                _columnName.DelimitSqlIdentifier(editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary));

                            results.Add(new IntelliPromptMemberListItem(display, imageIndex, ColumnTip(editor, sourceName, dscs), true));
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Constructs a list of collection items describing the possible sources for this column, if any.  This may be applicable
        /// for deferred DataStoreColumns that aren't resolved yet
        /// </summary>
        public IList<IntelliPromptMemberListItem> UnresolvedChoices(ISqlEditor editor)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            List<IntelliPromptMemberListItem> results = new List<IntelliPromptMemberListItem>(); ;

            if (_resolvableStore.Columns != null)
            {
                int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Column);
                foreach (DataStoreColumn option in _resolvableStore.Columns)
                {

                    // for unresolved tables we should always be using  the name
                    var insertionText = _resolvableStore.InsertableName(editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary)
                        + "."
                        + option.ColumnName.DelimitSqlIdentifier(editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);

                    results.Add(new IntelliPromptMemberListItem(option.ColumnName, 
                                                                imageIndex,
                                                                option.ColumnTip(editor, _resolvableStore.InsertableName(false)), 
                                                                insertionText, 
                                                                string.Empty, 
                                                                null,
                                                                true));
                }
            }
            return results;
        }

        /// <summary>
        /// Constructs a tip describing this column in the context of.  
        /// </summary>
        public string ColumnTip(ISqlEditor editor)
        {
            return ColumnTip(editor, string.Empty, null);
        }

        /// <summary>
        /// Constructs a tip describing this column in the context of.  
        /// </summary>
        /// <param name="editor">The editor on which the tip is being displayed</param> 
        /// <param name="immediateSource">The immediate source, such as "SalesOrderHeader", that underlies this column.  May be empty, but if there are multiple underlying storage choices, it can be exposed with different identifiers</param>
        public string ColumnTip(ISqlEditor editor, string immediateSource)
        {
            return ColumnTip(editor, immediateSource, null);
        }

        /// <summary>
        /// Constructs a tip describing this column in the context of.  
        /// </summary>
        /// <param name="editor">The editor on which the tip is being displayed, used to assist in intelligently formatting sources</param>
        /// <param name="immediateSource">The immediate source, such as "dbo.SalesOrderHeader", that underlies this column.  This is what is actually used to qualify the column, if any qualification is performed in the editor, and may have multiple alternatives in the case of ambiguous sources</param> 
        /// <param name="specificSource">If identified, the specific column source being referenced.  This can be null if specificity is not required</param>
        public string ColumnTip(ISqlEditor editor, string immediateSource, DataStoreColumnSource specificSource)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            StringBuilder sb = new StringBuilder(128);
            _resolveUnresolvedSources();

            if (!IsResolved)
            {
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.UnresolvedColumn);
                sb.Append(IntelliPromptCache.Image(imageIndex))
                    .Append(" ")
                    .Append(IntelliPromptCache.FailureHeading("Unresolved Column"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                    .Append(_columnName);
                  
                string sourceName = _resolvableStore?.InsertableName(false);
                if (!string.IsNullOrEmpty(sourceName))
                {
                    sb.Append("<br/><br/>")
                        .Append(IntelliPromptCache.Heading("Source:"))
                        .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(sourceName);
                }
            }
            else if (IsAmbiguous && specificSource == null)
            {
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.AmbiguousColumn);
                sb.Append(IntelliPromptCache.Image(imageIndex))
                    .Append(" ")
                    .Append(IntelliPromptCache.FailureHeading("Ambiguous Column"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                    .Append(_columnName);
                sb.Append("<br/><br/>")
                    .Append(IntelliPromptCache.FailureHeading("Ambiguous Reference:", false));
                foreach (DataStoreColumnSource dscs in _columnSources)
                {
                    var sourceName = dscs.Store?.InsertableName(false);
                    if (!string.IsNullOrEmpty(sourceName))
                    {
                        sb.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                        sb.Append(sourceName);
                    }
                }
            }
            else
            {
                ColumnTip(editor, immediateSource, specificSource, sb);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Appends the detailed tip. It uses specificSource, or the first source when none is
        /// given. The type and source section is chosen in this order: ambiguous type, schema
        /// column, type description, and finally an expression showing its source text.
        /// </summary>
        private void ColumnTip(ISqlEditor editor, string immediateSource, DataStoreColumnSource specificSource, StringBuilder sb)
        {
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Column);
            sb.Append(IntelliPromptCache.Image(imageIndex))
                .Append(" ")
                .Append(IntelliPromptCache.Heading("Column"))
                .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                .Append(_columnName);

            SysColumn entry = null;
            DataStore store = null;
            string typeDescription = string.Empty;
            // Zero-length default, used when the column has no sources.
            TextRange dataSourceRange = new TextRange(0, 0);
            string theImmediateSource = immediateSource;

            if (specificSource == null)
            {
                if (_columnSources.Count > 0)
                {
                    entry = _columnSources[0].ColumnEntry;
                    store = _columnSources[0].Store;
                    typeDescription = _columnSources[0].TypeDescription;
                    dataSourceRange = _columnSources[0].OriginalDataSourceRange;
                    if (string.IsNullOrEmpty(theImmediateSource))
                    {
                        theImmediateSource = _columnSources[0].Store.InsertableName(false);
                    }
                }
            }
            else
            {
                entry = specificSource.ColumnEntry;
                store = specificSource.Store;
                typeDescription = specificSource.TypeDescription;
                dataSourceRange = specificSource.OriginalDataSourceRange;
                // A specific source always replaces the caller's immediateSource with its own
                // store name.
                theImmediateSource = specificSource.Store.InsertableName(false);
            }

            if (TypeIsAmbiguous)
            {
                sb.Append("<br/><br/>")
                    .Append(IntelliPromptCache.Heading("Type:"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                    .Append(IntelliPromptCache.InvalidTypeDescription("Ambiguous"));
                if (!string.IsNullOrEmpty(theImmediateSource))
                {
                    sb.Append("<br/><br/>")
                        .Append(IntelliPromptCache.Heading("Source:"))
                        .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(theImmediateSource);
                }
            }
            else if (entry != null)
            {
                sb.Append("<br/><br/>")
                    .Append(IntelliPromptCache.Heading("Type:"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                    .Append(IntelliPromptCache.TypeDescription(entry.DataTypeDescription));
                SysEntry genericBackReference = entry.ParentObject;
                if (genericBackReference != null)
                {
                    StringBuilder sbOrigSource = new StringBuilder();
                    // The schema object's name is prefixed only for stores outside the primary
                    // container. A different server adds both server and database, while the same
                    // server with a different database adds only the database. Case is ignored in
                    // both comparisons.
                    if (store != null && editor != null && !store.IsFromPrimaryContainer)
                    {
                        if (!string.Equals(store.Server, editor.Broker.PrimaryServerName, StringComparison.OrdinalIgnoreCase))
                        {
                            sbOrigSource.Append(store.Server.DelimitSqlIdentifier()).Append(".");
                            sbOrigSource.Append(store.Database.DelimitSqlIdentifier()).Append(".");
                        }
                        else if (!string.Equals(store.Database, editor.Broker.PrimaryDatabaseName, StringComparison.OrdinalIgnoreCase))
                        {
                           sbOrigSource.Append( store.Database.DelimitSqlIdentifier() ).Append(".");
                        }
                    }
                    sbOrigSource.Append(genericBackReference.ObjectQualifiedName);
                    string originalSourceLine = sbOrigSource.ToString();

                    if (!string.IsNullOrEmpty(theImmediateSource))
                    {
                        sb.Append("<br/><br/>")
                            .Append(IntelliPromptCache.Heading("Source in query:"))
                            .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                        sb.Append(theImmediateSource);

                        // "Original Source" appears only when the qualified origin differs,
                        // ignoring case, from the name used in the query. It ends with the
                        // delimited column name.
                        if (!string.Equals(originalSourceLine, theImmediateSource, StringComparison.OrdinalIgnoreCase))
                        {
                            sb.Append("<br/><br/>")
                                .Append(IntelliPromptCache.Heading("Original Source:"))
                                .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                            sb.Append(originalSourceLine);
                            sb.Append(".");
                            sb.Append(entry.Name.DelimitSqlIdentifier());
                        }
                    }
                    else
                    {
                        sb.Append("<br/><br/>")
                            .Append(IntelliPromptCache.Heading("Source:"))
                            .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");

                        sb.Append(originalSourceLine);
                        sb.Append(".");
                        sb.Append(entry.Name.DelimitSqlIdentifier());
                    }

                }

            }
            else if (!string.IsNullOrEmpty(typeDescription))
            {
                sb.Append("<br/><br/>")
                    .Append(IntelliPromptCache.Heading("Type:"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                    .Append(IntelliPromptCache.TypeDescription(typeDescription));

                // Reads the first source's OriginalStore even when a specific source was chosen
                // above.
                string originalTableName = null;
                if (_columnSources.Count > 0)
                {
                    originalTableName = _columnSources[0].OriginalStore.InsertableName(false);
                }
                if (originalTableName != null)
                {
                    if (!string.IsNullOrEmpty(theImmediateSource))
                    {
                        sb.Append("<br/><br/>")
                            .Append(IntelliPromptCache.Heading("Source in query:"))
                            .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                        sb.Append(theImmediateSource);
                        if (!string.Equals(originalTableName, theImmediateSource, StringComparison.OrdinalIgnoreCase))
                        {
                            sb.Append("<br/><br/>")
                                .Append(IntelliPromptCache.Heading("Original Source:"))
                                .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                            sb.Append(originalTableName);
                        }
                    }
                    else
                    {
                        sb.Append("<br/><br/>");
                        sb.Append(IntelliPromptCache.Heading("Source:"))
                            .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                        sb.Append(originalTableName);
                    }
                }
            }
            else 
            {
                sb.Append("<br/><br/>")
                    .Append(IntelliPromptCache.Heading("Type:"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                    .Append(IntelliPromptCache.TypeDescription("Expression"));

                // Expression sources show their SQL text taken from the snapshot range and
                // HTML-escaped. For example, a 75-character expression shows its first 60
                // characters followed by the ellipsis resource.
                if (store != null)
                {
                    string srcText = editor.CurrentSnapshot.GetSafeSubstring(dataSourceRange);
                    if (srcText.Length > 60)
                    {
                        srcText = srcText.Substring(0, 60) + Resources.Ellipsis;
                    }
                    sb.Append("<br/><br/>")
                        .Append(IntelliPromptCache.Heading("Source:"))
                        .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    if (!string.IsNullOrEmpty(theImmediateSource))
                    {
                        sb.Append(theImmediateSource);
                        sb.Append("<br/><br/>")
                            .Append(IntelliPromptCache.Heading("Original Source:"))
                            .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    }
                    sb.Append(ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.HtmlContentProvider.Escape(srcText));
                }
            }
        }

        /// <summary>
        /// A null source is ignored. Resolved sources merge now, and unresolved ones wait in
        /// _unresolvedSources until a later drain finds them resolved.
        /// </summary>
        public void AddSource(DataStoreColumn source, TextRange sourceIdentifierRange)
        {
            if (source == null)
            {
                return;
            }

            if (source.IsResolved)
            {
                AddResolvedSource(source, sourceIdentifierRange);
            }
            else
            {
                if (_unresolvedSources == null)
                {
                    _unresolvedSources = new List<DataStoreColumn>();
                }

                _unresolvedSources.Add(source);
            }
        }

        /// <summary>
        /// Treats an incoming source as a duplicate when any of its ranges equals a range already
        /// held. The two special cases below also mark it as a duplicate. Anything else is appended
        /// and makes the column ambiguous. For example, one held source at range (10,15) plus an
        /// incoming one at (40,45) yields two sources and IsAmbiguous true.
        /// </summary>
        private void AddResolvedSource(DataStoreColumn source, TextRange sourceIdentifierRange)
        {
            if (source._columnSources != null)
            {
                bool foundDupe = source._columnSources.Any(dscs =>
                                    _columnSources.Any(dscsLocal => dscs.OriginalDataSourceRange == dscsLocal.OriginalDataSourceRange));

                // The "this" has a (single) declared column, and the incoming source has resolved to a data table or view directly.  This is because the reference was in an ORDER by clause, the declared column name from
                // SELECT 1 AS [C1] ... was applied first, which replaced what would otherwise have been meaningful column information related to the underlying [C1] column in [vT1]
                if (_columnSources.Count == 1 && _columnSources[0].Store != null && (_columnSources[0].Store.StoreType == DataStoreType.SelectProducedColumns ||
                                                                                    _columnSources[0].Store.StoreType == DataStoreType.UpdateTarget))
                {
                    if (source._columnSources.Count == 1 && source._columnSources[0].Store != null &&
                        (source._columnSources[0].Store.StoreType == DataStoreType.Source || source._columnSources[0].Store.StoreType == DataStoreType.VirtualSource))
                    {
                        // The declared column's single source is swapped for the underlying
                        // table's or view's source.
                        _columnSources.Clear();
                        _columnSources.AddRange(source._columnSources);
                        foundDupe = true;
                    }
                }

                // Okay, the opposite of the above.  We have a derived table "source", which we parsed first because we started from a name of a straight or virtual table
                // so this was parsed first, and in turn now we are finding a column reference, which will be a new column of our derived table sources, not a column of the source. 
                // Instead, we allow it to match source columns only if it occurred inside of the source itself.   This is for the derived table, which as an IN clause, like:
                //   select * from Sales.SalesOrderHeader soh 
                //   cross apply ( select * from Sales.SalesOrderDetail sod 
                //   where sod.SalesOrderID = soh.SalesOrderID 
                //   and sod.SalesOrderDetailID = soh.SalesOrderID ) shu
                if (sourceIdentifierRange != TextRange.Deleted && _columnSources.Count == 1 && _columnSources[0].Store != null && _columnSources[0].Store.Source != null &&
                    _columnSources[0].Store.Source.ParentStore != null &&
                    source._columnSources.Count >= 1 && source._columnSources[0].Store != null && source._columnSources[0].Store.Source != null)
                {
                    // The reference counts as this derived table's own column when it sits inside
                    // the parent store's range and the incoming source's store lies outside it.
                    TextRange derivedTableEntireRange = _columnSources[0].Store.Source.ParentStore.Range;
                    if (derivedTableEntireRange.Contains(sourceIdentifierRange) && 
                        !derivedTableEntireRange.Contains(source._columnSources[0].Store.Source.Range))
                    {
                        foundDupe = true;
                    }
                }

                if (!foundDupe)
                {
                    // downgrade to ambiguous
                    IsAmbiguous = true;
                    _columnSources.AddRange(source._columnSources);
                }
            }
        }

        private void _resolveUnresolvedSources()
        {
            if (_unresolvedSources != null)
            {
                // Walks backward so RemoveAt does not shift entries not yet visited. Resolved
                // entries go through AddSource, so the duplicate and ambiguity rules apply.
                for (int i = _unresolvedSources.Count - 1; i >= 0; i--)
                {
                    DataStoreColumn col = _unresolvedSources[i];
                    if (col.IsResolved)
                    {
                        AddSource(col, TextRange.Deleted);
                        _unresolvedSources.RemoveAt(i);
                    }

                }

                if (_unresolvedSources.Count == 0)
                {
                    // Setting the list to null when empty lets later calls skip this loop.
                    _unresolvedSources = null;
                }
            }

            if (_inheritedUnresolvedSources != null)
            {
                for (int i = _inheritedUnresolvedSources.Count - 1; i >= 0; i--)
                {
                    DataStoreColumn col = _inheritedUnresolvedSources[i];
                    if (col.IsResolved)
                    {
                        // Inherited pending sources are appended with their own store and no
                        // duplicate check.
                        foreach (DataStoreColumnSource src in col._columnSources)
                        {
                            _columnSources.Add(new DataStoreColumnSource(src.Store, src));
                        }

                        _inheritedUnresolvedSources.RemoveAt(i);
                    }

                }

                if (_inheritedUnresolvedSources.Count == 0)
                {
                    _inheritedUnresolvedSources = null;
                }
            }
        }

        /// <summary>
        /// Looks up the stored identifier in the deferred store at the stored range. On a resolved
        /// match, its sources are copied with Store retargeted to the deferred store, and its
        /// ambiguity becomes TypeIsAmbiguous. Its ranges are copied too. Pending sources are
        /// drained afterwards, whether or not the lookup succeeded.
        /// </summary>
        public void Resolve()
        {
            DataStoreColumn resolvedCol = _resolvableStore.GetColumn(_resolvableIdentifier, _resolvableTextRange, out _, out _, null);
            if (resolvedCol != null && resolvedCol.IsResolved)
            {
                IsResolved = true;
                foreach (DataStoreColumnSource oldDSCS in resolvedCol._columnSources)
                {
                    _columnSources.Add(new DataStoreColumnSource(_resolvableStore, oldDSCS));
                }

                if ((resolvedCol.IsAmbiguous || resolvedCol.TypeIsAmbiguous))
                {
                    TypeIsAmbiguous = true;
                }
                if (resolvedCol._sourceRanges != null)
                {
                    _sourceRanges.AddRange(resolvedCol._sourceRanges);
                }
            }

            _resolveUnresolvedSources();
        }
    }
}
