/*
 * Builds the code-completion item lists that a SQL editor offers at the caret, with one provider
 * per list type. GetItemsFor looks the requested list type up in the Providers table and calls the
 * matching provider. It passes the caret's token store, the editor and a flag that asks for
 * non-qualified names. Each provider reads the data stores, columns, indexes, constraints or
 * variables reachable from the caret and filters them for the clause being edited. It turns each
 * survivor into a member list item with an icon, an HTML tooltip and the text to insert. Most
 * providers are iterators, so their work runs only when the caller enumerates the result; the
 * join-condition providers fall back on the plain column and data source lists.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.SchemaHandling;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Entities;
using GarbeNix.SqlEditor.Tokenization.Stores;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    #pragma warning disable 1591

    /// <summary>
    /// Provides a dynamic item list using the clicked editor line
    /// </summary>
    public static class DynamicMemberListItemProvider
    {
        #region Provider Mapping

        /// <summary>
        /// Maps each list type served here to its provider. Every provider has the same signature
        /// (caret token store, editor, non-qualified flag), so GetItemsFor can dispatch without
        /// knowing the list type. A list type absent from this table yields no items rather than an
        /// error, so a new provider is only reachable once it is registered here.
        /// </summary>
        private static readonly Dictionary<CodeCompletionListType, Func<RecursiveTokenStore, ISqlEditor, bool, IEnumerable<ISqlCompletionItem>>> Providers
            = new Dictionary<CodeCompletionListType, Func<RecursiveTokenStore, ISqlEditor, bool, IEnumerable<ISqlCompletionItem>>>
                  {
                      {CodeCompletionListType.ScalarVariables, ScalarVariables},
                      {CodeCompletionListType.DataStorageVariables, DataStorageVariables},
                      {CodeCompletionListType.TemporaryTables, TemporaryTables},
                      {CodeCompletionListType.Shortcuts, Shortcuts},
                      {CodeCompletionListType.Snippets, Snippets},
                      {CodeCompletionListType.InsertableVariables, InsertableVariables},
                      {CodeCompletionListType.StatementDataSources, StatementDataSources},
                      {CodeCompletionListType.StatementStartSelectables, StatementStartSelectables},
                      {CodeCompletionListType.AliasedStatementDataSources, AliasedStatementDataSources},
                      {CodeCompletionListType.BracketedSpatialColumns, BracketedSpatialColumns},
                      {CodeCompletionListType.BracketedXmlColumns, BracketedXmlColumns},
                      {CodeCompletionListType.IndexColumns, IndexColumns},
                      {CodeCompletionListType.StatementDataSourceColumns, StatementDataSourceColumns},
                      {CodeCompletionListType.InsertTargetColumns, InsertTargetColumns},
                      {CodeCompletionListType.OutputIntoTargetColumns, OutputIntoTargetColumns},
                      {CodeCompletionListType.MergeTargetColumns, MergeTargetColumns},
                      {CodeCompletionListType.Columns, Columns},
                      {CodeCompletionListType.ReferencedColumns, ReferencedColumns},
                      {CodeCompletionListType.UpdateTargetColumns, UpdateTargetColumns},
                      {CodeCompletionListType.Constraints, Constraints},
                      {CodeCompletionListType.KeyIndexes, KeyIndexes},
                      {CodeCompletionListType.PrimaryXmlIndexes, PrimaryXmlIndexes},
                      {CodeCompletionListType.DisablableConstraints, DisablableConstraints},
                      {CodeCompletionListType.Triggers, Triggers},
                      {CodeCompletionListType.CteDataSources, CteDataSources},
                      {CodeCompletionListType.Selectables, Selectables},
                      {CodeCompletionListType.ForeignKeys, ForeignKeys},
                      {CodeCompletionListType.ColumnForeignKeys, ColumnForeignKeys},
                  };

        #endregion

        #region Provider Getter

        /// <summary>
        /// Entry point for all providers in this class. ForeignKeys and ColumnForeignKeys also call
        /// it to append the plain column and data source lists. tokenStore is not checked here, and
        /// providers dereference it directly, so callers must pass one.
        /// </summary>
        internal static IEnumerable<ISqlCompletionItem> GetItemsFor(CodeCompletionListType listType, RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified = false)
        {
            // A null editor gives an empty sequence, since every provider needs the editor's
            // broker, options, snippets or caret offset.
            if (editor == null)
            {
                return Enumerable.Empty<ISqlCompletionItem>();
            }

            Func<RecursiveTokenStore, ISqlEditor, bool, IEnumerable<ISqlCompletionItem>> provider;
            // Unregistered list types, such as the selectable lists the schema broker serves
            // itself, return an empty sequence. Otherwise the provider's result is returned as is,
            // which for iterator providers means nothing is computed until enumeration.
            return !Providers.TryGetValue(listType, out provider) ? Enumerable.Empty<ISqlCompletionItem>() : provider(tokenStore, editor, forceNonQualified);
        }

        #endregion

        #region Providers

        #region CTEs

        /// <summary>
        /// Offers the CTEs visible from the caret under their simple names, each with a tooltip
        /// that lists the CTE's columns.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> CteDataSources(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            // AccessibleCtes supplies CTE definitions, not references; the store attached to each
            // definition carries the name and the columns.
            IEnumerable<RecursiveTokenStore> cteList = tokenStore.AccessibleCtes;
            foreach (RecursiveTokenStore cteDefinition in cteList)
            {
                DataStore cteStore = cteDefinition.AssociatedDataStore;
                // Only stores whose type is Cte count; an accessible CTE definition with no store
                // or with another store type is skipped without an item.
                if (cteStore != null && cteStore.StoreType == DataStoreType.Cte)
                {
                    TextRange cteDefinitionRange = cteDefinition.Range;
                    // A CTE whose definition ends at or after the caret is left out, which keeps a
                    // CTE from being offered inside its own body. Example: a definition spanning
                    // offsets 10 to 80 with the caret at 50 gives 80 >= 50, so it is skipped; with
                    // the caret at 95 it is offered. CTEs with an empty simple name are skipped
                    // too.
                    if (cteDefinitionRange.EndOffset >= editor.CaretOffset || string.IsNullOrEmpty(cteStore.SimpleName))
                    {
                        continue;
                    }

                    int imageIndex;
                    // The description helper fills imageIndex through its out parameter, so the
                    // icon always matches the tooltip branch chosen for the store.
                    string ttip = _getDataStoreDescription(cteStore, out imageIndex, editor.Broker);
                    yield return new IntelliPromptMemberListItem(cteStore.SimpleName, imageIndex, ttip, cteStore.InsertableName(editor.Broker.CompletionOptions.OnlyDelimitWhenNecessary), string.Empty);
                }
            }
        }

        #endregion

        #region Triggers

        /// <summary>
        /// Lists the triggers of each object behind the data stores readable from the caret, using
        /// the cached item of each trigger entry.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Triggers(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            // The query keeps only stores whose associated entry implements IDataStorageObject.
            // Stores without such an entry, or with none at all, contribute no triggers.
            foreach (IDataStorageObject dso in from store in dataStoreLocations
                                               let ds = store.AssociatedEntry as IDataStorageObject
                                               where ds != null
                                               select ds)
            {
                foreach (SysEntry trigger in dso.Triggers)
                {
                    IntelliPromptCache trgEntryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(trigger, editor.Broker);
                    // The cache holds both a qualified and a non-qualified item per entry, and the
                    // flag picks one, so the same trigger can be inserted with or without its
                    // qualifier.
                    yield return forceNonQualified ? trgEntryCache.NonQualifiedMemberListItem : trgEntryCache.MemberListItem;
                }
            }
        }

        #endregion

        #region Constraints

        /// <summary>
        /// Offers only the check and foreign key constraints of the accessible constrainable
        /// objects. The items are always the non-qualified cached ones, whatever forceNonQualified
        /// says.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> DisablableConstraints(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            foreach (IConstrainableObject cso in from store in dataStoreLocations
                                                 let co = store.AssociatedEntry as IConstrainableObject
                                                 where co != null
                                                 select co)
            {
                foreach (var entry in cso.Constraints)
                {
                    // Any constraint whose subclass is neither CheckConstraint nor
                    // ForeignKeyConstraint is skipped before its cache entry is fetched.
                    if (entry.ObjectSubClass != DatabaseObjectSubClass.CheckConstraint
                        && entry.ObjectSubClass != DatabaseObjectSubClass.ForeignKeyConstraint)
                    {
                        continue;
                    }

                    IntelliPromptCache entryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, editor.Broker);
                    yield return entryCache.NonQualifiedMemberListItem;
                }
            }
        }

        /// <summary>
        /// Offers the primary XML indexes of each accessible storage object, always as
        /// non-qualified items.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> PrimaryXmlIndexes(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            foreach (IDataStorageObject dso in from store in dataStoreLocations
                                               let ds = store.AssociatedEntry as IDataStorageObject
                                               where ds != null
                                               select ds)
            {
                foreach (SysIndexObject index in dso.Indexes)
                {
                    SysXmlIndex entry = index as SysXmlIndex;
                    // Indexes that are not SysXmlIndex fail the cast and are skipped. XML indexes
                    // whose SecondaryType is anything other than None are skipped as well.
                    if (entry == null || entry.SecondaryType != XmlIndexSecondaryType.None)
                    {
                        continue;
                    }

                    IntelliPromptCache entryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, editor.Broker);
                    yield return entryCache.NonQualifiedMemberListItem;
                }
            }
        }

        /// <summary>
        /// Offers key indexes in two modes. When the clause at the caret is a read-with clause, it
        /// finds the nearest preceding token tied to a storage object and offers that object's
        /// KeyIndex entries, each inserted in parentheses. Otherwise it offers every unique index
        /// of the readable data stores.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> KeyIndexes(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            RecursiveTokenStore includeClause = tokenStore.CursorLevelStore;
            if (tokenStore.CursorLevelStore != null && tokenStore.CursorLevelStore.WordType == TokenWordType.ReadWithClause)
            {
                includeClause = tokenStore.CursorLevelStore;

                // Walks back token by token from the clause until a token whose associated entry
                // is a storage object turns up. If none is found before the walk runs out, no
                // items are produced.
                while (includeClause != null)
                {
                    IDataStorageObject dso = includeClause.AssociatedEntry as IDataStorageObject;
                    if (dso != null)
                    {
                        foreach (SysIndexObject entry in dso.Indexes)
                        {
                            if (entry.ObjectSubClass != DatabaseObjectSubClass.KeyIndex)
                            {
                                continue;
                            }

                            IntelliPromptCache entryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, editor.Broker);
                            IntelliPromptMemberListItem memberItem = entryCache.NonQualifiedMemberListItem;
                            // The cached item is copied with its insert text wrapped in
                            // parentheses, so choosing an index named IX_A inserts "(IX_A)". The
                            // cached item itself is left untouched.
                            yield return new IntelliPromptMemberListItem(memberItem.Text, memberItem.ImageIndex, memberItem.Description, "(" + memberItem.AutoCompletePreText + ")", string.Empty);
                        }
                        // Only the first storage object found is used; the walk stops there even
                        // if that object had no key indexes.
                        break;
                    }

                    includeClause = includeClause.PreviousToken;
                }

                // Ends the iterator here, so the unique-index listing below is never mixed into
                // the read-with clause list.
                yield break;
            }

            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            // This path tests IsUniqueIndex rather than the KeyIndex subclass used above, so the
            // two modes can offer different sets of indexes for the same table.
            foreach (SysIndexObject entry in from store in dataStoreLocations
                                             let dso = store.AssociatedEntry as IDataStorageObject
                                             where dso != null
                                             from index in dso.Indexes
                                             where index.IsUniqueIndex
                                             select index)
            {
                IntelliPromptCache entryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, editor.Broker);
                yield return entryCache.NonQualifiedMemberListItem;
            }
        }

        /// <summary>
        /// Offers every constraint of every constrainable object behind the readable data stores,
        /// with no filter on constraint kind, as non-qualified items.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Constraints(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            foreach (IConstrainableObject cso in from store in dataStoreLocations
                                                 let co = store.AssociatedEntry as IConstrainableObject
                                                 where co != null
                                                 select co)
            {
                foreach (SysConstraint entry in cso.Constraints)
                {
                    IntelliPromptCache entryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, editor.Broker);
                    yield return entryCache.NonQualifiedMemberListItem;
                }
            }
        }

        #endregion

        #region Columns

        /// <summary>
        /// Offers the update target's columns that are not yet named in the clause at the caret.
        /// Example: in "UPDATE t SET a = 1, |" the column a already resolves in the clause, so only
        /// the other columns of t are listed.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> UpdateTargetColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.UpdateColumn);
            // Passing UpdateTarget makes the helper count a named column as used only when its
            // IsLValue is true and its first source matches the update target.
            Dictionary<string, object> existingColumns = _getExistingColumnsFromCursorLevelClause(tokenStore, editor.Broker, DataStoreType.UpdateTarget);
            // Target columns come from CursorAccessibleDataStores rather than the readable set
            // that most other providers use.
            IEnumerable<DataStore> dataStoreLocations = tokenStore.CursorAccessibleDataStores;

            // The exclusion test uses the dictionary's default comparer, which for strings is
            // ordinal and case sensitive. So "ID" already in the clause does not hide a column
            // named "Id".
            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds.StoreType == DataStoreType.UpdateTarget
                                               from column in ds.Columns
                                               where !existingColumns.ContainsKey(column.ColumnName)
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary), string.Empty);
            }
        }

        /// <summary>
        /// Offers the columns of the foreign key target stores, unqualified, with the table icon.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> ReferencedColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Table);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.CursorAccessibleDataStores;

            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds.StoreType == DataStoreType.ForeignKeyTarget
                                               from column in ds.Columns
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary), string.Empty, null, true);
            }
        }

        /// <summary>
        /// Offers every column of every usable readable data store, unqualified. A name found in
        /// several stores appears once per store and is not marked ambiguous, unlike in
        /// StatementDataSourceColumns.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Columns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Table);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            // Null entries and stores not marked usable are dropped before their columns are read.
            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds != null && ds.IsUsableDataStore
                                               from column in ds.Columns
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary), string.Empty, null, true);
            }
        }

        /// <summary>
        /// Follows the same scheme as UpdateTargetColumns for the MERGE target: columns already
        /// named in the clause at the caret are left out, and only MergeTarget stores are searched.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> MergeTargetColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.MergeInsertColumnsClause);
            // With MergeTarget, a column named in the clause counts as used only when its first
            // source is the merge target.
            Dictionary<string, object> existingColumns = _getExistingColumnsFromCursorLevelClause(tokenStore, editor.Broker, DataStoreType.MergeTarget);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.CursorAccessibleDataStores;

            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds.StoreType == DataStoreType.MergeTarget
                                               from column in ds.Columns
                                               where !existingColumns.ContainsKey(column.ColumnName)
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary), string.Empty);
            }
        }

        /// <summary>
        /// Follows the same scheme for the target of an OUTPUT ... INTO clause, and uses the insert
        /// column list icon like InsertTargetColumns.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> OutputIntoTargetColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.InsertTargetColumnsList);
            Dictionary<string, object> existingColumns = _getExistingColumnsFromCursorLevelClause(tokenStore, editor.Broker, DataStoreType.OutputIntoTarget);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.CursorAccessibleDataStores;

            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds.StoreType == DataStoreType.OutputIntoTarget
                                               from column in ds.Columns
                                               where !existingColumns.ContainsKey(column.ColumnName)
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary), string.Empty);
            }
        }

        /// <summary>
        /// Offers the insert target's columns that are not yet in the column list at the caret.
        /// Example: in "INSERT INTO t (a, |" the column a resolves in the clause, so t's other
        /// columns are offered but a is not.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> InsertTargetColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.InsertTargetColumnsList);
            Dictionary<string, object> existingColumns = _getExistingColumnsFromCursorLevelClause(tokenStore, editor.Broker, DataStoreType.InsertTarget);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.CursorAccessibleDataStores;

            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds.StoreType == DataStoreType.InsertTarget
                                               from column in ds.Columns
                                               where !existingColumns.ContainsKey(column.ColumnName)
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary), string.Empty);
            }
        }

        /// <summary>
        /// Offers every column of the usable readable stores and qualifies names that clash across
        /// stores. It needs two passes. The first collects all columns and marks clashes, and the
        /// second builds the items, because a clash found in a later store must also mark the
        /// column that was met first.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> StatementDataSourceColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            bool alwaysQualifyColumns = editor.OptionsProvider.CompletionOptions.AlwaysQualifyColumns;
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Table);
            List<ReferencedDataStoreColumn> columnList = new List<ReferencedDataStoreColumn>();
            // The ambiguity map is case insensitive, so "Id" in one store and "ID" in another
            // count as the same name. It holds the first column seen under each name.
            Dictionary<string, ReferencedDataStoreColumn> ambiguityMapping = new Dictionary<string, ReferencedDataStoreColumn>(StringComparer.OrdinalIgnoreCase);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            // Only usable stores take part, and their order decides which column is the first one
            // recorded under a name.
            foreach (DataStore store in dataStoreLocations.Where(ds => ds.IsUsableDataStore))
            {
                foreach (DataStoreColumn column in store.Columns)
                {
                    ReferencedDataStoreColumn rdsc = new ReferencedDataStoreColumn(column, store);
                    string colName = column.ColumnName;
                    // On a repeat, both the new column and the first one are flagged. A third
                    // store with the same name only needs its own flag, since the first is already
                    // marked.
                    if (ambiguityMapping.ContainsKey(colName))
                    {
                        rdsc.IsAmbiguous = true;
                        ambiguityMapping[colName].IsAmbiguous = true;
                    }
                    else
                    {
                        ambiguityMapping.Add(colName, rdsc);
                    }

                    // Every column is added whether it is ambiguous or not, so a name found in two
                    // stores yields two items.
                    columnList.Add(rdsc);
                }
            }

            foreach (ReferencedDataStoreColumn rdsc in columnList)
            {
                DataStoreColumn column = rdsc.Column;
                DataStore store = rdsc.Store;
                string storeName = store.SimpleName;
                string insertableStoreName = store.InsertableName(onlyDelimitWhenNecessary);

                string colName = column.ColumnName;
                if (rdsc.IsAmbiguous)
                {
                    // Ambiguous columns get the store's simple name in their label. Example:
                    // stores a(Id, Name) and b(Id) give the labels "Id (a)", "Name" and "Id (b)".
                    colName = column.ColumnName + " (" + storeName + ")";
                }

                // Skips empty labels; an ambiguous label always contains the parenthesised store
                // name, so only an unambiguous empty column name reaches the continue.
                if (string.IsNullOrEmpty(colName))
                {
                    continue;
                }

                // Ambiguous columns are always inserted qualified, such as "a.Id". Unambiguous
                // ones are qualified only when the always-qualify option is on; otherwise just the
                // delimited column name is inserted.
                if (rdsc.IsAmbiguous || alwaysQualifyColumns)
                {
                    yield return new IntelliPromptMemberListItem(colName, imageIndex, column.ColumnTip(editor, insertableStoreName), insertableStoreName + "." + column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary),
                                                                 string.Empty, null, true);
                }
                else
                {
                    yield return new IntelliPromptMemberListItem(colName, imageIndex, column.ColumnTip(editor, insertableStoreName), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary),
                                                                 string.Empty, null, true);
                }
            }
        }

        /// <summary>
        /// Offers columns for an index definition. It leaves out columns already named in the
        /// clause at the caret and, inside an INCLUDE clause, those already in the key column list.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> IndexColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Table);
            // A null target type makes any resolved column in the clause count as used, whichever
            // store it comes from.
            Dictionary<string, object> existingColumns = _getExistingColumnsFromCursorLevelClause(tokenStore, editor.Broker, null);
            RecursiveTokenStore cursorLevelClause = tokenStore.CursorLevelStore;
            // Inside INCLUDE, the key column list is a previous sibling of the clause. Its columns
            // are merged into the same dictionary, so key columns are not offered again as
            // included columns.
            if (cursorLevelClause != null && cursorLevelClause.WordType == TokenWordType.IncludeClause)
            {
                RecursiveTokenStore indexDefinition = cursorLevelClause.FindPreviousSibling(TokenWordType.IndexKeyList);
                if (indexDefinition != null)
                {
                    _addColumnsToDictionary(editor.Broker, null, existingColumns, indexDefinition);
                }
            }

            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;
            foreach (DataStore store in dataStoreLocations)
            {
                if (!store.IsUsableDataStore)
                {
                    continue;
                }

                foreach (DataStoreColumn column in store.Columns)
                {
                    if (existingColumns.ContainsKey(column.ColumnName))
                    {
                        continue;
                    }

                    // The tooltip receives the store's insertable name, while the insert text is
                    // only the delimited column name.
                    yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor, store.InsertableName(onlyDelimitWhenNecessary)), column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary), string.Empty);
                }
            }
        }

        /// <summary>
        /// Offers columns whose source column has the xml type, with the insert text wrapped in
        /// parentheses, such as "(Payload)".
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> BracketedXmlColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Table);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            // The type is read from the first column source only, so columns with no source are
            // skipped. The type name comes from the source column's container by its user type id
            // and is compared case-insensitively.
            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds != null && ds.IsUsableDataStore
                                               from column in ds.Columns
                                               where column.ColumnSources.Count > 0
                                               let srcColumn = column.ColumnSources[0].ColumnEntry
                                               where srcColumn != null && string.Equals(srcColumn.Container.GetClassedObjectName(DatabaseObjectClass.Type, srcColumn.UserTypeID), "xml", StringComparison.OrdinalIgnoreCase)
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), "(" + column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary) + ")", string.Empty);
            }
        }

        /// <summary>
        /// Same as BracketedXmlColumns, but for columns whose source type is geography or geometry.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> BracketedSpatialColumns(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Table);
            IEnumerable<DataStore> dataStoreLocations = tokenStore.ReadableCursorAccessibleDataStores;

            // The type name is looked up once per column and then compared against both spatial
            // type names.
            foreach (DataStoreColumn column in from ds in dataStoreLocations
                                               where ds != null && ds.IsUsableDataStore
                                               from column in ds.Columns
                                               where column.ColumnSources.Count > 0
                                               let srcColumn = column.ColumnSources[0].ColumnEntry
                                               where srcColumn != null
                                               let containerObjectName = srcColumn.Container.GetClassedObjectName(DatabaseObjectClass.Type, srcColumn.UserTypeID)
                                               where string.Equals(containerObjectName, "geography", StringComparison.OrdinalIgnoreCase) || string.Equals(containerObjectName, "geometry", StringComparison.OrdinalIgnoreCase)
                                               select column)
            {
                yield return new IntelliPromptMemberListItem(column.ColumnName, imageIndex, column.ColumnTip(editor), "(" + column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary) + ")", string.Empty);
            }
        }

        #endregion

        #region Data Sources

        /// <summary>
        /// Offers the data stores that carry an alias, labelled by their simple name and inserted
        /// by their insertable name.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> AliasedStatementDataSources(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;

            foreach (DataStore store in tokenStore.ReadableCursorAccessibleDataStores)
            {
                // A store is skipped if it has no alias, is not usable, or has no simple name to
                // show.
                if (string.IsNullOrEmpty(store.Alias) || !store.IsUsableDataStore || string.IsNullOrEmpty(store.SimpleName))
                {
                    continue;
                }

                int imageIndex;
                string tooltip = _getDataStoreDescription(store, out imageIndex, editor.Broker);
                IntelliPromptMemberListItem item = new IntelliPromptMemberListItem(store.SimpleName, imageIndex, tooltip, store.InsertableName(onlyDelimitWhenNecessary), string.Empty, null, true);
                // When the store maps to a schema entry, that entry becomes the item's tag; the
                // JOIN priority step in Selectables reads item tags as SysEntry.
                if (store.AssociatedEntry != null)
                {
                    item.Tag = store.AssociatedEntry;
                }

                yield return item;
            }
        }

        /// <summary>
        /// Offers every usable data store that has a simple name. The insert text is the store's
        /// insertable name. With forceNonQualified it is instead the simple name rebuilt as an
        /// identifier, delimited or not according to the only-delimit-when-necessary option.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> StatementDataSources(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            foreach (DataStore store in tokenStore.ReadableCursorAccessibleDataStores.Where(ds => ds.IsUsableDataStore).Where(ds => !string.IsNullOrEmpty(ds.SimpleName)))
            {
                int imageIndex;
                string tooltip = _getDataStoreDescription(store, out imageIndex, editor.Broker);
                IntelliPromptMemberListItem item;
                if (forceNonQualified)
                {
                    // The non-qualified text is built from SimpleName alone, while the other
                    // branch uses InsertableName.
                    string nonQualifiedCompletionString = onlyDelimitWhenNecessary ? store.SimpleName.ReconstituteSqlIdentifierWithNoDelimitation() : store.SimpleName.ReconstituteSqlIdentifier();
                    item = new IntelliPromptMemberListItem(store.SimpleName, imageIndex, tooltip, nonQualifiedCompletionString, string.Empty, null, true);
                }
                else
                {
                    item = new IntelliPromptMemberListItem(store.SimpleName, imageIndex, tooltip, store.InsertableName(onlyDelimitWhenNecessary), string.Empty, null, true);
                }

                if (store.AssociatedEntry != null)
                {
                    // The schema entry is kept as the tag, as in AliasedStatementDataSources.
                    item.Tag = store.AssociatedEntry;
                }

                yield return item;
            }
        }

        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.SqlEditor.IntelliPrompt.IntelliPromptMemberListItem.#ctor(System.String,System.Int32,System.String,System.String,System.String,System.Object,System.Boolean)", Justification = "Virtual table names not localizable")]
        private static IEnumerable<ISqlCompletionItem> Selectables(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool useNolock = editor.OptionsProvider.CompletionOptions.UseNolockForSelects;
            IEnumerable<ISqlCompletionItem> results = GetSelectablesResults(tokenStore, editor, forceNonQualified, useNolock);

            // The batch tokens from the batch start up to the caret are fetched once and shared by
            // both post-processing steps.
            PreParsedTokenStore batchStartList = editor.TokenStoreProvider.CursorToBatchStartTokens(editor.CaretOffset);
            results = AddTriggerVirtualTableSelectables(editor, batchStartList, results);
            results = MarkPriorityForForeignKeySelectables(tokenStore, editor, batchStartList, results);

            return results;
        }

        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.SqlEditor.IntelliPrompt.IntelliPromptMemberListItem.#ctor(System.String,System.Int32,System.String,System.String,System.String,System.Object,System.Boolean)", Justification = "Static virtual table names")]
        private static IEnumerable<ISqlCompletionItem> AddTriggerVirtualTableSelectables(ISqlEditor editor, PreParsedTokenStore batchStartList, IEnumerable<ISqlCompletionItem> results)
        {
            // Add the Inserted and Deleted to the SELECTABLES for created Triggers/If the database object is a trigger add the virtual table names
            if (batchStartList.Count > 4 && batchStartList[0].Text.Equals("CREATE", StringComparison.OrdinalIgnoreCase) && batchStartList[1].Text.Equals("TRIGGER", StringComparison.OrdinalIgnoreCase) && batchStartList[2].WordType == TokenWordType.Identifier && batchStartList[3].Text.Equals("ON", StringComparison.OrdinalIgnoreCase) && batchStartList[4].WordType == TokenWordType.Identifier)
            {
                // The pattern check requires more than four tokens, so indexes 0 to 4 exist; any
                // batch not starting with CREATE does not match. The lookup's three out values are
                // discarded and only the entry is used.
                SysEntry tableEntry = editor.Broker.GetDataStorageSysEntryForIdentifier(batchStartList[4].Text, out _, out _, out _);
                // If the table cannot be resolved, the results are returned unchanged.
                if (tableEntry != null)
                {
                    bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
                    // The pseudo table names are bracketed unless only-delimit-when-necessary is
                    // on, and the resolved table entry is passed to both items.
                    results = results.Concat(new[] {
                        new IntelliPromptMemberListItem("inserted", SqlImageHelper.GetImageIndex(tableEntry.ObjectSubClass), IntelliPromptCache.GetVirtualEntryTooltip("inserted", tableEntry, onlyDelimitWhenNecessary), onlyDelimitWhenNecessary ? "inserted" : "[inserted]", string.Empty, tableEntry, true),
                        new IntelliPromptMemberListItem("deleted", SqlImageHelper.GetImageIndex(tableEntry.ObjectSubClass), IntelliPromptCache.GetVirtualEntryTooltip("deleted", tableEntry, onlyDelimitWhenNecessary), onlyDelimitWhenNecessary ? "deleted" : "[deleted]", string.Empty, tableEntry, true) });
                }
            }

            return results;
        }

        /// <summary>
        /// Flags the selectable items related by foreign key to tables already in the statement,
        /// when the caret follows a JOIN. Any other situation returns the results as they came.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> MarkPriorityForForeignKeySelectables(RecursiveTokenStore tokenStore, ISqlEditor editor, PreParsedTokenStore batchStartList, IEnumerable<ISqlCompletionItem> results)
        {
            // All tables and views that have relationships to the table referenced in the JOIN clause are on top of the intelliprompt list.
            SchemaContainer container = editor.Broker.PrimaryContainer;
            // Applies only when the last token before the caret is JOIN, the token before it is
            // not CROSS, and a primary container exists. Count > 1 guarantees that the
            // second-to-last token exists.
            if (batchStartList.Count > 1 && batchStartList.Last().Text.Equals("JOIN", StringComparison.OrdinalIgnoreCase) && container != null && !batchStartList[batchStartList.Count - 2].Text.Equals("CROSS", StringComparison.OrdinalIgnoreCase))
            {
                IList<RecursiveTokenStore> aliasList = tokenStore.PreCursorLevelRecursiveTokens;
                HashSet<int> objectIds = new HashSet<int>();
                // Only SysTable entries from the primary container are considered; stores with
                // views, variables, subqueries or no entry add no ids.
                foreach (SysTable tbl in (from trs in aliasList where trs.WordType == TokenWordType.Identifier select trs.AssociatedDataStore)
                                             .Where(x => x != null && x.IsUsableDataStore)
                                             .Select(x => x.AssociatedEntry)
                                             .OfType<SysTable>()
                                             .Where(x => x.Container == container))
                {
                    foreach (SysForeignKeyConstraint fk in tbl.AllForeignKeys)
                    {
                        // Each foreign key adds the object on its other side. Example: for table
                        // 10, a key with parent 10 and referenced 20 adds 20, and a key with
                        // parent 30 and referenced 10 adds 30; the set drops repeats.
                        objectIds.Add(fk.ParentObjectID == tbl.ObjectId ? fk.ReferencedObjectID : fk.ParentObjectID);
                    }
                }

                // With no related ids, the results are returned untouched.
                if (objectIds.Any())
                {
                    // This Select is deferred, so the flags are only set when the caller
                    // enumerates the results, and they are set again on every enumeration. Items
                    // with no SysEntry tag, such as snippets or virtual tables, are never flagged
                    // high priority.
                    results = results.Select(x =>
                    {
                        SysEntry entry = x.Tag as SysEntry;

                        x.IsHighPriority = entry != null && objectIds.Contains(entry.ObjectMajorId);

                        return x;
                    });
                }
            }

            return results;
        }

        /// <summary>
        /// Asks the schema broker for the selectable list. The variant with or without NOLOCK
        /// depends on the option and on the two tokens after the caret.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> GetSelectablesResults(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified, bool useNolock)
        {
            IEnumerable<ISqlCompletionItem> results;
            if (!useNolock)
            {
                results = editor.Broker.GetItemsFor(CodeCompletionListType.SelectablesWithoutNolock, forceNonQualified);
            }
            else
            {
                RecursiveTokenStore caretStore = tokenStore.CaretToken;

                // Both look-ahead types start as Unknown, so a missing caret token or a missing
                // following token never counts as ReadWithClause.
                TokenWordType nextWordType = TokenWordType.Unknown;
                TokenWordType secondNextWordType = TokenWordType.Unknown;
                if (caretStore != null)
                {
                    RecursiveTokenStore nextToken = caretStore.NextToken;
                    if (nextToken != null)
                    {
                        nextWordType = nextToken.WordType;
                        nextToken = nextToken.NextToken;
                        if (nextToken != null)
                        {
                            secondNextWordType = nextToken.WordType;
                        }
                    }
                }

                // Looks two tokens ahead, so a read-with clause directly after the caret token or
                // one token later switches NOLOCK off.
                if (nextWordType == TokenWordType.ReadWithClause || secondNextWordType == TokenWordType.ReadWithClause)
                {
                    // User can scroll to the left into the READ WITH keyword. The caret must move left in this case.  No need to put NOLOCK if READ WITH is next.
                    useNolock = false;
                }

                results = editor.Broker.GetItemsFor(useNolock ? CodeCompletionListType.SelectablesWithNolock : CodeCompletionListType.SelectablesWithoutNolock, forceNonQualified);
            }

            return results;
        }

        /// <summary>
        /// Builds join condition suggestions. It first uses declared foreign keys between the
        /// nearest table and the other tables before the caret, then optionally columns with equal
        /// names, and finally, unless suppressed, the ordinary column and data source lists. The
        /// result is a fully built list, not a deferred sequence.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> ForeignKeys(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            List<ISqlCompletionItem> itemList = new List<ISqlCompletionItem>();

            DataStore firstTable = null;
            DataStore firstStore = null;
            List<DataStore> otherTables = new List<DataStore>();
            List<DataStore> otherStores = new List<DataStore>();

            // firstTable is passed in as null and returned, and firstStore is filled by reference.
            // otherTables and otherStores receive the remaining stores, nearest to the caret
            // first.
            firstTable = BuildStoreList(tokenStore, firstTable, otherTables, otherStores, ref firstStore);

            HashSet<string> tableMatches = new HashSet<string>();
            // Foreign key items need a nearest table with a schema entry and at least one other
            // table to pair it with.
            if (firstTable != null && firstTable.AssociatedEntry != null && otherTables.Count > 0)
            {
                SysTable table = firstTable.AssociatedEntry as SysTable;
                if (table != null)
                {
                    List<SysForeignKeyConstraint> foreignKeyList = table.AllForeignKeys.ToList();
                    List<ViableForeignKey> viableForeignKeys = new List<ViableForeignKey>();
                    // tableMatches collects "parent.referenced" id pairs for which a declared key
                    // was found. The name-based step below uses it to skip store pairs already
                    // covered by a key.
                    FindTableMatches(firstTable, otherTables, foreignKeyList, viableForeignKeys, tableMatches);
                    AddForeignKeyItems(viableForeignKeys, onlyDelimitWhenNecessary, itemList);
                }
            }

            if (editor.OptionsProvider.CompletionOptions.UseColumnNameBasedForeignKeyMatching && firstStore != null)
            {
                Dictionary<string, string> mapper = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                // The id is formatted with the invariant culture for comparison with the pair
                // keys. A nearest store without an entry gets null, which turns off the pair check
                // below.
                string firstTableObjectIdString = firstStore.AssociatedEntry == null ? null : firstStore.AssociatedEntry.ObjectMajorId.ToString(CultureInfo.InvariantCulture);
                foreach (DataStoreColumn col in firstStore.Columns)
                {
                    // The mapper is case insensitive, so a column "CustomerID" in the nearest
                    // store matches "customerid" in another. The value keeps the nearest store's
                    // spelling for the left side.
                    mapper[col.ColumnName] = col.ColumnName;
                }

                List<ViableKeyMatch> viableKeyMatches = new List<ViableKeyMatch>();
                foreach (DataStore ds in otherStores)
                {
                    if (ds.AssociatedEntry != null && !string.IsNullOrEmpty(firstTableObjectIdString))
                    {
                        string otherTableIdString = ds.AssociatedEntry.ObjectMajorId.ToString(CultureInfo.InvariantCulture);
                        // Checks both orders, since pair keys are written parent first and the
                        // nearest store may be on either side. Example: a key stored as "205.101"
                        // is found whether the nearest store is 101 or 205.
                        if (tableMatches.Contains(otherTableIdString + "." + firstTableObjectIdString) || tableMatches.Contains(firstTableObjectIdString + "." + otherTableIdString))
                        {
                            continue;
                        }
                    }

                    List<PairedEntry<string, string>> matches = new List<PairedEntry<string, string>>();
                    foreach (DataStoreColumn col in ds.Columns)
                    {
                        string colName;
                        if (mapper.TryGetValue(col.ColumnName, out colName))
                        {
                            matches.Add(new PairedEntry<string, string>(colName, col.ColumnName));
                        }
                    }

                    // Each matching column becomes its own suggestion rather than part of one
                    // combined condition. Example: stores a and b that share Id and TenantId give
                    // two items, "a.Id = b.Id" and "a.TenantId = b.TenantId".
                    if (matches.Count > 0)
                    {
                        foreach (var found in matches)
                        {
                            List<PairedEntry<string, string>> foundMatches = new List<PairedEntry<string, string>>(1) {found};
                            viableKeyMatches.Add(new ViableKeyMatch(foundMatches, firstStore, ds));
                        }
                    }
                }

                _produceColumnMatchList(itemList, onlyDelimitWhenNecessary, viableKeyMatches);
            }

            // The plain lists are appended when no key suggestion was made, or always when the
            // show-only-key-expansions option is off.
            if (itemList.Count == 0 || !editor.OptionsProvider.CompletionOptions.ShowOnlyKeyExpansionsIfPresent)
            {
                // These go through GetItemsFor, so they are the same items the dedicated list
                // types give, appended after the key suggestions.
                itemList.AddRange(GetItemsFor(CodeCompletionListType.StatementDataSourceColumns, tokenStore, editor, forceNonQualified));
                itemList.AddRange(GetItemsFor(CodeCompletionListType.StatementDataSources, tokenStore, editor, forceNonQualified));
            }

            return itemList;
        }

        /// <summary>
        /// Turns each declared foreign key match into one item whose insert text is the whole join
        /// condition, with the column pairs joined by AND. The HTML tooltip names the key, the two
        /// objects and the column pairs.
        /// </summary>
        private static void AddForeignKeyItems(IEnumerable<ViableForeignKey> viableForeignKeys, bool onlyDelimitWhenNecessary, ICollection<ISqlCompletionItem> itemList)
        {
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.ForeignKeyConstraint);
            string firstLine = IntelliPromptCache.Image(imageIndex) + " " + IntelliPromptCache.Heading("Foreign Key") + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;";

            foreach (ViableForeignKey viableForeignKey in viableForeignKeys)
            {
                SysForeignKeyConstraint fk = viableForeignKey.ForeignKeyConstraint;
                SysEntry parentEntry = fk.ParentObject;
                // The referenced object is looked up by id in the key's container. If either side
                // cannot be resolved, its name in the tooltip stays empty.
                SysEntry referencedEntry = fk.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, fk.ReferencedObjectID);
                string parentName = string.Empty;
                if (parentEntry != null)
                {
                    parentName = parentEntry.ObjectQualifiedName;
                }

                string referencedName = string.Empty;
                if (referencedEntry != null)
                {
                    referencedName = referencedEntry.ObjectQualifiedName;
                }

                StringBuilder tooltip = new StringBuilder(128);
                StringBuilder combinedMatches = new StringBuilder(128);
                tooltip.Append(firstLine).Append(fk.Name.DelimitSqlIdentifier()).Append("<br/><br/>").Append(IntelliPromptCache.Heading("Reference:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                tooltip.Append(IntelliPromptCache.TypeDescription(parentName));
                tooltip.Append(" -&gt; ").Append(IntelliPromptCache.TypeDescription(referencedName));

                // The prefixes come from the matched data stores, so each column in the inserted
                // condition is qualified by the insertable name of its store.
                string prefixLeft = viableForeignKey.ParentDataStore.InsertableName(onlyDelimitWhenNecessary) + ".";
                string prefixRight = viableForeignKey.ReferencedDataStore.InsertableName(onlyDelimitWhenNecessary) + ".";

                tooltip.Append("<br/><br/>").Append(IntelliPromptCache.Heading("Columns:", false));
                // Column names are resolved from the column ids on the parent and referenced
                // objects. The tooltip shows them in brackets, while the insert text delimits them
                // according to the option.
                foreach (SysForeignKeyConstraintColumn fkCol in fk.ForeignKeyConstraintColumns)
                {
                    string leftColumn = fk.Container.GetColumnName(fk.ParentObjectID, fkCol.ParentColumnID);
                    string rightColumn = fk.Container.GetColumnName(fk.ReferencedObjectID, fkCol.ReferencedColumnID);
                    tooltip.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append("[").Append(leftColumn).Append("] = [").Append(rightColumn).Append("]");
                    if (combinedMatches.Length > 0)
                    {
                        combinedMatches.Append(" AND ");
                    }

                    combinedMatches.Append(prefixLeft).Append(leftColumn.DelimitSqlIdentifier(onlyDelimitWhenNecessary)).Append(" = ").Append(prefixRight).Append(rightColumn.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
                }

                string colChoice = combinedMatches.ToString();
                // Labels longer than 50 characters are cut to 47 characters plus the ellipsis
                // resource, while the insert text stays complete. Example: a 62-character
                // condition is shown as its first 47 characters followed by the ellipsis.
                string menuItemValue = colChoice.Length > 50 ? colChoice.Substring(0, 47) + Properties.Resources.Ellipsis : colChoice;
                itemList.Add(new IntelliPromptMemberListItem(menuItemValue, imageIndex, tooltip.ToString(), colChoice, string.Empty, null, true));
            }
        }

        /// <summary>
        /// For each other table, finds the foreign keys in the nearest table's key list that link
        /// the two tables in either direction. It records each match and its id pair.
        /// </summary>
        private static void FindTableMatches(DataStore firstTable, IEnumerable<DataStore> otherTables, IList<SysForeignKeyConstraint> foreignKeyList, ICollection<ViableForeignKey> viableForeignKeys, ISet<string> tableMatches)
        {
            // The caller checks the first table's entry, and otherTables only ever receives stores
            // whose entry is a SysTable, so both entries are present here.
            int firstTableId = firstTable.AssociatedEntry.ObjectMajorId;
            foreach (DataStore secondTable in otherTables)
            {
                int secondTableId = secondTable.AssociatedEntry.ObjectMajorId;
                // The key list is walked from its end, so for one pair of tables the later keys
                // are added first; the list itself is not modified.
                for (int i = foreignKeyList.Count - 1; i >= 0; i--)
                {
                    SysForeignKeyConstraint fk = foreignKeyList[i];
                    // In this branch the nearest table is the parent, so the match is stored with
                    // it on the left of the condition.
                    if (fk.ReferencedObjectID == secondTableId && fk.ParentObjectID == firstTableId)
                    {
                        viableForeignKeys.Add(new ViableForeignKey(fk, firstTable, secondTable));
                        // The pair key is "parent.referenced", for example "101.205". It is stored
                        // once even when several keys link the same two tables.
                        string matchedIds = fk.ParentObjectID + "." + fk.ReferencedObjectID;
                        if (!tableMatches.Contains(matchedIds))
                        {
                            tableMatches.Add(matchedIds);
                        }
                    }
                    else if (fk.ParentObjectID == secondTableId && fk.ReferencedObjectID == firstTableId)
                    {
                        // Here the other table is the parent, so the sides swap and the other
                        // table's columns come first in the condition.
                        viableForeignKeys.Add(new ViableForeignKey(fk, secondTable, firstTable));
                        string matchedIds = fk.ParentObjectID + "." + fk.ReferencedObjectID;
                        if (!tableMatches.Contains(matchedIds))
                        {
                            tableMatches.Add(matchedIds);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Scans the tokens before the caret from last to first, keeping identifiers, variables and
        /// subqueries that have usable data stores. The first such store becomes firstStore and the
        /// first one with a SysTable entry becomes firstTable; later ones go to otherStores and
        /// otherTables. A table store is tracked on both lists.
        /// </summary>
        private static DataStore BuildStoreList(RecursiveTokenStore tokenStore, DataStore firstTable, ICollection<DataStore> otherTables, ICollection<DataStore> otherStores, ref DataStore firstStore)
        {
            IList<RecursiveTokenStore> aliasList = tokenStore.PreCursorLevelRecursiveTokens;
            bool storeTable = false;
            bool storeStore = false;
            for (int i = aliasList.Count - 1; i >= 0; i--)
            {
                RecursiveTokenStore rts = aliasList[i];
                if (rts.WordType != TokenWordType.Identifier && rts.WordType != TokenWordType.Variable && rts.WordType != TokenWordType.SubQuery)
                {
                    continue;
                }

                DataStore store = rts.AssociatedDataStore;
                if (store == null || !store.IsUsableDataStore)
                {
                    continue;
                }

                // A store with no entry or a non-table entry only takes part in the store tracking
                // below.
                if (store.AssociatedEntry is SysTable)
                {
                    if (!storeTable)
                    {
                        firstTable = store;
                        storeTable = true;
                    }
                    else
                    {
                        otherTables.Add(store);
                    }
                }

                if (!storeStore)
                {
                    firstStore = store;
                    storeStore = true;
                }
                else
                {
                    otherStores.Add(store);
                }
            }

            return firstTable;
        }

        #endregion

        #region Miscellaneous Items

        /// <summary>
        /// Offers the broker's statement-start selectables only while no data store is accessible
        /// from the caret; otherwise the list is empty. The NOLOCK choice follows the same
        /// two-token look-ahead as GetSelectablesResults.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> StatementStartSelectables(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            // The count is taken on CursorAccessibleDataStores, so any store at all, readable or
            // not, suppresses this list.
            if (tokenStore.CursorAccessibleDataStores.Count == 0)
            {
                bool useNolock = editor.OptionsProvider.CompletionOptions.UseNolockForSelects;
                if (!useNolock)
                {
                    return editor.Broker.GetItemsFor(CodeCompletionListType.StatementStartSelectablesWithoutNolock, forceNonQualified);
                }
                else
                {
                    RecursiveTokenStore caretStore = tokenStore.CaretToken;

                    TokenWordType nextWordType = TokenWordType.Unknown;
                    TokenWordType secondNextWordType = TokenWordType.Unknown;
                    if (caretStore != null)
                    {
                        RecursiveTokenStore nextToken = caretStore.NextToken;
                        if (nextToken != null)
                        {
                            nextWordType = nextToken.WordType;
                            nextToken = nextToken.NextToken;
                            if (nextToken != null)
                            {
                                secondNextWordType = nextToken.WordType;
                            }
                        }
                    }

                    if (nextWordType == TokenWordType.ReadWithClause || secondNextWordType == TokenWordType.ReadWithClause)
                    {
                        // User can scroll to the left into the READ WITH keyword.  The caret must move left in this case.  No need to put NOLOCK if READ WITH is next.
                        useNolock = false;
                    }

                    return useNolock
                                ? editor.Broker.GetItemsFor(CodeCompletionListType.StatementStartSelectablesWithNolock, forceNonQualified)
                                : editor.Broker.GetItemsFor(CodeCompletionListType.StatementStartSelectablesWithoutNolock, forceNonQualified);
                }
            }

            return Enumerable.Empty<ISqlCompletionItem>();
        }

        /// <summary>
        /// Offers the table variables with columns from the batch up to the caret, then the
        /// temporary table definitions found for the caret offset. With the expand option, each
        /// item inserts a column list built with the keep-identity setting; otherwise the plain
        /// member item is used.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> InsertableVariables(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            bool keepIdentity = editor.OptionsProvider.CompletionOptions.InsertIntoKeepIdentity;
            bool expandColumnLists = editor.OptionsProvider.CompletionOptions.InsertIntoExpandColumnLists;
            PreParsedTokenStore batchTokenStore = editor.TokenStoreProvider.CursorToBatchStartTokens(editor.CaretOffset);

            foreach (EntityDeclaration variable in VariableFinder.GetVariableListFromPreParsedTokenStore(editor.CurrentSnapshot, editor.Broker, batchTokenStore).Where(varName => varName.HasColumns))
            {
                yield return expandColumnLists ? variable.InsertableMemberListItem(keepIdentity) : variable.MemberListItem;
            }

            foreach (TabularEntity tempTable in VariableFinder.GetTemporaryTableDefinitions(editor.CurrentSnapshot, editor.CaretOffset))
            {
                yield return expandColumnLists ? tempTable.InsertableMemberListItem(keepIdentity) : tempTable.MemberListItem;
            }
        }

        /// <summary>
        /// Offers every code snippet with a non-blank shortcut. The shortcut serves as both label
        /// and insert text, the tooltip shows the HTML-escaped shortcut and description, and the
        /// snippet metadata is passed to the item.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Snippets(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.Snippet);
            string firstLine = IntelliPromptCache.Image(imageIndex) + " " + IntelliPromptCache.Heading("Snippet") + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;";

            foreach (ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.ICodeSnippetMetadata codeSnippetMetadata in editor.CodeSnippets.Where(x => !string.IsNullOrWhiteSpace(x.Shortcut)))
            {
                yield return new IntelliPromptMemberListItem(codeSnippetMetadata.Shortcut, imageIndex, firstLine + HtmlContentProvider.Escape(codeSnippetMetadata.Shortcut) + "<br/><br/>" + IntelliPromptCache.Heading("Description:") + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
                                                            + HtmlContentProvider.Escape(codeSnippetMetadata.Description),
                                                             codeSnippetMetadata.Shortcut, string.Empty, codeSnippetMetadata, false);
            }
        }

        /// <summary>
        /// Offers the auto-replace entries that are not reserved for tab expansion. The label is
        /// the find text and the insert text is its replacement.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Shortcuts(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            HashSet<string> dedupHash = new HashSet<string>();
            int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.Shortcut);
            string firstLine = IntelliPromptCache.Image(imageIndex) + " " + IntelliPromptCache.Heading("Shortcut") + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;";

            foreach (AutoReplaceEntry rplEntry in editor.OptionsProvider.AutoReplaceEntries.Where(x => !x.IsForTabExpansionOnly))
            {
                // Entries with the same find text are deduplicated, keeping the first. The set
                // uses the default case-sensitive comparison, so "sf" and "SF" both appear.
                if (!dedupHash.Add(rplEntry.Find))
                {
                    continue;
                }

                yield return new IntelliPromptMemberListItem(rplEntry.Find, imageIndex,
                                                             firstLine + HtmlContentProvider.Escape(rplEntry.Find) + "<br/><br/>" + IntelliPromptCache.Heading("Expands to:") + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
                                                             + HtmlContentProvider.Escape(rplEntry.Replacement), rplEntry.Replacement, string.Empty);
            }
        }

        #endregion

        #region Variables

        /// <summary>
        /// Keeps only definitions whose entity type is TemporaryTable; the filter and projection
        /// run lazily when the result is enumerated.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> TemporaryTables(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            IEnumerable<TabularEntity> tempTableList = VariableFinder.GetTemporaryTableDefinitions(editor.CurrentSnapshot, editor.CaretOffset);
            // ReSharper disable PossibleNullReferenceException
            return tempTableList
                    .Where(te => te.EntityType == TabularEntityType.TemporaryTable)
                    .Select(te => te.MemberListItem);
            // ReSharper restore PossibleNullReferenceException
        }

        /// <summary>
        /// Offers the variables that have columns, then every temporary table definition, not
        /// filtered by entity type as in TemporaryTables.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> DataStorageVariables(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            PreParsedTokenStore batchTokenStore = editor.TokenStoreProvider.CursorToBatchStartTokens(editor.CaretOffset);

            IList<EntityDeclaration> varList = VariableFinder.GetVariableListFromPreParsedTokenStore(editor.CurrentSnapshot, editor.Broker, batchTokenStore);
            // Default the temp tables to the end.

            return varList.Where(varName => varName.HasColumns)
                          .Select(varName => varName.MemberListItem)
                          .Concat(VariableFinder.GetTemporaryTableDefinitions(editor.CurrentSnapshot, editor.CaretOffset)
                          .Select(te => te.MemberListItem));
        }

        /// <summary>
        /// Offers the variables from the batch up to the caret that have no columns.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> ScalarVariables(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            PreParsedTokenStore batchTokenStore = editor.TokenStoreProvider.CursorToBatchStartTokens(editor.CaretOffset);
            IList<EntityDeclaration> varList = VariableFinder.GetVariableListFromPreParsedTokenStore(editor.CurrentSnapshot, editor.Broker, batchTokenStore);

            return varList.Where(varName => !varName.HasColumns).Select(varName => varName.MemberListItem);
        }

        #endregion

        #endregion

        #region ColumnForeignKeys 

        /// <summary>
        /// Turns each column-name match into an item whose insert text is the qualified equality
        /// for each column pair, joined by AND, with a "Column Match" tooltip. Unlike the foreign
        /// key items, these are built without a tag.
        /// </summary>
        private static void _produceColumnMatchList(ICollection<ISqlCompletionItem> itemList, bool onlyDelimitWhenNecessary, IEnumerable<ViableKeyMatch> keyMatches)
        {
            int imageIndex = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.ForeignKeyConstraint);

            string firstLine = IntelliPromptCache.Image(imageIndex) + " " + IntelliPromptCache.Heading("Column Match") + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;";

            foreach (ViableKeyMatch viableKeyMatch in keyMatches)
            {
                // The tooltip names each store by its identifier, falling back to its effective
                // name when the identifier is empty.
                string parentTip = viableKeyMatch.ParentDataStore.Identifier;
                if (string.IsNullOrEmpty(parentTip))
                {
                    parentTip = viableKeyMatch.ParentDataStore.EffectiveName;
                }

                string referencedTip = viableKeyMatch.ReferencedDataStore.Identifier;
                if (string.IsNullOrEmpty(referencedTip))
                {
                    referencedTip = viableKeyMatch.ReferencedDataStore.EffectiveName;
                }

                StringBuilder tooltip = new StringBuilder(128);
                StringBuilder combinedMatches = new StringBuilder(128);
                tooltip.Append(firstLine).Append("<br/>").Append(IntelliPromptCache.Heading("Reference:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                tooltip.Append(IntelliPromptCache.TypeDescription(parentTip));
                tooltip.Append(" -&gt; ").Append(IntelliPromptCache.TypeDescription(referencedTip));

                string prefixLeft = viableKeyMatch.ParentDataStore.InsertableName(onlyDelimitWhenNecessary) + ".";
                string prefixRight = viableKeyMatch.ReferencedDataStore.InsertableName(onlyDelimitWhenNecessary) + ".";

                tooltip.Append("<br/><br/>").Append(IntelliPromptCache.Heading("Columns:", false));
                foreach (PairedEntry<string, string> match in viableKeyMatch.MatchedColumns)
                {
                    string leftColumn = match.Entry;
                    string rightColumn = match.AssociatedEntry;
                    tooltip.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append("[").Append(leftColumn).Append("] = [").Append(rightColumn).Append("]");
                    if (combinedMatches.Length > 0)
                    {
                        combinedMatches.Append(" AND ");
                    }

                    combinedMatches.Append(prefixLeft).Append(leftColumn.DelimitSqlIdentifier(onlyDelimitWhenNecessary)).Append(" = ").Append(prefixRight).Append(rightColumn.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
                }

                string colChoice = combinedMatches.ToString();
                // Uses the same 50 and 47 character truncation as AddForeignKeyItems; only the
                // label is cut.
                string menuItemValue = colChoice.Length > 50 ? colChoice.Substring(0, 47) + Properties.Resources.Ellipsis : colChoice;
                itemList.Add(new IntelliPromptMemberListItem(menuItemValue, imageIndex, tooltip.ToString(), colChoice, string.Empty));
            }
        }

        /// <summary>
        /// Offers column-name join matches between the nearest store and the other stores found
        /// back to the nearest FROM. It leaves out columns already used in that span, then appends
        /// the plain lists under the same rule as ForeignKeys.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> ColumnForeignKeys(RecursiveTokenStore tokenStore, ISqlEditor editor, bool forceNonQualified)
        {
            List<ISqlCompletionItem> itemList = new List<ISqlCompletionItem>();
            List<DataStore> storeList = new List<DataStore>();
            Dictionary<string, object> columnUsages = new Dictionary<string, object>();
            IList<RecursiveTokenStore> rtsList = tokenStore.PreCursorLevelRecursiveTokens;
            // This overload of BuildStoreList also fills columnUsages with the columns already
            // referenced before the caret.
            DataStore firstStore = BuildStoreList(editor, rtsList, storeList, columnUsages);

            AddColumnNameMatches(editor, firstStore, storeList, columnUsages, itemList);

            // The plain lists are added when no match was produced, or always when the
            // show-only-key-expansions option is off.
            if (itemList.Count == 0 || !editor.OptionsProvider.CompletionOptions.ShowOnlyKeyExpansionsIfPresent)
            {
                itemList.AddRange(GetItemsFor(CodeCompletionListType.StatementDataSourceColumns, tokenStore, editor, forceNonQualified));
                itemList.AddRange(GetItemsFor(CodeCompletionListType.StatementDataSources, tokenStore, editor, forceNonQualified));
            }

            return itemList;
        }

        /// <summary>
        /// Walks the tokens before the caret backwards and stops at the first FROM keyword it
        /// meets. Usable stores fill firstStore (the nearest one) and otherStores. Identifier-type
        /// tokens without a store are resolved as columns, and their names are recorded as already
        /// used; tables are not tracked separately.
        /// </summary>
        private static DataStore BuildStoreList(ISqlEditor editor, IList<RecursiveTokenStore> rtsList, ICollection<DataStore> otherStores, IDictionary<string, object> existingColumnUsages)
        {
            bool storeStore = false;
            DataStore firstStore = null;
            for (int i = rtsList.Count - 1; i >= 0; i--)
            {
                RecursiveTokenStore rts = rtsList[i];
                if (rts.WordType == TokenWordType.Identifier || rts.WordType == TokenWordType.Variable || rts.WordType == TokenWordType.SubQuery)
                {
                    DataStore store = rts.AssociatedDataStore;
                    if (store != null)
                    {
                        // Unusable stores are skipped without trying to resolve the token as a
                        // column.
                        if (!store.IsUsableDataStore)
                        {
                            continue;
                        }

                        if (!storeStore)
                        {
                            firstStore = store;
                            storeStore = true;
                        }
                        else
                        {
                            otherStores.Add(store);
                        }
                    }
                    else
                    {
                        // A token without a data store is tried as a column, using its own text
                        // and range; the out value is discarded.
                        DataStoreColumn column = rts.GetColumnForIdentifier(rts.Text, rts.Range, editor.Broker, out _);
                        if (column != null && !existingColumnUsages.ContainsKey(column.ColumnName))
                        {
                            existingColumnUsages.Add(column.ColumnName, null);
                        }
                    }
                }
                else if (rts.WordType == TokenWordType.ReservedWord && string.Equals(rts.Text, "FROM", StringComparison.OrdinalIgnoreCase))
                {
                    // Tokens before the nearest FROM are never examined.
                    break;
                }
            }

            return firstStore;
        }

        /// <summary>
        /// Builds column-name matches between firstStore and each other store, skipping names
        /// already recorded as used on either side. It does nothing when the name-matching option
        /// is off or there is no first store.
        /// </summary>
        private static void AddColumnNameMatches(ISqlEditor editor, DataStore firstStore, IEnumerable<DataStore> otherStores, IDictionary<string, object> existingColumnUsages, ICollection<ISqlCompletionItem> itemList)
        {
            if (editor.OptionsProvider.CompletionOptions.UseColumnNameBasedForeignKeyMatching && firstStore != null)
            {
                Dictionary<string, string> mapper = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                foreach (DataStoreColumn col in firstStore.Columns)
                {
                    mapper[col.ColumnName] = col.ColumnName;
                }

                List<ViableKeyMatch> viableKeyMatches = new List<ViableKeyMatch>();
                foreach (DataStore ds in otherStores)
                {
                    List<PairedEntry<string, string>> matches = new List<PairedEntry<string, string>>();
                    foreach (DataStoreColumn col in ds.Columns)
                    {
                        string colName;
                        // A pair is offered only if neither the nearest store's spelling nor the
                        // other store's spelling is in the usage dictionary. That dictionary is
                        // case sensitive while the mapper is not.
                        if (mapper.TryGetValue(col.ColumnName, out colName) && !existingColumnUsages.ContainsKey(colName) && !existingColumnUsages.ContainsKey(col.ColumnName))
                        {
                            matches.Add(new PairedEntry<string, string>(colName, col.ColumnName));
                        }
                    }

                    if (matches.Count > 0)
                    {
                        // Each matched column pair becomes its own ViableKeyMatch, as in
                        // ForeignKeys.
                        viableKeyMatches.AddRange(from pe in matches let foundMatches = new List<PairedEntry<string, string>>(1) {pe} select new ViableKeyMatch(foundMatches, firstStore, ds));
                    }
                }

                _produceColumnMatchList(itemList, editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary, viableKeyMatches);
            }
        }

        /// <summary>
        /// Collects the names of columns already named in the clause at the caret into a dictionary
        /// used as a set; its values are always null.
        /// </summary>
        private static Dictionary<string, object> _getExistingColumnsFromCursorLevelClause(RecursiveTokenStore tokenStore, ISchemaBroker broker, DataStoreType? targetType)
        {
            Dictionary<string, object> existingColumns = new Dictionary<string, object>();
            RecursiveTokenStore storeDefinition = tokenStore.CursorLevelStore;
            _addColumnsToDictionary(broker, targetType, existingColumns, storeDefinition);
            return existingColumns;
        }

        /// <summary>
        /// Adds the column names referenced by the tokens enumerated from tokenStore; a null store
        /// adds nothing. Tokens already bound to a column are taken as they are, and the rest are
        /// resolved and filtered by target type.
        /// </summary>
        private static void _addColumnsToDictionary(ISchemaBroker broker, DataStoreType? targetType, IDictionary<string, object> existingColumns, RecursiveTokenStore tokenStore)
        {
            if (tokenStore != null)
            {
                foreach (RecursiveTokenStore rtsChild in tokenStore)
                {
                    // An identifier already bound to a column counts without the target-type
                    // filters below.
                    if (rtsChild.WordType == TokenWordType.Identifier && rtsChild.AssociatedColumn != null)
                    {
                        if (!existingColumns.ContainsKey(rtsChild.AssociatedColumn.ColumnName))
                        {
                            existingColumns.Add(rtsChild.AssociatedColumn.ColumnName, null);
                        }
                    }
                    else
                    {
                        DataStoreColumn column = rtsChild.GetColumnForIdentifier(rtsChild.Text, rtsChild.Range, broker, out _);
                        if (column != null)
                        {
                            // For UpdateTarget, only columns whose IsLValue is true count; for any
                            // other target type this test always passes.
                            if (targetType != DataStoreType.UpdateTarget || column.IsLValue)
                            {
                                // A null target type accepts any resolved column. Otherwise the
                                // column's first source must match the given store type.
                                if (targetType == null || column.FirstSourceMatchesStoreType(targetType.Value))
                                {
                                    if (!existingColumns.ContainsKey(column.ColumnName))
                                    {
                                        existingColumns.Add(column.ColumnName, null);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion

        #region Tip Generation

        /// <summary>
        /// Builds the HTML tooltip for a data store and returns its icon index through imageIndex.
        /// The checks run in a fixed order: CTE or unaliased CTE reference, virtual source,
        /// temporary table, aliased store (subquery, aliased CTE reference, other), then the cached
        /// tip of the associated entry. A store matching none yields an empty string and icon index
        /// 0.
        /// </summary>
        private static string _getDataStoreDescription(DataStore ds, out int imageIndex, IContainerResolver resolver)
        {
            StringBuilder sb = new StringBuilder();
            imageIndex = 0;
            // An aliased CTE reference fails this test and falls through to the aliased branch
            // below, where it is described as an alias for the CTE.
            if (ds.StoreType == DataStoreType.Cte || (ds.StoreType == DataStoreType.CteReference && string.IsNullOrEmpty(ds.Alias)))
            {
                imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.CteReference);
                sb.Append(IntelliPromptCache.Image(imageIndex)).Append(" ").Append(IntelliPromptCache.Heading("Cte")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                sb.Append(ds.SimpleName.DelimitSqlIdentifier());
                sb.Append("<br/><br/>");
                _addColumnInfoFromDataStore(ds, sb);
            }
            else if (ds.StoreType == DataStoreType.VirtualSource)
            {
                imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.Alias);
                sb.Append(IntelliPromptCache.Image(imageIndex)).Append(" ").Append(IntelliPromptCache.Heading("Virtual Source")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                sb.Append(ds.SimpleName.DelimitSqlIdentifier());
                sb.Append("<br/><br/>");
                _addColumnInfoFromDataStore(ds, sb);
            }
            else if (!string.IsNullOrEmpty(ds.Identifier) && ds.Identifier.RemoveEnclosingDelimiters().StartsWith("#", StringComparison.Ordinal))
            {
                // Temporary tables are recognised by an identifier that starts with "#" once
                // enclosing delimiters are removed, so "[#Work]" counts as well as "#Work".
                imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.TempTable);
                sb.Append(IntelliPromptCache.Image(imageIndex)).Append(" ").Append(IntelliPromptCache.Heading("Temporary Table")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                sb.Append(ds.Identifier.DelimitSqlIdentifier());
                sb.Append("<br/><br/>");
                _addColumnInfoFromDataStore(ds, sb);
            }
            else if (!string.IsNullOrEmpty(ds.Alias))
            {
                if (ds.StoreType == DataStoreType.SubQuery)
                {
                    imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.SubQuery);
                    sb.Append(IntelliPromptCache.Image(imageIndex)).Append(" ").Append(IntelliPromptCache.Heading("Sub Query")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(ds.Alias.DelimitSqlIdentifier());
                    sb.Append("<br/><br/>");
                    _addColumnInfoFromDataStore(ds, sb);
                }
                else if (ds.StoreType == DataStoreType.CteReference)
                {
                    imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.CteReference);
                    sb.Append(IntelliPromptCache.Image(imageIndex)).Append(" ").Append(IntelliPromptCache.Heading("Cte Reference")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(ds.Alias.DelimitSqlIdentifier());
                    // The CTE's identifier is rebuilt as a SQL identifier for display after "Alias
                    // for".
                    sb.Append(" (Alias for ").Append(IntelliPromptCache.TypeDescription(ds.Identifier.ReconstituteSqlIdentifier())).Append(")").Append("<br/><br/>");
                    _addColumnInfoFromDataStore(ds, sb);
                }
                else
                {
                    imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.Alias);
                    sb.Append(IntelliPromptCache.Image(imageIndex)).Append(" ").Append(IntelliPromptCache.Heading("Aliased Data Store")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(ds.Alias.DelimitSqlIdentifier());
                    // With an associated entry, the tooltip continues with that entry's own quick
                    // info tip under a "Source:" heading; without one it just ends with line
                    // breaks.
                    if (ds.AssociatedEntry != null)
                    {
                        sb.Append(" (Alias for ").Append(IntelliPromptCache.TypeDescription(ds.AssociatedEntry.ObjectQualifiedName)).Append(")").Append("<br/><br/>");
                        sb.Append(IntelliPromptCache.Heading("Source:"));
                        IntelliPromptCache assocCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(ds.AssociatedEntry, resolver);
                        sb.Append(assocCache.QuickInfoTip);
                    }
                    else
                    {
                        sb.Append("<br/><br/>");
                    }
                }
            }
            else if (ds.AssociatedEntry != null)
            {
                IntelliPromptCache cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(ds.AssociatedEntry, resolver);
                sb.Append(cache.QuickInfoTip);
                // The icon is taken from the entry's cached member item, so it matches what the
                // entry shows in other lists.
                imageIndex = cache.MemberListItem.ImageIndex;
            }

            return sb.ToString();
        }

        /// <summary>
        /// Appends a "Columns:" section with one line per column, showing its name and type;
        /// nothing is appended for a store without columns.
        /// </summary>
        private static void _addColumnInfoFromDataStore(DataStore ds, StringBuilder sb)
        {
            if (ds.Columns.Count > 0)
            {
                sb.Append(IntelliPromptCache.Heading("Columns:", false));
                foreach (DataStoreColumn col in ds.Columns)
                {
                    // Column-level and type-level ambiguity produce the same "Ambiguous Reference"
                    // text.
                    if (col.IsAmbiguous)
                    {
                        sb.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(col.ColumnName.DelimitSqlIdentifier()).Append(" ").Append(IntelliPromptCache.InvalidTypeDescription("Ambiguous Reference"));
                    }
                    else if (col.TypeIsAmbiguous)
                    {
                        sb.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(col.ColumnName.DelimitSqlIdentifier()).Append(" ").Append(IntelliPromptCache.InvalidTypeDescription("Ambiguous Reference"));
                    }
                    else
                    {
                        // A column without sources is labelled "Expression"; otherwise the type
                        // description of its first source is shown.
                        string typeName = "Expression";
                        if (col.ColumnSources.Count > 0)
                        {
                            typeName = col.ColumnSources[0].TypeDescription;
                        }

                        sb.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(col.ColumnName.DelimitSqlIdentifier()).Append(" ").Append(IntelliPromptCache.TypeDescription(typeName));
                    }
                }
            }
        }

        #endregion
    }
}
