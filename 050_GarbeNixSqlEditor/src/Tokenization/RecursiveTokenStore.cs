/*
 * Builds a tree of SQL tokens from a flat pre-parsed token list and works out which data stores
 * can be referenced at a given token or at the caret. The public constructor calls AddChildTokens,
 * which turns each parenthesized run into a nested store built by the same constructor.
 * AssignCollectionWordType then labels each nested group from the tokens before it, and
 * AssignCaret marks the caret leaf and records it, with its level, on every ancestor.
 * InitializeDataStorageObjects must run next so the initializer can attach data stores to tokens;
 * HasColumns, AccessibleDataStores and the cursor properties read those attachments by walking
 * ParentStore links and set-operator segments. ReadableCursorAccessibleDataStores caches its first
 * result, so a read before initialization fixes the answer for all later reads. The CODE_ANALYSIS
 * symbol keeps the SuppressMessage attributes on the classifier in the compiled output.
 */
#define CODE_ANALYSIS

using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Extensions;
using Garvibex.SchemaEngine.SchemaElements;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Sql.Parsing;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.SchemaHandling;
using GarbeNix.SqlEditor.Tokenization.Entities;
using GarbeNix.SqlEditor.Tokenization.Stores;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Each instance is either a leaf token (ChildTokens null, Text set by the leaf constructor) or
    /// a group for one parenthesized run (ChildTokens set, Text never assigned). Enumerating a
    /// store yields its direct children, and ParentStore links each node back to the group that
    /// holds it.
    /// </summary>
    public class RecursiveTokenStore : IEnumerable<RecursiveTokenStore>
    {
        #region Fields
        /// <summary>
        /// Holds the result of ReadableCursorAccessibleDataStores after its first read. Nothing in
        /// this class resets it, so later changes to the tree or to the attached data stores are
        /// not reflected in that property.
        /// </summary>
        private IList<DataStore> _readableCursorAccessibleDataStoreCache;

        #region Static Fields

        /// <summary>
        /// Word types of groups that can see data stores from enclosing query levels.
        /// _isCorrelatedChild tests a store and every one of its ancestors against this set, and
        /// AddCorrelatedChildStores then scans outward one level at a time.
        /// </summary>
        private static readonly HashSet<TokenWordType> CorrelatedChildTypes = new HashSet<TokenWordType>
        {
            TokenWordType.CorrelatedSubQuery,
            TokenWordType.FunctionParameterList,
            TokenWordType.ScalarSubQuery,
            TokenWordType.PivotClause,
            TokenWordType.UnpivotClause,
            TokenWordType.OverClause
        };

        /// <summary>
        /// Word types of list-like groups, such as column lists, key lists and VALUES rows.
        /// AddParentStores takes their accessible stores from the enclosing level rather than from
        /// inside the list, and keeps climbing while the level it reaches is also one of these
        /// types.
        /// </summary>
        private static readonly HashSet<TokenWordType> ParentStoreTypes = new HashSet<TokenWordType>
        {
            TokenWordType.FunctionParameterList,
            TokenWordType.SubQueryColumnAliasListClause,
            TokenWordType.ValuesList,
            TokenWordType.IncludeClause,
            TokenWordType.InsertTargetColumnsList,
            TokenWordType.OutputIntoClause,
            TokenWordType.MergeInsertColumnsClause,
            TokenWordType.IndexConstraintKeyList,
            TokenWordType.IndexKeyList,
            TokenWordType.ForeignKeyConstraintKeyList,
            TokenWordType.ForeignKeyConstraintReferencedKeyList,
            TokenWordType.FullTextIndexColumnClause,
            TokenWordType.FullTextIndexColumnDropClause,
			TokenWordType.IndexKeyList
        };

        /// <summary>
        /// Shared leaf with empty text, range (1,1), Unknown type and no parent. Because it is a
        /// leaf, it has Count 0, its indexer returns null and it enumerates nothing.
        /// </summary>
        internal static readonly RecursiveTokenStore Empty = new RecursiveTokenStore(
            new TokenStorage(string.Empty, new TextRange(1, 1), TokenWordType.Unknown), null);

        #endregion
        #endregion

        #region Properties and Methods

        #region Pre-parsing

        /// <summary>
        /// Set by AssignCaret on the leaf whose range contains or ends at the caret offset. This
        /// includes the empty leaf that AssignCaret inserts into a group that covers the caret
        /// while none of its children does.
        /// </summary>
        public bool IsCaret { get; private set; }

        /// <summary>
        /// Set on every ancestor of the caret leaf by AssignCaret, so any store on the path from
        /// the root can reach the caret token directly; CursorAccessibleDataStores starts from it.
        /// </summary>
        public RecursiveTokenStore CaretToken { get; private set; }

        public bool IsCursorReference { get; set; }

        /// <summary>
        /// True when the attached data store has at least one column. A CTE name may still have an
        /// empty column list while its body is known, so the sibling two places later is also
        /// checked: in "cte AS (subquery)" the name is at i, AS at i + 1 and the CteSubQuery group
        /// at i + 2, and a data store on that group is enough.
        /// </summary>
        public bool HasColumns
        {
            get
            {
                if (AssociatedDataStore != null)
                {
                    if (AssociatedDataStore.StoreType == DataStoreType.Cte)
                    {
                        if (AssociatedDataStore.Columns != null && AssociatedDataStore.Columns.Count > 0)
                            return true;

                        if (ParentStore != null)
                        {
                            // IndexOf is a linear scan of the parent's children. The bound i <
                            // Count - 2 keeps i + 2 inside the list.
                            var i = ParentStore.IndexOf(this);

                            if (i < ParentStore.Count - 2)
                            {
                                var rts = ParentStore[i + 2];

                                if (rts != null && rts.WordType == TokenWordType.CteSubQuery && rts.AssociatedDataStore != null)
                                    return true;
                            }
                        }
                    }

                    else if (AssociatedDataStore.Columns != null)
                        return AssociatedDataStore.Columns.Count > 0;
                }

                return false;
            }
        }

        public bool HasAlias
        {
            get { return AssociatedDataStore != null && !string.IsNullOrEmpty(AssociatedDataStore.Alias); }
        }

        /// <summary>
        /// The sibling just before this one in the parent group, found by rescanning the parent
        /// with IndexOf on every read. Returns null for the first child and for a store with no
        /// parent.
        /// </summary>
        public RecursiveTokenStore PreviousToken
        {
            get
            {
                if (ParentStore != null)
                {
                    var i = ParentStore.IndexOf(this);

                    if (i > 0)
                        return ParentStore[i - 1];
                }

                return null;
            }
        }

        public RecursiveTokenStore NextToken
        {
            get
            {
                if (ParentStore != null)
                {
                    var i = ParentStore.IndexOf(this);

                    // Returns null for the last child and, through the ParentStore check, for the
                    // root. Like PreviousToken, it rescans the parent's children on every read.
                    if (i < ParentStore.ChildTokens.Count - 1)
                        return ParentStore[i + 1];
                }

                return null;
            }
        }

        #region ParentStore

        /// <summary>
        /// Set only by the constructors. InitializeDataStorageObjects adds the root to a holder
        /// group without touching this, so the root keeps a null parent.
        /// </summary>
        public RecursiveTokenStore ParentStore { get; private set; }

        #endregion
        #region Count

        /// <summary>
        /// Number of direct children. Leaves report 0 because their ChildTokens is null, and so do
        /// empty groups.
        /// </summary>
        public int Count
        {
            get { return ChildTokens != null ? ChildTokens.Count : 0; }
        }

        #endregion
        #region AllDataStoreColumns

        /// <summary>
        /// Flattens AccessibleDataStores into store/column pairs, one pair per column, in store
        /// order and then column order. Each read rebuilds the list and recomputes the accessible
        /// stores from scratch.
        /// </summary>
        public PairedList<DataStore, DataStoreColumn> AllDataStoreColumns
        {
            get
            {
                var dictionary = new PairedList<DataStore, DataStoreColumn>();

                foreach (var dataStore in AccessibleDataStores)
                {
                    foreach (var dataStoreColumn in dataStore.Columns)
                        dictionary.Add(dataStore, dataStoreColumn);
                }

                return dictionary;
            }
        }

        #endregion

        public bool IsAliasOrIdentifier
        {
            get { return WordType == TokenWordType.Alias || WordType == TokenWordType.Identifier; }
        }

        public bool IsAliasIdentifierOrStringDefault
        {
            get
            {
                return WordType == TokenWordType.Alias
                       || WordType == TokenWordType.Identifier
                       || WordType == TokenWordType.StringDefault;
            }
        }

        /// <summary>
        /// Filled only by InitializeDataStorageObjects from the CTE stores gathered in the work
        /// data, and null before that call.
        /// </summary>
        public IList<RecursiveTokenStore> AccessibleCtes { get; private set; }

        #region AccessibleDataStores

        /// <summary>
        /// Data stores whose columns can be referenced at this token. A token inside a PIVOT or
        /// UNPIVOT group sees only that group's pivot source. Otherwise a leaf, meaning any word
        /// type outside the store range tested by _isStoreType, is resolved in its parent group at
        /// its own position, while a group is resolved over all of its own children. The group is
        /// then handled as correlated, as a parent-store list, or generically, in that order of
        /// preference.
        /// </summary>
        public IList<DataStore> AccessibleDataStores
        {
            get
            {
                var dataStoreList = new List<DataStore>();

                var store = this;

                // Remember the original type before any corrections
                var currentStoreType = store.WordType;

                // Use the pivoted source when inside a PIVOT or UNPIVOT clause
                for (var parent = this; parent != null; parent = parent.ParentStore)
                {
                    // The nearest PIVOT or UNPIVOT group at or above this token decides the
                    // outcome. If that group has no pivotable source, the code falls through to
                    // the normal lookup instead of checking groups higher up.
                    if (parent.WordType == TokenWordType.PivotClause || parent.WordType == TokenWordType.UnpivotClause)
                    {
                        if (parent.AssociatedDataStore == null || parent.AssociatedDataStore.PivotableDataStore == null)
                            break;

                        dataStoreList.Add(parent.AssociatedDataStore.PivotableDataStore);

                        return dataStoreList;
                    }
                }

                // A value of -1 makes _getBoundedStore return every child, which is what a group
                // needs when it asks about itself.
                var searchIndex = -1;

                // Go with the parent token unless this is a primitive store
                if (!_isStoreType(currentStoreType))
                {
                    // A leaf is resolved in its containing group, and searchIndex is set to its
                    // position there, so only the set-operator segment around it is scanned.
                    store = ParentStore;

                    if (store != null)
                    {
                        currentStoreType = store.WordType;

                        if (store.ChildTokens != null)
                            searchIndex = store.ChildTokens.IndexOf(this);
                    }
                }

                if (store != null)
                {
                    // _isCorrelatedChild also looks at ancestors, so a correlated enclosing group
                    // takes precedence over the group's own list type.
                    if (_isCorrelatedChild(store))
                        AddCorrelatedChildStores(store, dataStoreList, searchIndex);

                    else if (_isParentStoreWordType(currentStoreType))
                        AddParentStores(store, searchIndex, dataStoreList);

                    else
                        AddGenericStores(store, searchIndex, dataStoreList);
                }

                // Empty when neither a pivot source nor any store with columns is found. The list
                // is rebuilt on every read.
                return dataStoreList;
            }
        }

        /// <summary>
        /// Collects stores from one group only. It takes the set-operator segment around the index,
        /// then adds virtual inserted or deleted stores when an OUTPUT keyword precedes the index.
        /// </summary>
        private static void AddGenericStores(RecursiveTokenStore initialStore, int currentSearchIndex,
            List<DataStore> dataStoreList)
        {
            // Go to all other levels
            var boundedStore = _getBoundedStore(initialStore, currentSearchIndex);
            
            foreach (var rts in boundedStore)
            {
                // HasColumns removes stores with no known columns, and Alias tokens and
                // CteSubQuery groups are skipped as well.
                if (rts.HasColumns && rts.WordType != TokenWordType.Alias && rts.WordType != TokenWordType.CteSubQuery && rts.AssociatedDataStore != null)
                {
                    if (rts.AssociatedDataStore.Source != null)
                    {
                        // Stores whose Source token is a CTE column list or a CTE body are left
                        // out here. Stores with no Source are kept.
                        if (rts.AssociatedDataStore.Source.WordType != TokenWordType.CteColumnsClause && rts.AssociatedDataStore.Source.WordType != TokenWordType.CteSubQuery)
                            dataStoreList.Add(rts.AssociatedDataStore);
                    }
                    else
                    {
                        dataStoreList.Add(rts.AssociatedDataStore);
                    }
                }
            }

            // If reading backwards, go back one more in order to skip 'INTO'
            var keyWord = string.Empty;

            // Reads the keyword at the search position. An index of -1, as used when a group asks
            // about itself, leaves the keyword empty.
            if (currentSearchIndex >= 0 && currentSearchIndex < initialStore.Count)
                keyWord = initialStore[currentSearchIndex].Text;

            // Stepping back one position moves the start off INTO, so the backward walk begins at
            // the token before it.
            if (string.Equals(keyWord, "INTO", System.StringComparison.OrdinalIgnoreCase))
                currentSearchIndex--;

            // Clamped to the last child. An index of -1 stays -1, and the loop below then does not
            // run.
            currentSearchIndex = currentSearchIndex >= initialStore.Count
                ? initialStore.Count - 1
                : currentSearchIndex;

            // Add virtual stores
            for (var i = currentSearchIndex; i >= 0; i--)
            {
                var rts = initialStore[i];

                // Only reserved words matter: identifiers, other tokens and the empty caret leaf
                // are passed over, OUTPUT adds virtual stores, AS is passed over, and any other
                // reserved word ends the walk. Example: with a DeleteTarget store in the list,
                // "DELETE t OUTPUT |" walks back from the caret leaf, meets OUTPUT and adds a
                // "deleted" store built from that target.
                if (rts.WordType == TokenWordType.ReservedWord)
                {
                    if (string.Equals(rts.Text, "OUTPUT", System.StringComparison.OrdinalIgnoreCase))
                    {
                        // The first update, merge, delete or insert target in the list decides
                        // which virtual tables are added. UPDATE and MERGE get both inserted and
                        // deleted, DELETE gets only deleted and INSERT gets only inserted. Each
                        // branch breaks right after adding, so this inner loop never moves on to
                        // the entries it has just appended.
                        foreach (var dataStore in dataStoreList)
                        {
                            if (dataStore.StoreType == DataStoreType.UpdateTarget
                                || dataStore.StoreType == DataStoreType.MergeTarget)
                            {
                                dataStoreList.Add(_getVirtualStore(dataStore, "inserted"));
                                dataStoreList.Add(_getVirtualStore(dataStore, "deleted"));

                                break;
                            }
                            else if (dataStore.StoreType == DataStoreType.DeleteTarget)
                            {
                                dataStoreList.Add(_getVirtualStore(dataStore, "deleted"));

                                break;
                            }
                            else if (dataStore.StoreType == DataStoreType.InsertTarget)
                            {
                                dataStoreList.Add(_getVirtualStore(dataStore, "inserted"));

                                break;
                            }
                        }
                    }
                    else if (!string.Equals(rts.Text, "AS", System.StringComparison.OrdinalIgnoreCase))
                        break;
                }
            }
        }

        /// <summary>
        /// Handles list-like groups. Scanning starts at the group's parent, at the group's own
        /// position, rather than inside the group, and climbs one more level each time the scanned
        /// level is itself a parent-store type. Example: for a caret inside "INSERT INTO t (a, |)",
        /// the list is an InsertTargetColumnsList, so the statement level around it is scanned and
        /// t's store is collected if it has columns.
        /// </summary>
        private static void AddParentStores(RecursiveTokenStore initialStore, 
                                            int currentSearchIndex, List<DataStore> dataStoreList)
        {
            if (initialStore.ParentStore != null)
                currentSearchIndex = initialStore.ParentStore.IndexOf(initialStore);

            initialStore = initialStore.ParentStore;

            while (initialStore != null)
            {
                var boundedStore = _getBoundedStore(initialStore, currentSearchIndex);

                // Unlike AddGenericStores, this does not filter out CteSubQuery groups or
                // CTE-sourced stores, and it adds no virtual OUTPUT stores.
                dataStoreList.AddRange(boundedStore
                        .Where(rts => rts.HasColumns && rts.WordType != TokenWordType.Alias)
                        .Select(rts => rts.AssociatedDataStore));

                // Climbing stops after the first scanned level that is not a parent-store type. A
                // level with no parent also ends the loop, because the next level is then null.
                if (!_isParentStoreWordType(initialStore.WordType))
                    initialStore = null;

                else
                {
                    var tempStore = initialStore.ParentStore;

                    if (tempStore != null)
                        currentSearchIndex = tempStore.IndexOf(initialStore);

                    initialStore = tempStore;
                }
            }
        }

        /// <summary>
        /// Scans the group itself at the given index, then each enclosing level at the position of
        /// the child it came from, continuing while _isCorrelatedChild holds for the level just
        /// scanned. Because that test also covers ancestors, scanning ends after the first level
        /// with no correlated or APPLY-preceded group at or above it. Example: for root &gt;
        /// derived table S &gt; EXISTS group C, C is scanned, then S, and the walk stops there.
        /// </summary>
        private static void AddCorrelatedChildStores(RecursiveTokenStore initialStore, List<DataStore> dataStoreList, 
                                                     int currentSearchIndex)
        {
            while (initialStore != null)
            {
                var boundedStore = _getBoundedStore(initialStore, currentSearchIndex);

                dataStoreList.AddRange(boundedStore.Where(rts => rts.HasColumns && rts.WordType 
                    != TokenWordType.Alias).Select(rts => rts.AssociatedDataStore));

                if (!_isCorrelatedChild(initialStore))
                    initialStore = null;

                else
                {
                    var tempStore = initialStore.ParentStore;

                    if (tempStore != null)
                        currentSearchIndex = tempStore.IndexOf(initialStore);

                    initialStore = tempStore;
                }
            }
        }

        /// <summary>
        /// Builds an "inserted" or "deleted" pseudo-table with an empty alias, VirtualSource type
        /// and the source store's Source, and adds the source store's columns to it.
        /// </summary>
        private static DataStore _getVirtualStore(DataStore sourceStore, string storeName)
        {
            var virtualStore = new DataStore(storeName, string.Empty, false, DataStoreType.VirtualSource, sourceStore.Source);
            
            virtualStore.Columns.AddRange(sourceStore.Columns);

            return virtualStore;
        }

        #endregion
        #region BoundedParentStore

        /// <summary>
        /// The set-operator segment of the parent's children around this token, or null when there
        /// is no parent.
        /// </summary>
        public IList<RecursiveTokenStore> BoundedParentStore
        {
            get
            {
                var parentStore = ParentStore;

                if (parentStore != null)
                {
                    var index = parentStore.IndexOf(this);

                    return _getBoundedStore(parentStore, index);
                }

                return null;
            }
        }

        /// <summary>
        /// Returns the children of one group that belong to the same set-operator branch as the
        /// child at currentSearchIndex; an index outside 0..Count-1, including -1, returns a copy
        /// of all children. Example: for "SELECT a FROM t1 UNION SELECT b FROM t2" and index 6 (b),
        /// the backward walk keeps b and SELECT and stops at UNION at 4. The forward walk then adds
        /// FROM and t2, giving "SELECT b FROM t2".
        /// </summary>
        private static List<RecursiveTokenStore> _getBoundedStore(RecursiveTokenStore store, int currentSearchIndex)
        {
            if (currentSearchIndex < 0 || currentSearchIndex >= store.Count)
                return new List<RecursiveTokenStore>(store);

            var rtsList = new List<RecursiveTokenStore>();

            for (var i = currentSearchIndex; i >= 0; i--)
            {
                // The preceding child's text lets ALL count as a boundary only when it forms
                // "UNION ALL".
                var prevString = i > 0 ? store[i - 1].Text : string.Empty;
                var rts = store[i];
                var text = rts.Text;

                // The child at the start index is never treated as a boundary. A start on UNION
                // therefore keeps the branch before it as well as the branch after it.
                if ((string.Equals(text, "UNION", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(text, "EXCEPT", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(text, "INTERSECT", System.StringComparison.OrdinalIgnoreCase) || (string.Equals(text, "ALL", System.StringComparison.OrdinalIgnoreCase) && string.Equals(prevString, "UNION", System.StringComparison.OrdinalIgnoreCase))) && i != currentSearchIndex)
                    break;

                // Inserting at the front keeps document order while walking backwards.
                rtsList.Insert(0, rts);
            }

            // The forward walk has no ALL check. An ALL after UNION is never reached, because
            // UNION itself stops the walk first.
            for (var i = currentSearchIndex + 1; i < store.Count; i++)
            {
                var rts = store[i];
                var text = rts.Text;

                if (string.Equals(text, "UNION", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(text, "EXCEPT", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(text, "INTERSECT", System.StringComparison.OrdinalIgnoreCase))
                    break;

                rtsList.Add(rts);
            }

            return rtsList;
        }

        /// <summary>
        /// Word types whose numeric value lies between 1000 and 1999 count as store types.
        /// AccessibleDataStores resolves a token of any other type through its parent group, so
        /// this depends on how TokenWordType is numbered.
        /// </summary>
        private static bool _isStoreType(TokenWordType twt)
        {
            var intVal = (int)twt;

            return intVal >= 1000 && intVal < 2000;
        }

        /// <summary>
        /// True when the store or any ancestor has a correlated word type or directly follows an
        /// APPLY keyword in its own parent. The APPLY test goes through PreviousToken, which
        /// rescans that parent.
        /// </summary>
        private static bool _isCorrelatedChild(RecursiveTokenStore rts)
        {
            for (; rts != null; rts = rts.ParentStore)
            {
                if (CorrelatedChildTypes.Contains(rts.WordType))
                    return true;

                if (rts.PreviousToken != null && rts.PreviousToken.Text != null && rts.PreviousToken.Text.Equals("APPLY", System.StringComparison.OrdinalIgnoreCase))
                    return true;
            }

            return false;
        }

        private static bool _isParentStoreWordType(TokenWordType twt)
        {
            return ParentStoreTypes.Contains(twt);
        }

        #endregion
        #region CursorAccessibleDataStores

        /// <summary>
        /// Gets the cursor accessible data stores.
        /// </summary>
        public IList<DataStore> CursorAccessibleDataStores
        {
            get
            {
                // Resolved from the caret leaf that AssignCaret recorded on every ancestor, so any
                // store on the path from the root gives the same answer. With no caret token the
                // result is an empty list, and it is recomputed on every read.
                var caretToken = CaretToken;
                if (caretToken == null)
                {
                    return new List<DataStore>(0);
                }

                return caretToken.AccessibleDataStores;
            }
        }

        #endregion
        #region ReadableCursorAccessibleDataStores

        /// <summary>
        /// Caret-visible stores reduced to one entry per EffectiveName, compared
        /// case-insensitively. The first read is cached in _readableCursorAccessibleDataStoreCache
        /// and returned unchanged on every later read.
        /// </summary>
        public IList<DataStore> ReadableCursorAccessibleDataStores
        {
            get
            {
                if (_readableCursorAccessibleDataStoreCache != null)
                    return _readableCursorAccessibleDataStoreCache;

                var dataStoreLookup = new Dictionary<string, DataStore>(System.StringComparer.OrdinalIgnoreCase);

                foreach (var accessibleDataStore in CursorAccessibleDataStores)
                {
                    var key = accessibleDataStore.EffectiveName;
                    DataStore store;
                    if (!dataStoreLookup.TryGetValue(key, out store))
                    {
                        // A pivoted store is kept only when the cursor level or one of its
                        // ancestors is a PIVOT or UNPIVOT group. It is then kept as a Source-typed
                        // copy with the same identifier, alias, prefix flag, source and columns;
                        // with no such group it is left out of the result.
                        if (accessibleDataStore.IsPivoted)
                        {
                            for (var parent = CursorLevelStore; parent != null; parent = parent.ParentStore)
                            {
                                if (parent.WordType != TokenWordType.PivotClause
                                        && parent.WordType != TokenWordType.UnpivotClause)
                                    continue;

                                var virtualDataStore = new DataStore(accessibleDataStore.Identifier,
                                    accessibleDataStore.Alias,
                                    accessibleDataStore.IdentifierPrefixable,
                                    DataStoreType.Source, accessibleDataStore.Source);

                                virtualDataStore.Columns.AddRange(accessibleDataStore.Columns);
                                dataStoreLookup.Add(key, virtualDataStore);

                                break;
                            }
                        }
                        else
                            dataStoreLookup.Add(key, accessibleDataStore);
                    }
                    else
                    {
                        // On a name clash, a strict target already in the map is replaced by a
                        // strict source of the same name, and every other clash keeps the first
                        // entry. Example: if t is met first as an update target and then as a
                        // source, the source entry is kept.
                        if (DataStoreCategorizer.IsStrictTargetType(store.StoreType)
                            && DataStoreCategorizer.IsStrictSourceType(accessibleDataStore.StoreType))
                        {
                            dataStoreLookup[key] = accessibleDataStore;
                        }
                    }
                }

                _readableCursorAccessibleDataStoreCache = new List<DataStore>(dataStoreLookup.Values);

                return _readableCursorAccessibleDataStoreCache;
            }
        }

        #endregion
        #endregion
        #region Post-parsing Initialization
        /// <summary>
        /// Leaf constructor. ChildTokens stays null, and that is how Count, the indexer, ToString
        /// and AssignCaret tell a leaf from a group.
        /// </summary>
        private RecursiveTokenStore(TokenStorage token, RecursiveTokenStore parent)
        {
            Range = token.Range;
            ParentStore = parent;
            Text = token.Text;
            WordType = token.WordType;

            // If this is a keyword, but contains non-keyword letters
            if (WordType == TokenWordType.ReservedWord && !SqlWordIdentifier.IsPureKeyword(Text))
            {
                // A reserved word whose text is not a pure keyword, as judged by
                // SqlWordIdentifier.IsPureKeyword, is handled as an identifier from here on.
                // IsNonPureReservedWord keeps the fact that the tokenizer had marked it reserved.
                WordType = TokenWordType.Identifier;
                IsNonPureReservedWord = true;
            }
        }

        /// <summary>
        /// Group constructor. It builds the children from the pre-parsed tokens, then types each
        /// new sub-group in ascending position order, so a later sub-group's rule can rely on types
        /// already given to earlier ones, such as a previous ValuesList or CteColumnsClause.
        /// </summary>
        private RecursiveTokenStore(PreParsedTokenStore tokenStore, RecursiveTokenStore parent, TextRange range, 
            bool isRoot)
        {
            Range = range;
            ParentStore = parent;
            ChildTokens = new List<RecursiveTokenStore>();

            // AddChildTokens returns only the positions of sub-groups, so leaves keep the word
            // type from the tokenizer. AssignCaret walks the whole subtree, so running it only
            // from the outermost constructor marks the caret once instead of once per nesting
            // level.
            foreach (var i in AddChildTokens(tokenStore))
                AssignCollectionWordType(i);

            // Only initialize caret position once
            if (isRoot)
                AssignCaret(this, tokenStore.CursorOffset);
        }

        /// <summary>
        /// Public entry point. It treats the given tokens as the outermost group and marks the
        /// caret from tokenStore.CursorOffset, while nested groups go through the private
        /// constructor with isRoot false.
        /// </summary>
        public RecursiveTokenStore(PreParsedTokenStore tokenStore, RecursiveTokenStore parent, TextRange range)
            : this(tokenStore, parent, range, true)
        {}

        /// <summary>
        /// Leaves print their text, and groups print their children space-separated inside
        /// parentheses, recursively, so the root is wrapped too, e.g. "(SELECT x FROM (SELECT y))".
        /// Empty groups print "(&lt;empty&gt;)" because Aggregate without a seed throws on an empty
        /// sequence.
        /// </summary>
        public override string ToString()
        {
            if (ChildTokens == null)
                return Text;

            if (ChildTokens.Count == 0)
                return "(<empty>)";

            var str = "(" + ChildTokens.Select(x => x.ToString()).Aggregate((x, y) => x + " " + y) + ")";

            return str;
        }

        /// <summary>
        /// Marks the caret by recursing over the whole tree. A leaf whose range contains or ends at
        /// caretOffset gets IsCaret, and every ancestor records it as CaretToken and records its
        /// parent as CursorLevelStore; when several leaves match, the last one visited in document
        /// order wins. A group that covers the caret while none of its children does gets an empty
        /// Unknown leaf inserted at the caret.
        /// </summary>
        private static void AssignCaret(RecursiveTokenStore tokenStore, int caretOffset)
        {
            if (tokenStore.Range.ContainsOrEndsWith(caretOffset))
            {
                if (tokenStore.ChildTokens == null)
                {
                    tokenStore.IsCaret = true;

                    for (var parent = tokenStore.ParentStore; parent != null; parent = parent.ParentStore)
                    {
                        parent.CaretToken = tokenStore;
                        parent.CursorLevelStore = tokenStore.ParentStore;
                    }
                }
                else if (!tokenStore.ChildTokens.Any(x => x.Range.ContainsOrEndsWith(caretOffset)))
                {
                    // The empty leaf goes before the first child that starts after the caret, or
                    // at the end when none does, so the children stay in offset order.
                    var parent = tokenStore;
                    var store = new RecursiveTokenStore(new TokenStorage(string.Empty,
                        new TextRange(caretOffset), TokenWordType.Unknown), tokenStore);
                    var inserted = false;

                    for (var i = 0; i < tokenStore.ChildTokens.Count; i++)
                    {
                        if (tokenStore.ChildTokens[i].Range.StartOffset > caretOffset)
                        {
                            tokenStore.ChildTokens.Insert(i, store);
                            inserted = true;
                            break;
                        }
                    }

                    if (!inserted)
                        tokenStore.ChildTokens.Add(store);

                    // This loop starts at the group itself, while the leaf case above starts at
                    // the leaf's parent.
                    while (parent != null)
                    {
                        parent.CaretToken = store;
                        parent.CursorLevelStore = tokenStore.ParentStore;
                        parent = parent.ParentStore;
                    }
                }
            }

            // The recursion visits every child, including a leaf inserted just above.
            foreach (var childToken in tokenStore)
                AssignCaret(childToken, caretOffset);
        }

        /// <summary>
        /// Turns the flat token list into this group's children. Each "(" starts a sub-group that
        /// is built recursively from the tokens up to its matching close parenthesis, and every
        /// other token becomes a leaf. Returns the child positions of the sub-groups in ascending
        /// order.
        /// </summary>
        private ICollection<int> AddChildTokens(PreParsedTokenStore tokenStore)
        {
            // Init vars
            var subCollIndices = new List<int>();

            for (var i = 0; i < tokenStore.Count; i++)
            {
                var store = tokenStore[i];

                // Opening parentheses at this level are found by text, while closing and nested
                // parentheses below are tracked by word type.
                if (store.Text == "(")
                {
                    // A "(" right after a function or identifier is read as an argument list,
                    // which may end early at a reserved word. The checks below undo this for table
                    // definitions and for index or statistics column lists.
                    var isFunction = false;

                    if (ChildTokens.Count > 0)
                    {
                        var type = ChildTokens[ChildTokens.Count - 1].WordType;

                        if (type == TokenWordType.Function
                            || type == TokenWordType.Identifier)
                            isFunction = true;
                    }

                    // ChildTokens[Count - 1] is the name just before "(", so Count - 2, Count - 3
                    // and Count - 4 are the tokens one, two and three places before that name.
                    // Example: in "CREATE INDEX ix ON t (", t is last, ON is at Count - 2 and
                    // INDEX at Count - 4, so the list is not treated as a function call.
                    if (ChildTokens.Count > 3)
                    {
                        var last = ChildTokens[ChildTokens.Count - 2].Text;
                        var beforeLast = ChildTokens[ChildTokens.Count - 3].Text;
                        var threeBack = ChildTokens[ChildTokens.Count - 4].Text;

                        if (string.Equals(last, "TABLE", System.StringComparison.OrdinalIgnoreCase)
                            || (string.Equals(last, "ON", System.StringComparison.OrdinalIgnoreCase)
                            && (string.Equals(beforeLast, "INDEX", System.StringComparison.OrdinalIgnoreCase) || string.Equals(threeBack, "INDEX", System.StringComparison.OrdinalIgnoreCase) || string.Equals(threeBack, "STATISTICS", System.StringComparison.OrdinalIgnoreCase))))
                            isFunction = false;
                    }
                    else if (ChildTokens.Count > 2)
                    {
                        var last = ChildTokens[ChildTokens.Count - 2].Text;
                        var beforeLast = ChildTokens[ChildTokens.Count - 3].Text;

                        if (string.Equals(last, "TABLE", System.StringComparison.OrdinalIgnoreCase)
                            || (string.Equals(last, "ON", System.StringComparison.OrdinalIgnoreCase)
                            && string.Equals(beforeLast, "INDEX", System.StringComparison.OrdinalIgnoreCase)))
                            isFunction = false;
                    }
                    else if (ChildTokens.Count > 1 && string.Equals(ChildTokens[ChildTokens.Count - 2].Text, "TABLE", System.StringComparison.OrdinalIgnoreCase))
                        isFunction = false;

                    // Create text range
                    var startOffset = store.Range.StartOffset;
                    var endOffset = store.Range.EndOffset;

                    // Create subcollection
                    var storeList = new List<TokenStorage>();
                    // Depth of parentheses nested inside the sub-group. Only at depth 0 can a
                    // close parenthesis end the group or a reserved word cut a function list
                    // short.
                    var parenthCounter = 0;

                    // Get sub-collection
                    for (i++; i < tokenStore.Count; i++)
                    {
                        store = tokenStore[i];

                        // Is child of "(" of subcollection
                        if (parenthCounter == 0)
                        {
                            // The matching close parenthesis ends the group and is not stored in
                            // it; the outer loop's increment then moves past it. With no match,
                            // the group runs to the end of the token list.
                            if (store.WordType == TokenWordType.CloseParenthesis)
                            {
                                endOffset = store.Range.EndOffset;
                                break;
                            }

                            // In a function list, a reserved word at depth 0 ends the list unless
                            // it is the first token, as DISTINCT is in "COUNT(DISTINCT a)".
                            // Stepping i back lets the outer loop handle that word again as a
                            // sibling of this group.
                            if (store.WordType == TokenWordType.ReservedWord && isFunction)
                            {
                                // If not at start of sub-collection, then this is end of param list
                                if (storeList.Count != 0)
                                {
                                    i--;
                                    endOffset = store.Range.EndOffset;
                                    break;
                                }
                            }
                        }

                        // Add store to sub-collection, collecting text end offset
                        storeList.Add(store);
                        // Nested parentheses are copied as plain tokens, and the child constructor
                        // groups them again at its own level.
                        endOffset = store.Range.EndOffset;

                        // Increment or decrement parenthCounter
                        if (store.WordType == TokenWordType.CloseParenthesis)
                            parenthCounter--;

                        else if (store.WordType == TokenWordType.OpenParenthesis)
                            parenthCounter++;
                    }

                    // Create sub-collection, add to main collection
                    var subCollection = new PreParsedTokenStore(storeList, tokenStore.CursorOffset);

                    // The sub-group's future index is recorded first. It is constructed before
                    // being added, so while its own word types are assigned, this group's last
                    // child is still the token before its "(".
                    subCollIndices.Add(ChildTokens.Count);
                    // The cursor offset is handed down with the tokens, and isRoot false keeps
                    // AssignCaret from running inside the nested construction.
                    var subStore = new RecursiveTokenStore(subCollection, this,
                        new TextRange(startOffset, endOffset), false);
                    ChildTokens.Add(subStore);
                }
                else
                {
                    var rts = new RecursiveTokenStore(store, this);

                    ChildTokens.Add(rts);
                }
            }

            return subCollIndices;
        }

        /// <summary>
        /// Assigns a word type to this store.
        /// </summary>
        /// <remarks> performance critical. Do not refactor. </remarks>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity",
            Justification = "Parsing identifier code, faster inlined.")]
        [SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode",
            Justification = "Parsing identifier code, faster inlined.")]
        private void AssignCollectionWordType(int i)
        {
            // Classifies the sub-group at child position i from the tokens before it, testing
            // rules in a fixed order where the first match returns. right is i - 1, left i - 2,
            // oneBackS i - 3, twoBackS i - 4, threeBackS i - 5, oneBackPS i - 6, twoBackPS i - 7
            // and threeBackPS i - 8, and missing positions read as empty text or Unknown. Example:
            // in "INSERT INTO t (", right is t, left is INTO and oneBackS is INSERT.
            var threeBackPS = (i > 7) ? ChildTokens[i - 8].Text : string.Empty;
            var twoBackPS = (i > 6) ? ChildTokens[i - 7].Text : string.Empty;
            var oneBackPS = (i > 5) ? ChildTokens[i - 6].Text : string.Empty;
            var threeBackS = (i > 4) ? ChildTokens[i - 5].Text : string.Empty;
            var twoBackS = (i > 3) ? ChildTokens[i - 4].Text : string.Empty;
            var oneBackS = (i > 2) ? ChildTokens[i - 3].Text : string.Empty;
            var left = (i > 1) ? ChildTokens[i - 2].Text : string.Empty;
            var right = (i > 0) ? ChildTokens[i - 1].Text : string.Empty;
            var twoBackType = (i > 3) ? ChildTokens[i - 4].WordType : TokenWordType.Unknown;
            var oneBackType = (i > 2) ? ChildTokens[i - 3].WordType : TokenWordType.Unknown;
            var leftType = (i > 1) ? ChildTokens[i - 2].WordType : TokenWordType.Unknown;
            var rightType = (i > 0) ? ChildTokens[i - 1].WordType : TokenWordType.Unknown;
 
            // Function param list
            if (rightType == TokenWordType.Function)
            {
                ChildTokens[i].WordType = TokenWordType.FunctionParameterList;
                return;
            }

            // Sub-query
            if (string.Equals(right, "WITH", System.StringComparison.OrdinalIgnoreCase))
            {
                // GRID_GEOMETRY WITH clause
                if (string.Equals(left, "GEOMETRY_GRID", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.GeometryGridWithClause;
                    return;
                }

                // GRID_GEOGRAPHY WITH clause
                if (string.Equals(left, "GEOGRAPHY_GRID", System.StringComparison.OrdinalIgnoreCase))
                {
							 	ChildTokens[i].WordType = TokenWordType.GeographyGridWithClause;
					return;
}
                // WITH clause
                    else
                    {
                    // After WITH, a DML word three or four places back makes the group a table
                    // hint on a write target. "INSERT t WITH (" gives oneBackS INSERT, and "DELETE
                    // FROM t WITH (" gives twoBackS DELETE.
                    if (string.Equals(oneBackS, "INSERT", System.StringComparison.OrdinalIgnoreCase)
                            || string.Equals(oneBackS, "INTO", System.StringComparison.OrdinalIgnoreCase)
                            || string.Equals(oneBackS, "UPDATE", System.StringComparison.OrdinalIgnoreCase)
                            || string.Equals(oneBackS, "DELETE", System.StringComparison.OrdinalIgnoreCase)
                            || string.Equals(twoBackS, "DELETE", System.StringComparison.OrdinalIgnoreCase))
                        {
                            // If previous clause is INSERT INTO table, UPDATE table, DELETE [FROM] table
                            ChildTokens[i].WordType = TokenWordType.WriteWithClause;
                            return;
                        }

                        // A WITH after an index key list, two or four places back, gives index
                        // options, as does a statement whose first token is CREATE with INDEX as
                        // the second, third or fourth token. Any other WITH group becomes a read
                        // table hint.
                        if (leftType == TokenWordType.IndexConstraintKeyList || twoBackType == TokenWordType.IndexConstraintKeyList)
                        {
                            ChildTokens[i].WordType = TokenWordType.IndexWithClause;
                        }
                        else
                        {
                            // GET UPDATE TABLE DEFINITION or GET DELETE SAMPLE or CREATE INDEX
                            var count = ChildTokens.Count;
                            // These read the start of the statement in this group, not the tokens
                            // just before i.
                            var first = count > 0 ? ChildTokens[0].Text : string.Empty;
                            var second = count > 1 ? ChildTokens[1].Text : string.Empty;
                            var third = count > 2 ? ChildTokens[2].Text : string.Empty;
                            var fourth = count > 3 ? ChildTokens[3].Text : string.Empty;

                            if (string.Equals(first, "CREATE", System.StringComparison.OrdinalIgnoreCase)
                                && (string.Equals(second, "INDEX", System.StringComparison.OrdinalIgnoreCase)
                                    || string.Equals(third, "INDEX", System.StringComparison.OrdinalIgnoreCase)
                                    || string.Equals(fourth, "INDEX", System.StringComparison.OrdinalIgnoreCase)))
                            {
                                ChildTokens[i].WordType = TokenWordType.IndexWithClause;
                                return;
                            }
                            ChildTokens[i].WordType = TokenWordType.ReadWithClause;
                        }
                    }
                // Every WITH case returns here, so none of the rules below ever sees a group that
                // follows WITH.
                return;
                }

                // OPTION clause
                if (string.Equals(right, "OPTION", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.OptionClause;
                    return;
                }

                // INCLUDE clause
                if (string.Equals(right, "INCLUDE", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.IncludeClause;
                    return;
                }

				// VALUES clause
                if (string.Equals(right, "VALUES", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.ValuesList;
                    return;
                }

                // VALUES list
                if (string.Equals(right, ",", System.StringComparison.OrdinalIgnoreCase)
                            && (leftType == TokenWordType.ValuesList))
                {
                    ChildTokens[i].WordType = TokenWordType.ValuesList;
                    return;
                }

                // Partition FUNCTION
                if (rightType == TokenWordType.Identifier 
                    && string.Equals(left, "FUNCTION", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(oneBackS, "PARTITION", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.PartitionFunctionTypeClause;
                    return;
                }

                // Any group right after TO is typed as partition scheme destinations, whatever
                // statement it appears in.
                if (string.Equals(right, "TO", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.PartitionSchemeDestinationClause;
                    return;
                }

                // "SET CONVERSATION PRIORITY"
                if (string.Equals(right, "SET", System.StringComparison.OrdinalIgnoreCase)
                            && string.Equals(left, "CONVERSATION", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.BrokerPrioritySetClause;
                    return;
                }

                // "ON INDEX COLUMN(s)
                if (rightType == TokenWordType.Identifier
                && string.Equals(left, "ON", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(oneBackS, "INDEX", System.StringComparison.OrdinalIgnoreCase)
					&& string.Equals(twoBackS, "FULLTEXT", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.FullTextIndexColumnClause;
                    return;
                }
                
                // ADD | DROP INDEX
                if (string.Equals(right, "ADD", System.StringComparison.OrdinalIgnoreCase) || string.Equals(right, "DROP", System.StringComparison.OrdinalIgnoreCase))
                {
                    // Matches "FULLTEXT INDEX ON t ADD (" or "... DROP (": right is the verb, left
                    // t, oneBackS ON, twoBackS INDEX and threeBackS FULLTEXT.
                    if (leftType == TokenWordType.Identifier
                        && string.Equals(oneBackS, "ON", System.StringComparison.OrdinalIgnoreCase)
                        && string.Equals(twoBackS, "INDEX", System.StringComparison.OrdinalIgnoreCase)
                        && string.Equals(threeBackS, "FULLTEXT", System.StringComparison.OrdinalIgnoreCase))
                    {
                        ChildTokens[i].WordType = string.Equals(right, "ADD", System.StringComparison.OrdinalIgnoreCase) ? TokenWordType.FullTextIndexColumnAddClause : TokenWordType.FullTextIndexColumnDropClause;
                        return;
                    }
                }

					
                // Insert with column list for SELECT INTO statement and the MERGE OUTPUT clause
                if (string.Equals(left, "INSERT", System.StringComparison.OrdinalIgnoreCase)
                    || (string.Equals(oneBackS, "INSERT", System.StringComparison.OrdinalIgnoreCase) && (string.Equals(left, "INTO", System.StringComparison.OrdinalIgnoreCase)))
                    || (string.Equals(twoBackS, "INSERT", System.StringComparison.OrdinalIgnoreCase) && (string.Equals(oneBackS, "TOP", System.StringComparison.OrdinalIgnoreCase) || string.Equals(left, "WITH", System.StringComparison.OrdinalIgnoreCase)))
                    || (string.Equals(threeBackS, "INSERT", System.StringComparison.OrdinalIgnoreCase) && ((string.Equals(twoBackS, "TOP", System.StringComparison.OrdinalIgnoreCase) || (string.Equals(twoBackS, "INTO", System.StringComparison.OrdinalIgnoreCase))) && (string.Equals(left, "WITH", System.StringComparison.OrdinalIgnoreCase) || string.Equals(left, "INTO", System.StringComparison.OrdinalIgnoreCase) || string.Equals(left, "PERCENT", System.StringComparison.OrdinalIgnoreCase))))
                    || (string.Equals(oneBackPS, "INSERT", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(threeBackS, "TOP", System.StringComparison.OrdinalIgnoreCase)
                    && (string.Equals(left, "WITH", System.StringComparison.OrdinalIgnoreCase) || string.Equals(left, "INTO", System.StringComparison.OrdinalIgnoreCase)))
                    || (string.Equals(twoBackPS, "INSERT", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(oneBackPS, "TOP", System.StringComparison.OrdinalIgnoreCase)
                    && (string.Equals(twoBackS, "PERCENT", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(twoBackS, "INTO", System.StringComparison.OrdinalIgnoreCase)))
                    || (string.Equals(threeBackPS, "INSERT", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(twoBackPS, "TOP", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(threeBackS, "PERCENT", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(twoBackS, "INTO", System.StringComparison.OrdinalIgnoreCase)))
                {
                    ChildTokens[i].WordType = TokenWordType.InsertTargetColumnsList;
                    return;
                }

                // Merge clause
                if (string.Equals(right, "INSERT", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(left, "THEN", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.MergeInsertColumnsClause;
                    return;
                }

                // If left is WITH or "," and collection right is Identifier, then CTE columns
                if (string.Equals(left, "WITH", System.StringComparison.OrdinalIgnoreCase) || left == ",")
                {
                    if (rightType == TokenWordType.Identifier)
                    {
                        ChildTokens[i].WordType = TokenWordType.CteColumnsClause;
                        return;
                    }
                }

                // Common Table Expression with columns
                if (string.Equals(twoBackS, "WITH", System.StringComparison.OrdinalIgnoreCase) || twoBackS == ",")
                {
                    if (oneBackType == TokenWordType.Identifier
                        && leftType == TokenWordType.CteColumnsClause
                        && string.Equals(right, "AS", System.StringComparison.OrdinalIgnoreCase))
                    {
                        ChildTokens[i].WordType = TokenWordType.CteSubQuery;
                        return;
                    }
                }

                // Common Table Expression without columns
                if (string.Equals(oneBackS, "WITH", System.StringComparison.OrdinalIgnoreCase) || oneBackS == ",")
                {
                    if (leftType == TokenWordType.Identifier
                        && string.Equals(right, "AS", System.StringComparison.OrdinalIgnoreCase))
                    {
                        ChildTokens[i].WordType = TokenWordType.CteSubQuery;
                        return;
                    }
                }

                // A group after FROM, JOIN, APPLY or USING is a derived table.
                if (string.Equals(right, "FROM", System.StringComparison.OrdinalIgnoreCase) || string.Equals(right, "JOIN", System.StringComparison.OrdinalIgnoreCase) || string.Equals(right, "APPLY", System.StringComparison.OrdinalIgnoreCase) || string.Equals(right, "USING", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.SubQuery;
                    return;
                }

                if (string.Equals(right, "PIVOT", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.PivotClause;
                    return;
                }

                if (string.Equals(right, "UNPIVOT", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.UnpivotClause;
                    return;
                }

                // Correlated
                if (string.Equals(right, "ALL", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(right, "ANY", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(right, "EXISTS", System.StringComparison.OrdinalIgnoreCase)
                    || string.Equals(right, "SOME", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.CorrelatedSubQuery;
                    return;
                }

                // The parent's last child is the token before this group's own "(", because this
                // group is not yet added to its parent. For "PIVOT (SUM(x) FOR c IN (...))", the
                // IN list sits in the group opened after PIVOT, so it becomes a PivotInClause; any
                // other IN list is a correlated subquery.
                if (string.Equals(right, "IN", System.StringComparison.OrdinalIgnoreCase))
                {
                    var parentTypeText = string.Empty;
                    var parentCount = ParentStore == null ? 0 : ParentStore.Count;

                    if (parentCount > 0)
                    {
                        var parent = ParentStore[parentCount - 1];

                        if (parent.Text != null)
                            parentTypeText = parent.Text;
                    }

                    if (parentTypeText.Equals("PIVOT", System.StringComparison.OrdinalIgnoreCase))
                        ChildTokens[i].WordType = TokenWordType.PivotInClause;

                    else if (parentTypeText.Equals("UNPIVOT", System.StringComparison.OrdinalIgnoreCase))
                        ChildTokens[i].WordType = TokenWordType.UnpivotInClause;

                    else
                        ChildTokens[i].WordType = TokenWordType.CorrelatedSubQuery;

                    return;
                }

                // DBCC
                if (string.Equals(left, "DBCC", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.DbccParameterList;
                    ChildTokens[i - 1].WordType = TokenWordType.DbccKeyword;
                    return;
                }

                // Table specification
                if ((string.Equals(right, "TABLE", System.StringComparison.OrdinalIgnoreCase) && leftType == TokenWordType.Variable) || (string.Equals(left, "TABLE", System.StringComparison.OrdinalIgnoreCase) && rightType == TokenWordType.Identifier))
                {
                    ChildTokens[i].WordType = TokenWordType.TableSpecification;
                    return;
                }

                // CLUSTERED|NONCLUSTERED KEY|UNIQUE
                if ((string.Equals(right, "CLUSTERED", System.StringComparison.OrdinalIgnoreCase) && ((string.Equals(left, "KEY", System.StringComparison.OrdinalIgnoreCase)) || (string.Equals(left, "UNIQUE", System.StringComparison.OrdinalIgnoreCase)))) || (string.Equals(right, "NONCLUSTERED", System.StringComparison.OrdinalIgnoreCase) && ((string.Equals(left, "KEY", System.StringComparison.OrdinalIgnoreCase)) || (string.Equals(left, "UNIQUE", System.StringComparison.OrdinalIgnoreCase)))))
                {
                    ChildTokens[i].WordType = TokenWordType.IndexConstraintKeyList;
                    return;
                }

                // PRIMARY KEY or UNIQUE
                if ((string.Equals(right, "KEY", System.StringComparison.OrdinalIgnoreCase) && string.Equals(left, "PRIMARY", System.StringComparison.OrdinalIgnoreCase)) || string.Equals(right, "UNIQUE", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.IndexConstraintKeyList;
                    return;
                }

                // INDEX ON table/view
                if (string.Equals(twoBackS, "INDEX", System.StringComparison.OrdinalIgnoreCase) || string.Equals(twoBackS, "STATISTICS", System.StringComparison.OrdinalIgnoreCase))
                {
                    if (oneBackType == TokenWordType.Identifier
                                && string.Equals(left, "ON", System.StringComparison.OrdinalIgnoreCase)
                                && rightType == TokenWordType.Identifier)
                    {
                        ChildTokens[i].WordType = TokenWordType.IndexKeyList;
                        return;
                    }
                }

                // SPATIAL INDEX BOUNDING_BOX
                if (string.Equals(left, "BOUNDING_BOX", System.StringComparison.OrdinalIgnoreCase) && right == "=")
                {
                    ChildTokens[i].WordType = TokenWordType.BoundingBoxList;
                    return;
                }

                // ACTIVATION tasks
                if (string.Equals(right, "ACTIVATION", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.ActivationClause;
                    return;
                }

                // OVER clause
                if (string.Equals(right, "OVER", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.OverClause;
                    return;
                }

                // DEFAULT
                if (string.Equals(right, "DEFAULT", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.DefaultClause;
                    return;
                }

                // ON QUEUE
                if (string.Equals(oneBackS, "ON", System.StringComparison.OrdinalIgnoreCase)
                            && string.Equals(left, "QUEUE", System.StringComparison.OrdinalIgnoreCase)
                            && rightType == TokenWordType.Identifier)
                {
                    ChildTokens[i].WordType = TokenWordType.ServiceContractClause;
                    return;
                }

                // GRID tasks
                if (string.Equals(left, "GRIDS", System.StringComparison.OrdinalIgnoreCase)
                            && right == "=")
                {
                    ChildTokens[i].WordType = TokenWordType.GridsList;
                    return;
                }
                // FOREIGN KEY REFERENCES
                if (string.Equals(right, "KEY", System.StringComparison.OrdinalIgnoreCase)
                    && string.Equals(left, "FOREIGN", System.StringComparison.OrdinalIgnoreCase))
                {
                    ChildTokens[i].WordType = TokenWordType.ForeignKeyConstraintKeyList;
                    return;

                }
                
                // Matches "REFERENCES t (". A data store already attached to the table token
                // before the group is retyped as ForeignKeyTarget.
                if (string.Equals(left, "REFERENCES", System.StringComparison.OrdinalIgnoreCase) 
                    && rightType == TokenWordType.Identifier)
                {
                    ChildTokens[i].WordType = TokenWordType.ForeignKeyConstraintReferencedKeyList;
                    var ds = ChildTokens[i - 1].AssociatedDataStore;

                    if (ds != null) ds.StoreType = DataStoreType.ForeignKeyTarget;
                    return;
                }

                // Function param list unless very start collection
                if (string.Equals(left, "FROM", System.StringComparison.OrdinalIgnoreCase) 
                    || string.Equals(left, "SELECT", System.StringComparison.OrdinalIgnoreCase))
                {
                    if (rightType == TokenWordType.Identifier)
                    {
                        ChildTokens[i].WordType = TokenWordType.FunctionParameterList;

                        return;
                    }
                }

                // Matches "OUTPUT ... INTO @t (", where INTO sits at i - 2 and the nearest
                // reserved word before INTO must be OUTPUT.
                if (string.Equals(left, "INTO", System.StringComparison.OrdinalIgnoreCase))
                {
                    if ((rightType == TokenWordType.Identifier || rightType == TokenWordType.Variable)
                        && i > 2
                        && string.Equals(ChildTokens[i - 2].PreviousReservedWord(), 
                            "OUTPUT", System.StringComparison.OrdinalIgnoreCase))
                    {
                        ChildTokens[i].WordType = TokenWordType.OutputIntoClause;
                        return;
                    }
                }

                // Fallback: a group after any other identifier is taken as function arguments, and
                // anything else as a scalar subquery.
                if (rightType == TokenWordType.Identifier)
                {
                    ChildTokens[i].WordType = TokenWordType.FunctionParameterList;
                }
                else
                {
                    ChildTokens[i].WordType = TokenWordType.ScalarSubQuery;
                }
        }

        /// <summary>
        /// Text of the nearest earlier sibling typed ReservedWord, or null when there is none or no
        /// parent. Tokens that the leaf constructor retyped from reserved word to Identifier are
        /// passed over.
        /// </summary>
        internal string PreviousReservedWord()
        {
            if (ParentStore == null || ParentStore.ChildTokens == null)
                return null;

            for (var i = ParentStore.IndexOf(this) - 1; i >= 0; i--)
            {
                var token = ParentStore.ChildTokens[i];

                if (token.WordType == TokenWordType.ReservedWord)
                    return token.Text;
            }

            return null;
        } 
        #endregion
        #region Store branch properties

        #region IsNonPureReservedWord

        /// <summary>
        /// Gets a value indicating whether this instance is a non pure reserved word.
        /// </summary>
        /// <value><c>true</c> if this instance is a non pure reserved word; otherwise, <c>false</c>.</value>
        public bool IsNonPureReservedWord { get; private set; }

        #endregion
        #region IsInSelectClause

        /// <summary>
        /// Gets a value indicating whether this instance is in select clause.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is in select clause; otherwise, <c>false</c>.
        /// </value>
        public bool IsInSelectClause { get; internal set; }

        #endregion
        #region Range

        /// <summary>
        /// For groups, the range runs from "(" to the matching ")" or to the last collected token;
        /// for the root, it is the range given to the public constructor.
        /// </summary>
        public TextRange Range { get; private set; }

        #endregion
        #region ChildTokens

        /// <summary>
        /// Null for leaves, otherwise the children in document order. AssignCaret may have inserted
        /// an empty caret leaf among them.
        /// </summary>
        internal List<RecursiveTokenStore> ChildTokens { get; private set; }

        #endregion
        #region WordType

        /// <summary>
        /// Leaves take this from the tokenizer and groups from AssignCollectionWordType, and
        /// InitializeDataStorageObjects changes the root to SubQuery.
        /// </summary>
        public TokenWordType WordType { get; internal set; }

        #endregion
        #region AssociatedEntry

        public SysEntry AssociatedEntry { get; internal set; }

        #endregion
        #region AssociatedColumn

        /// <summary>
        /// Gets the associated column. Non-null only if this is a column element.
        /// </summary>
        public DataStoreColumn AssociatedColumn { get; internal set; }

        #endregion
        #region AssociatedColumnMember

        public ClrMemberSysEntry AssociatedColumnMember { get; internal set; }

        #endregion
        #region AssociatedDataStore

        /// <summary>
        /// Gets or sets the associated data store.
        /// </summary>
        /// <value>The associated data store.</value>
        public DataStore AssociatedDataStore { get; internal set; }

        #endregion
        #region Text

        /// <summary>
        /// Null for groups, which are built without text.
        /// </summary>
        public string Text { get; private set; }

        #endregion
        #region DataStoreList

        /// <summary>
        /// Replaced with a new empty list on each InitializeDataStorageObjects call.
        /// </summary>
        public IList<DataStore> DataStoreList { get; internal set; }

        #endregion
        #endregion

        #region Post parsing
        /// <summary>
        /// Attaches data stores to the tree. The root is retyped SubQuery and placed as the only
        /// child of a throwaway holder group, so the initializer treats the whole text as one
        /// subquery. Temporary table definitions for the caret offset and the root's end offset go
        /// into the work data, and the CTE stores it gathers become AccessibleCtes. The holder
        /// never becomes this store's ParentStore.
        /// </summary>
        public void InitializeDataStorageObjects(ISchemaBroker languageBroker, int caretOffset, ITextSnapshot snapshot)
        {
            DataStoreList = new List<DataStore>();

            var store = new RecursiveTokenStore(
                new TokenStorage(string.Empty, new TextRange(1, 1), TokenWordType.Unknown), null)
            {
                ChildTokens = new List<RecursiveTokenStore>()
            };

            WordType = TokenWordType.SubQuery;
            store.ChildTokens.Add(this);

            var tabEntities = VariableFinder.GetTemporaryTableDefinitions(snapshot, caretOffset);
            var wd = new RecursiveTokenStoreWorkData(snapshot, languageBroker, Range.EndOffset, tabEntities);

            RecursiveTokenStoreInitializer.InitialiseDataStorageObjects(store, wd);

            AccessibleCtes = wd.CteStores;
        }

        /// <summary>
        /// Children of the cursor level that start before cursorOffset, stopping at the first that
        /// does not, together with that level's word type. Returns null when no caret level was
        /// recorded.
        /// </summary>
        public PreParsedCursorLevelTokenStore PreCursorLevelTokens(int cursorOffset)
        {
            return CursorLevelStore != null ? new PreParsedCursorLevelTokenStore(
                CursorLevelStore.TakeWhile(rts => rts.Range.StartOffset < cursorOffset).ToList(),
                CursorLevelStore.WordType) : null;
        }

        public DataStoreColumn GetColumnForIdentifier(string identifier, TextRange identifierRange,
                                                      ISchemaBroker broker, out ClrMemberSysEntry member)
        {
            return RecursiveTokenStoreInitializer.GetColumnForIdentifier(this, identifier, identifierRange, broker, 
                out member);
        }

        /// <summary>
        /// Set by AssignCaret on every ancestor of the caret leaf.
        /// </summary>
        public RecursiveTokenStore CursorLevelStore { get; private set; }

        #endregion
        #region Collection members

        #region this[]

        /// <summary>
        /// Returns null for a leaf; for a group, an out-of-range index throws, as List indexing
        /// does.
        /// </summary>
        public RecursiveTokenStore this[int index]
        {
            get { return ChildTokens != null ? ChildTokens[index] : null; }
        }

        /// <summary>
        /// Returns -1 for a leaf or a store that is not a direct child. The match is by reference,
        /// because this class does not override Equals.
        /// </summary>
        public int IndexOf(RecursiveTokenStore child)
        {
            return ChildTokens != null ? ChildTokens.IndexOf(child) : -1;
        }
        #endregion
        #region PreCursorLevelRecursiveTokens

        /// <summary>
        /// Children of the cursor level up to and including the caret leaf. If the caret leaf is
        /// not a direct child of that level, every child is returned.
        /// </summary>
        public IList<RecursiveTokenStore> PreCursorLevelRecursiveTokens
        {
            get
            {
                var tokenList = new List<RecursiveTokenStore>();

                if (CursorLevelStore != null)
                {
                    foreach (var recursiveToken in CursorLevelStore)
                    {
                        tokenList.Add(recursiveToken);

                        if (recursiveToken.IsCaret)
                            break;
                    }
                }

                return tokenList;
            }
        }

        #endregion

        #region IEnumerable implementation

        /// <summary>
        /// Returns a <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
        /// </returns>
        public IEnumerator<RecursiveTokenStore> GetEnumerator()
        {
            // A leaf enumerates nothing, so recursive walks such as AssignCaret need no separate
            // leaf check.
            return (ChildTokens ?? Enumerable.Empty<RecursiveTokenStore>()).GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>
        /// An <see cref="T:System.Collections.IEnumerator"/> object that can be used to iterate through the collection.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion
        #endregion

        /// <summary>
        /// Nearest earlier sibling with the given word type, searching backwards from this store.
        /// Returns null when there is no parent or no match.
        /// </summary>
        internal RecursiveTokenStore FindPreviousSibling(TokenWordType tokenWordType)
        {
            if (ParentStore != null)
            {
                for (var index = ParentStore.IndexOf(this) - 1; index >= 0; index--)
                {
                    var rts = ParentStore[index];

                    if (rts.WordType == tokenWordType)
                        return rts;
                }
            }

            return null;
        }

        #endregion
    }
}
