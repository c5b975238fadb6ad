/*
 * Attaches DataStore objects to the tokens of a parsed SQL token tree and fills in their columns,
 * so later code can tell what a column name or alias refers to. A Recursor walks the tree twice,
 * with the shared RecursiveTokenStoreWorkData passed along as the event tag. In the first walk,
 * the pre-visit handler scans each node's children and creates stores for tables, variables,
 * subqueries, CTEs, pivots and DML targets. The post-visit handler then loads their columns from
 * the schema broker or from declarations. The second walk builds the columns of derived sources
 * from their select lists, and CTE references and unresolved columns are settled last.
 */
#define CODE_ANALYSIS

namespace GarbeNix.SqlEditor.Tokenization
{
    #region Using Directives
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;

    using ActiproSoftware.Text;

    using Garvibex.SchemaEngine;
    using Garvibex.SchemaEngine.Interfaces;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;

    using GarbeNix.Common.Collections.Generic;
    using GarbeNix.Common.Events;
    using GarbeNix.Common.Sql;
    using GarbeNix.SqlEditor.Helper;
    using GarbeNix.SqlEditor.Tokenization.Entities;
    using GarbeNix.SqlEditor.SchemaHandling;
    using GarbeNix.SqlEditor.Tokenization.Stores;
    using ActiproSoftware.Windows.Extensions;
    using GarbeNix.SqlEditor.Categorization;

    #endregion

    /// <summary>
    /// Builds the supplemental data about values referenced in a RecursiveTokenStore structure
    /// This includes the objects the column references might normally address
    /// - i.e. TV_DataStoreObject, which indicates what named column references might resolve to
    /// </summary>
    /// <threadsafety static="true" instance="false" />
    internal static class RecursiveTokenStoreInitializer
    {
        /// <summary>
        /// Builds the supplemental data about values referenced in a RecursiveTokenStore structure
        /// This includes the objects the column references might normally address
        /// - i.e. TV_DataStoreObject, which indicates what named column references might resolve to
        /// </summary>
        public static void InitialiseDataStorageObjects(RecursiveTokenStore rtsBase,
                                                        RecursiveTokenStoreWorkData workData)
        {
            // First handle the basic columns- all that is necessary is already in the supplied recursion data
            Recursor<RecursiveTokenStore> trb1 = new Recursor<RecursiveTokenStore>();

            // Build preliminary list on pass 1 (DataStorageObjects come before declaration)
            trb1.PreRecurseItem += tokenStoreDSORecursor_PreRecurseItem;
            // The post-visit handler for a node runs after the pre-visit scan of that node's
            // parent. So the stores it reads from e.Item.DataStoreList, which that scan attached,
            // already exist when it looks up their columns.
            trb1.PostRecurseItem += tokenStoreDSORecursor_PostRecurseItem;
            // Every handler casts e.Tag to RecursiveTokenStoreWorkData, so this argument is the
            // state they all share: CTE names and stores, CTE references, unresolved columns, the
            // broker and the declaration lists.
            trb1.RecurseWithTopLevelEvents(rtsBase, workData);
            // Both first-walk handlers are detached before the next walk. Left attached, the
            // pre-visit scan would append a second store to every DataStoreList, and the
            // post-visit handler would add schema columns and CTE references a second time.
            trb1.PreRecurseItem -= tokenStoreDSORecursor_PreRecurseItem;
            trb1.PostRecurseItem -= tokenStoreDSORecursor_PostRecurseItem;

            // Pass 2 - resolve columns
            trb1.PostRecurseItem += tokenStoreDSORecursor_PostRecurseItemPass2;
            // The second walk only has a post-visit handler, so each node's children are finished
            // before the node itself. A subquery's inner stores therefore already hold their
            // columns when an enclosing select list, for example SELECT *, is expanded against
            // them.
            trb1.RecurseWithTopLevelEvents(rtsBase, workData);

            //Phase 2 is where we resolve actual column references to real column objects

            //If there was a CTE somewhere in the code, some of its column references may not have been resolved properly
            //We will do a quick second pass of each cte and compare the references.
            //Where they conflict, the column list of the CTE reference store will be replaced with that found in the CTE declaration.

            foreach (RecursiveTokenStore cteStore in workData.CteStores)
            {
                // CteStores holds the name token of each distinct CTE name, and each is matched
                // against the references recorded in the first walk. A reference that receives
                // columns leaves the list, so a later call cannot add the same columns to it
                // again.
                _resolveCTEReferencesForCTEStore(cteStore, workData);
            }
            //for each unresolved column, give it a shot at resolving now.
            foreach (DataStoreColumn dsc in workData.UnresolvedColumns)
            {
                // UnresolvedColumns was filled by GetColumnFromAccessibleDataStores during the
                // second walk. By this point the CTE references that could be matched have
                // received their columns, which gives these columns a last chance to bind.
                dsc.Resolve();
            }
        }

        /// <summary>
        /// cteStore is the name token of a CTE declaration, taken from CteStores or found by
        /// HandleOtherSource just before a CTE body. Its AssociatedDataStore is the Cte store. That
        /// store's Source is either the column list of name (a, b) AS (...) or the body of name AS
        /// (...), and that word type picks the helper. Any other Source leaves the references
        /// untouched.
        /// </summary>
        private static void _resolveCTEReferencesForCTEStore(RecursiveTokenStore cteStore, RecursiveTokenStoreWorkData workData)
        {
            // Delimiters are removed because CteReference names are stored in the same plain form,
            // so [abM] and abM match; the comparison also ignores case.
            string cteName = cteStore.Text.RemoveEnclosingDelimiters();
            //run backwards, children will get removed
            for (int i = workData.CteReferences.Count - 1; i >= 0; i--)
            {
                // Going from the end matters because both helpers call RemoveAt with this index on
                // success. Removing item 5 of 8 shifts only items 6 and 7, which this loop has
                // already visited.
                CteReference cteReference = workData.CteReferences[i];
                if (string.Equals(cteName, cteReference.Name, StringComparison.OrdinalIgnoreCase))
                {
                    // The reference's store is the one made for the CTE name where it is used as a
                    // source, and it is the store that receives the CTE's columns.
                    DataStore referenceds = cteReference.Store;

                    // The declaration's own store, made by _handleIdentifier when it read the WITH
                    // clause.
                    DataStore ads = cteStore.AssociatedDataStore;
                    // All three must be present; a reference whose declaration has no store or no
                    // Source stays in CteReferences without columns.
                    if (referenceds != null && ads != null && ads.Source != null)
                    {
                        if (ads.StoreType == DataStoreType.Cte && ads.Source.WordType == TokenWordType.CteColumnsClause)
                        {
                            // Declared with a column list: the names come from the list, and the
                            // columns from the body two tokens after it.
                            ResolveCteReferenceForAliasedCte(workData, ads, referenceds, i);
                        }
                        else if (ads.StoreType == DataStoreType.Cte && ads.Source.WordType == TokenWordType.CteSubQuery)
                        {
                            // Declared without a list: the columns come straight from the store
                            // attached to the body token.
                            ResolveCteReferenceForPlainCte(workData, ads, referenceds, i);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Handles name AS (SELECT ...). ads.Source is the body token, whose own store was made by
        /// _handleSubQueryStore in the first walk and filled in the second. If that store has at
        /// least one column, the columns are appended to the reference's store, the store is
        /// retyped CteReference, and entry cr leaves the list. With no columns yet nothing changes,
        /// so a later call can try again.
        /// </summary>
        private static void ResolveCteReferenceForPlainCte(RecursiveTokenStoreWorkData workData, DataStore ads, DataStore ds, int cr)
        {
            // also need to clear the columnsource of all cte columns and replace them with the source from the CTE base definition
            DataStore adsOriginal = ads.Source.AssociatedDataStore;
            if (adsOriginal?.Columns != null && adsOriginal.Columns.Count > 0)
            {
                ds.Columns.AddRange(adsOriginal.Columns);
                ds.StoreType = DataStoreType.CteReference;
                workData.CteReferences.RemoveAt(cr);
            }
        }

        /// <summary>
        /// Handles name (x, y) AS (SELECT ...), where ads.Source is the column-list token, so the
        /// body sits two places after it in the same parent. Each body column whose list
        /// counterpart has a source takes that list name and range. For WITH c(x, y) AS (SELECT a,
        /// b FROM t), body columns a and b become x and y, and the reference's store receives x and
        /// y.
        /// </summary>
        private static void ResolveCteReferenceForAliasedCte(RecursiveTokenStoreWorkData workData, DataStore ads, DataStore ds, int cr)
        {
            //need to remove any decoy reference to the column list itself.
            RecursiveTokenStore cteDeclaration = ads.Source.ParentStore;
            // Without a parent the body cannot be located, so the reference stays listed and
            // unresolved.
            if (cteDeclaration == null) return;

            int dsIndex = cteDeclaration.IndexOf(ads.Source);
            //Defensive coding to avoid errors.
            if (dsIndex >= 0 && cteDeclaration.ChildTokens.Count > dsIndex + 2)
            {
                // Index dsIndex + 2 steps over AS: in the children WITH c (x, y) AS (...), the
                // list is at 2 and the body at 4.
                RecursiveTokenStore childStore = cteDeclaration[dsIndex + 2];
                // Anything other than a CTE body at that position ends the attempt, and the
                // reference stays in the list.
                if (childStore.WordType != TokenWordType.CteSubQuery) return;
                DataStore cteDs = childStore.AssociatedDataStore;
                if (cteDs == null) return;
                if (ds.Columns == null || cteDs.Columns == null) return;
                for (int i = 0; i < cteDs.Columns.Count; i++)
                {
                    // ads.Columns holds the names built from the list by HandleCteColumnsClause.
                    // prevCount guards the index, so when the list is shorter than the body, the
                    // extra body columns keep their own names.
                    int prevCount = 0;
                    if (ads.Columns != null) prevCount = ads.Columns.Count;
                    DataStoreColumn dsColumn = cteDs.Columns[i];
                    if (prevCount > i)
                    {
                        DataStoreColumn existing = ads.Columns?[i];
                        // Only a list column with at least one column source passes on its name
                        // and the original range of its first source; otherwise the body column
                        // keeps its name.
                        if (existing?.ColumnSources?.Count > 0)
                        {
                            dsColumn.ColumnName = existing.ColumnName;
                            dsColumn.SourceRanges.Add(existing.ColumnSources[0].OriginalDataSourceRange);
                        }
                    }
                    // Every body column is added to the reference's store, whether or not it was
                    // renamed.
                    ds.Columns.Add(dsColumn);
                }

                // Unlike the plain case, the reference is retyped and removed even when the body
                // produced no columns, as long as the body store and both column lists exist.
                ds.StoreType = DataStoreType.CteReference;
                workData.CteReferences.RemoveAt(cr);
                //We can then know that we are dealing with a consumer
                //of a CTE and needn't resolve the column references a second time
            }
        }

        /// <summary>
        /// Called after each RecursiveTokenStore is visited, to allow supplemental information to be developed.
        /// </summary>
        private static void tokenStoreDSORecursor_PostRecurseItem(object sender, PostRecurseEventArgs<RecursiveTokenStore> e)
        {
            // First-walk post-visit handler. For each store on this token that names an existing
            // object, it decides whether the name is a CTE, a trigger's inserted or deleted table,
            // a temp table or a schema object, and loads the columns accordingly. Tokens without
            // stores return at once.
            IList<DataStore> dataStores = e.Item.DataStoreList;
            if (dataStores == null)
                return;
            // e.Tag carries the work data that InitialiseDataStorageObjects passed to
            // RecurseWithTopLevelEvents.
            RecursiveTokenStoreWorkData workData = (RecursiveTokenStoreWorkData)e.Tag;

            IList<CteReference> cteReferences = workData.CteReferences;

            foreach (DataStore ds in dataStores)
            {
                RecursiveTokenStore rtsSource = ds.Source;
                string plainIdentifier = null;

                string identifier = ds.Identifier;

                // Stores that do not report IsSourceType, apart from REFERENCES targets, are left
                // for the second walk, which builds their columns from select lists.
                if (ds.IsSourceType || ds.StoreType == DataStoreType.ForeignKeyTarget)
                {
                    if (!string.IsNullOrEmpty(identifier))
                    {
                        // CteNames, the virtual table names and the temp table list are compared
                        // against the plain form. The schema lookup below receives the original
                        // text, delimiters included.
                        plainIdentifier = identifier.RemoveEnclosingDelimiters();
                        //resolve as CTE variables
                        if (workData.CteNames.Contains(plainIdentifier))
                        {
                            // A name already in CteNames, put there by the pre-visit scans that
                            // ran earlier, is only recorded here. Its columns arrive once the CTE
                            // body has columns. Testing CTEs first means a CTE with the same name
                            // as a real table hides that table.
                            cteReferences.Add(new CteReference(plainIdentifier, ds));
                        }
                        else if (plainIdentifier.Equals("inserted", StringComparison.OrdinalIgnoreCase) ||// account for virtual tables too
                            plainIdentifier.Equals("deleted", StringComparison.OrdinalIgnoreCase))
                        {

                            //At the time of writing, the following name issues were unresolved
                            //1)  "drop table [abcd].dbo.versiontablename" where the table declaration has no explicit alias
                            //2) For name - table combinations which reflect defined aliases in the FROM clause in spite of known qualification rules and schema knowledge
                            HandleVirtualTable(workData, ds, plainIdentifier, rtsSource);
                        }
                        else if (!plainIdentifier.StartsWith("#", StringComparison.Ordinal)) //i.e. it's a schema data source object
                        {
                            // A name not starting with # is looked up in the schema, for example
                            // dbo.t or [db].[dbo].[t].
                            HandleDataStorageObject(workData, identifier, ds, rtsSource);
                        }
                        else // temp tables declared in the batch
                        {
                            /*behaviour list from MSDN re temp tables:  http://msdn.microsoft.com/en-us/library/ms177399.aspx
                             - Temporary tables created inside a stored procedure or trigger can be freely used by
                               nested stored procedures and triggers. These nested stored procedures can reference the same
                               temporary table as long as the table is not dropped explicitly in the procedure in 
                               which it was created.
                             * - Within a stored procedure or trigger, a temporary table cannot be referenced by name as an object in
                               another stored procedure; for example, a stored procedure  calls a second procedure that references
                               the temporary table created by the first procedure.
                             * - All other ad hoc batches or procedures at the same or more nested levels than the 
                               stored procedure or trigger can reference a temporary table created by a stored procedure 
                               or trigger. For example, if a stored procedure executes a SELECT statement on a temporary table 
                               named #mytemp, the SELECT will succeed because the SELECT statement is nested within the stored 
                               procedure creating the #mytemp table. For more information about scope rules, see Scope of Transact-SQL Local Names.
                             - The LIFESPAN OF TEMP TABLES is always to the next batch(i.e. until Go statement), procedures and blocks
                             */
                            IEnumerable<TabularEntity> candidates = workData.TempTableDeclarationList.Where(
                                    table => string.Equals(plainIdentifier, table.Name, StringComparison.OrdinalIgnoreCase));
                            // All declarations with a matching name contribute, so a temp table
                            // declared twice in the batch yields both column sets. With no match
                            // the store stays without columns.
                            IEnumerable<EntityColumn> columnCollection = candidates.SelectMany(
                                    table => table.Columns);

                            foreach (EntityColumn column in columnCollection)
                            {
                                // Each temp table column keeps its declared type text and takes
                                // the range of the token that names the temp table.
                                ds.Columns.Add(new DataStoreColumn(column.Name, column.TypeName, column.TypeNameOnly, rtsSource.Range, ds));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Looks the identifier up through the broker, whose out values for server, database and
        /// primary container are stored on the store even when no entry comes back. Only an entry
        /// implementing ITabularObject supplies columns and is kept on the token as its
        /// AssociatedEntry.
        /// </summary>
        private static void HandleDataStorageObject(RecursiveTokenStoreWorkData workData, string identifier, DataStore ds, RecursiveTokenStore rtsSource)
        {
            string server, database;
            bool primaryContainer;
            SysEntry dsoForStore = workData.Broker.GetDataStorageSysEntryForIdentifier
                (identifier, out server, out database, out primaryContainer);

            ds.Server = server;
            ds.Database = database;
            ds.IsFromPrimaryContainer = primaryContainer;

            ds.AssociatedEntry = dsoForStore;

            ITabularObject dsdo = dsoForStore as ITabularObject;
            if (dsdo != null)
            {
                foreach (SysColumn column in dsdo.Columns)
                {
                    // Each schema column is tied to this store and to the range of the token that
                    // names the object.
                    ds.Columns.Add(new DataStoreColumn(column, ds.Source.Range, ds));
                }

                //associated object for the rts stored on the rts.
                //after pass2, can use in completionhandlers for nameresolution
                rtsSource.AssociatedEntry = dsoForStore;
            }
        }

        /// <summary>
        /// Handles inserted and deleted, which only get columns when the batch begins CREATE
        /// TRIGGER name ON table, checked over its first five tokens. The table after ON is looked
        /// up. For CREATE TRIGGER trg ON dbo.t AFTER INSERT, inserted gets the columns of dbo.t.
        /// Any other batch start leaves the store unchanged and without columns.
        /// </summary>
        private static void HandleVirtualTable(RecursiveTokenStoreWorkData workData, DataStore ds, string plainIdentifier, RecursiveTokenStore rtsSource)
        {
            PreParsedTokenStore bsTokens = workData.BatchStartTokens;
            string server, database;
            bool primaryContainer;
            if (bsTokens.Count > 4)
            {
                if (bsTokens[0].Text.Equals("CREATE", StringComparison.OrdinalIgnoreCase) &&
                    bsTokens[1].Text.Equals("TRIGGER", StringComparison.OrdinalIgnoreCase) &&
                    bsTokens[2].WordType == TokenWordType.Identifier &&
                    bsTokens[3].Text.Equals("ON", StringComparison.OrdinalIgnoreCase) && bsTokens[4].WordType == TokenWordType.Identifier)
                {
                    SysEntry dsoForStore = workData.Broker
                        .GetDataStorageSysEntryForIdentifier(bsTokens[4].Text, out server, out database, out primaryContainer);
                    ds.Server = server;
                    ds.Database = database;
                    ds.IsFromPrimaryContainer = primaryContainer;

                    ds.AssociatedEntry = dsoForStore;

                    //be sure this is a virtual datasource
                    ds.StoreType = DataStoreType.VirtualSource;
                    ds.Identifier = plainIdentifier;

                    ITabularObject dsdo = dsoForStore as ITabularObject;
                    if (dsdo != null)
                    {
                        foreach (SysColumn column in dsdo.Columns)
                        {
                            ds.Columns.Add(new DataStoreColumn(column, ds.Source.Range, ds));
                        }

                        //associated object for the rts stored on the rts.
                        //after pass2, can use in completionhandlers for nameresolution
                        rtsSource.AssociatedEntry = dsoForStore;
                    }
                }
            }
        }

        /// <summary>
        /// Called after each RecursiveTokenStore is visited, to allow supplemental information to be developed.
        /// </summary>
        private static void tokenStoreDSORecursor_PostRecurseItemPass2(object sender, PostRecurseEventArgs<RecursiveTokenStore> e)
        {
            // Second-walk post-visit handler. Because it runs after the node's children, every
            // store below this token already has its columns. The tests run in order: table
            // variables, PIVOT, UNPIVOT, then any store that does not report IsSourceType, such as
            // a subquery or CTE. Stores for named tables were filled in the first walk and fall
            // through untouched.
            IList<DataStore> dataStores = e.Item.DataStoreList;
            RecursiveTokenStoreWorkData workData = (RecursiveTokenStoreWorkData)e.Tag;
            if (dataStores != null)
            {
                // An index loop is used because HandleCteColumnsClause needs the position to reach
                // the store that follows the current one.
                for (int i = 0; i < dataStores.Count; i++)
                {
                    DataStore ds = dataStores[i];
                    RecursiveTokenStore rtsSource = ds.Source;
                    string identifier = ds.Identifier;

                    // A variable source gets columns only from a matching table variable
                    // declaration.
                    if (ds.Source.WordType == TokenWordType.Variable)
                    {
                        HandleVariable(workData, identifier, ds, rtsSource);
                    }
                    else if (rtsSource.WordType == TokenWordType.PivotClause && ds.PivotableDataStore != null)
                    {
                        // PivotableDataStore is set only on stores made by HandlePivotableStore,
                        // so a pivot clause whose input was not found is skipped here.
                        HandlePivotClause(rtsSource, ds);
                    }
                    else if (rtsSource.WordType == TokenWordType.UnpivotClause && ds.PivotableDataStore != null)
                    {
                        HandleUnpivotClause(ds, rtsSource);
                    }
                    else if (!ds.IsSourceType)	//an actual columnar data source of some kind- table, cte or subquery
                    {
                        // Handle alias creation in query SQL Transformations Nested Similar Alias
                        if (rtsSource.WordType == TokenWordType.CteColumnsClause)
                        {
                            // For a CTE with a column list, the Cte store's Source is the list,
                            // and the CteSource store for the body follows it in the same
                            // DataStoreList.
                            HandleCteColumnsClause(i, dataStores, ds, workData, rtsSource);
                        }
                        else
                        {
                            HandleOtherSource(ds, rtsSource, workData);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Fills a derived store, such as a subquery or plain CTE, from the select list of its
        /// Source token. CteSource stores are skipped because HandleCteColumnsClause reads the body
        /// through them, and Alias-typed sources are skipped as well. Once a CTE body has columns,
        /// references to that CTE are resolved at once through its name token, instead of waiting
        /// for the end of the walk.
        /// </summary>
        private static void HandleOtherSource(DataStore ds, RecursiveTokenStore rtsSource, RecursiveTokenStoreWorkData workData)
        {
            if (ds.StoreType != DataStoreType.CteSource &&
                rtsSource.WordType != TokenWordType.Alias) // Alias fix in query SQL Transformations Nested Similar Alias
            {
                // _getColumnsFromRecursiveTokenStore returns an empty list on failure rather than
                // null, so AddRange always receives a sequence.
                ds.Columns.AddRange(_getColumnsFromRecursiveTokenStore(rtsSource, ds, workData));

                //note: since the tokenstore for a (non-recursive) CTE is not exposed by the
                //token store getter, we need to figure this out here

                //Consider a situation where we have
                //CTE 
                //                1       2                         3  4           5          6...
                //WITH abM(a, b) AS (SELECT 3 as aaaa, 4, aaaa* 4, bbbb+ aaaa, 'Beast', a + b)
                //SELECT * FROM abM

                //Problem: How do we know the names of the columns of a CTE, when the 
                //column names are generated by a subquery?  We can normally look at the aliases and
                //get the correct names of the columns, but what if those columns reference non-existent 
                //columns?

                //Answer: When we're dealing with declaring a CTE, we can look to see if a third
                //token exists. If it does, and it's an identifier, and the result of     
                //_getColumnsFromRecursiveTokenStore is not empty, we need to see if we can take the 
                //alias from the CTE, if it was defined in the list, and ensure that all of its 
                //columns inherit that name.  

                if (ds.Columns.Count > 0)
                {
                    RecursiveTokenStore parent = rtsSource.ParentStore;
                    if (parent != null)
                    {
                        if (ds.StoreType == DataStoreType.Cte || rtsSource.WordType == TokenWordType.CteSubQuery)
                        {
                            // The CTE name is found from the body's position. In WITH abM AS (...)
                            // the body is at 3, and 3 - 2 = 1 is abM. In WITH abM (a, b) AS (...)
                            // the body is at 4 and 4 - 2 = 2 is the list, which is not an
                            // Identifier, so 4 - 3 = 1 is used.
                            int workIndex = parent.IndexOf(rtsSource);
                            if (workIndex > 2 && parent[workIndex - 2].WordType == TokenWordType.Identifier)
                                _resolveCTEReferencesForCTEStore(parent[workIndex - 2], workData);
                            else if (workIndex > 3 && parent[workIndex - 3].WordType == TokenWordType.Identifier)
                                _resolveCTEReferencesForCTEStore(parent[workIndex - 3], workData);
                            //This will ensure that where the CTE list item is AS (list), we still
                            //get the name of the correct list, however it won't replace the column name lists
                            //for a cte_ref where the cte is declared only thus:
                            ////with mycte as (select 'a' as column1, 'b' as column2)
                            //Hopefully this will not create any ill-effects for column 
                            //resolution later!
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the Cte store's columns from the names in its column list. If the next store is
        /// the CteSource for the body, each name inherits the body column at the same position, and
        /// names past the end of the body become bare columns. With no CteSource, every name
        /// becomes a bare column. For c(x, y, z) AS (SELECT a, b ...), x inherits a, y inherits b,
        /// and z stands alone.
        /// </summary>
        private static void HandleCteColumnsClause(int i, IList<DataStore> dataStores, DataStore ds,
                                                   RecursiveTokenStoreWorkData workData, RecursiveTokenStore rtsSource)
        {
            DataStore nextDataStore = null;
            // The bounds test keeps i + 1 inside the list, and the store found there is used only
            // if it is a CteSource.
            if (i < dataStores.Count - 1)
            {
                nextDataStore = dataStores[i + 1];
                if (nextDataStore.StoreType != DataStoreType.CteSource) nextDataStore = null;
            }
            if (nextDataStore != null) // join existing columns to new column list.
            {
                // Handle alias creation in query SQL Transformations Nested Similar Alias
                //  - e.g. inEXISTSOuter(a, b) as (select column1, column2 from def) select inEXISTSOuter.a, inEXISTSOuter.b, b.
                List<DataStoreColumn> columns =
                    new List<DataStoreColumn>(_getColumnsFromRecursiveTokenStore(nextDataStore.Source,
                        ds, workData));
                // count advances only on identifiers, so the commas in the list do not shift the
                // pairing between names and body columns.
                int count = 0;
                foreach (RecursiveTokenStore rts in rtsSource)
                {
                    if (rts.WordType == TokenWordType.Identifier)
                    {
                        if (count < columns.Count)
                        {
                            DataStoreColumn column =
                                DataStoreColumn.InheritColumn(rts.Text, columns[count], rts.Range, ds);
                            ds.Columns.Add(column);
                        }
                        else
                        {
                            ds.Columns.Add(_getExpressionDataSourceColumn(rts.Text, rts.Range, ds));
                        }
                        count++;
                    }
                }
            }
            else // Create new list
            {
                foreach (RecursiveTokenStore rts in rtsSource)
                {
                    if (rts.WordType == TokenWordType.Identifier)
                    {
                        ds.Columns.Add(_getExpressionDataSourceColumn(rts.Text, rts.Range, ds));
                    }
                }
            }
        }

        /// <summary>
        /// Builds the UNPIVOT result: the input's columns minus those named in the IN list,
        /// followed by the names at child positions 0 and 2 of the clause. For an input (id, q1,
        /// q2) and UNPIVOT (amount FOR quarter IN (q1, q2)), with children amount, FOR, quarter and
        /// the IN list, the result is id, amount, quarter.
        /// </summary>
        private static void HandleUnpivotClause(DataStore ds, RecursiveTokenStore rtsSource)
        {
            // Case is ignored, so q1 in the IN list also removes an input column named Q1.
            HashSet<string> pivotRemove = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            // Add Unpivot Columns
            foreach (RecursiveTokenStore rts in ds.Source.Where<RecursiveTokenStore>(
                                                    rts => rts.WordType == TokenWordType.UnpivotInClause))
            {
                // Save Unpivoted Columns for filtering.
                foreach (string text in rts.Where<RecursiveTokenStore>(rtsChild =>
                                            rtsChild.WordType == TokenWordType.Identifier && rtsChild.Text != null).Select(
                                                rtsChild => rtsChild.Text.RemoveEnclosingDelimiters()))
                {
                    // Delimiters are already removed, so [q1] in the list matches a column named
                    // q1.
                    pivotRemove.Add(text);
                }
            }

            // - Pivot Columns that are not included in the UnPivot Column List
            foreach (DataStoreColumn column in ds.PivotableDataStore.Columns.Where(column => !pivotRemove.Contains(column.ColumnName)))
            {
                ds.Columns.Add(column);
            }

            // Add UnPivot New Columns
            string pivotName = rtsSource.Count > 0
                                   ? rtsSource[0].Text.RemoveEnclosingDelimiters()
                                   : string.Empty;
            // An empty clause or an empty name adds nothing, so a partly typed UNPIVOT yields only
            // the kept input columns.
            if (!string.IsNullOrEmpty(pivotName))
            {
                ds.Columns.Add(new DataStoreColumn(pivotName, rtsSource[0].Range, ds));
            }

            string valueName = rtsSource.Count > 2 ? rtsSource[2].Text.RemoveEnclosingDelimiters() : string.Empty;
            if (!string.IsNullOrEmpty(valueName))
            {
                ds.Columns.Add(new DataStoreColumn(valueName, rtsSource[2].Range, ds));
            }
        }

        /// <summary>
        /// Builds the PIVOT result: the input's columns except the aggregated column and the FOR
        /// column, followed by one column per identifier in the IN list. For an input (id, quarter,
        /// amount) and PIVOT (SUM(amount) FOR quarter IN (q1, q2)), the result is id, q1, q2.
        /// </summary>
        private static void HandlePivotClause(RecursiveTokenStore rtsSource, DataStore ds)
        {
            // Add Pivotable Columns
            IEnumerable<DataStoreColumn> columns = ds.PivotableDataStore.Columns;

            string aggregatableColumnName = _findAggregatableColumnName(rtsSource);
            string switchColumnName = _findSwitchColumnName(rtsSource);

            foreach (DataStoreColumn column in columns)
            {
                if (!column.ColumnName.Equals(aggregatableColumnName, StringComparison.OrdinalIgnoreCase) &&
                    !column.ColumnName.Equals(switchColumnName, StringComparison.OrdinalIgnoreCase))
                {
                    ds.Columns.Add(column);
                }
            }

            // Add Pivot New Columns
            foreach (RecursiveTokenStore rts in rtsSource)
            {
                // Only identifiers inside IN clauses become new columns, with delimiters removed,
                // so [q1] yields q1.
                if (rts.WordType == TokenWordType.PivotInClause)
                {
                    foreach (RecursiveTokenStore rtsChild in rts)
                    {
                        if (rtsChild.WordType == TokenWordType.Identifier && rtsChild.Text != null)
                        {
                            string text = rtsChild.Text.RemoveEnclosingDelimiters();
                            ds.Columns.Add(new DataStoreColumn(text, rtsChild.Range, ds));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Compares the variable name as written, @ included, against the batch's declarations
        /// without regard to case. Only table declarations carry columns, and every matching one
        /// adds its columns, each tied to the variable token's range.
        /// </summary>
        private static void HandleVariable(RecursiveTokenStoreWorkData workData, string identifier, DataStore ds,
                                           RecursiveTokenStore rtsSource)
        {
            // Retrieve real table variables.
            foreach (EntityDeclaration declaration in workData.Variables)
            {
                if (string.Equals(declaration.Name, identifier, StringComparison.OrdinalIgnoreCase))
                {
                    TabularEntity tableDeclaration = declaration as TabularEntity;
                    if (tableDeclaration != null)
                    {
                        foreach (EntityColumn column in tableDeclaration.Columns)
                        {
                            ds.Columns.Add(new DataStoreColumn(column.Name,
                                                               column.TypeName,
                                                               column.TypeNameOnly,
                                                               rtsSource.Range,
                                                               ds));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the text of the child right after the first FOR, without delimiters, or an empty
        /// string when no child follows a FOR. For SUM(amount) FOR quarter IN (...) it returns
        /// quarter.
        /// </summary>
        private static string _findSwitchColumnName(RecursiveTokenStore rtsSource)
        {
            bool emitNext = false;
            foreach (RecursiveTokenStore child in rtsSource)
            {
                if (emitNext)
                {
                    return child.Text.RemoveEnclosingDelimiters();
                }
                else if (child.Text != null &&
                         child.Text.Equals("FOR", StringComparison.OrdinalIgnoreCase))
                {
                    emitNext = true;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Takes the first identifier in the first function parameter list of the clause, so
        /// SUM(amount) gives amount. The break stops at that first list even when it holds no
        /// identifier, as in COUNT(*), and the result is then empty.
        /// </summary>
        private static string _findAggregatableColumnName(RecursiveTokenStore rtsSource)
        {
            if (rtsSource != null)
            {
                foreach (RecursiveTokenStore child in rtsSource)
                {
                    if (child?.WordType == TokenWordType.FunctionParameterList)
                    {
                        // pull out aggregatable column name (we'll need to iterate on the functions..
                        foreach (RecursiveTokenStore grandchild in child)
                        {
                            if (grandchild?.WordType == TokenWordType.Identifier)
                            {
                                return grandchild.Text != null ? grandchild.Text.RemoveEnclosingDelimiters() : string.Empty;
                            }
                        }
                        //could return a quoted text or number here
                        break;
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Method that pulls out column list from a recursive token store object
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Don't care here")]
        private static IEnumerable<DataStoreColumn> _getColumnsFromRecursiveTokenStore(RecursiveTokenStore rtsSource,
            DataStore targetDataStore, RecursiveTokenStoreWorkData workData)
        {
            //we need to be able to return an empty list if required.
            List<DataStoreColumn> returnList = new List<DataStoreColumn>();
            // Works in four steps. It splits the child tokens into one token list per output
            // column, from a VALUES list or the first select list, keeping later set-operation
            // branches apart. It turns each list into a DataStoreColumn, merges the later
            // branches' sources into the first branch by position, and renames the columns from a
            // table alias column list. Any exception discards the partial work and yields an empty
            // list.
            List<DataStoreColumn> unionList = new List<DataStoreColumn>();
            List<RecursiveTokenStore> childTokens = rtsSource.ChildTokens;

            // A token with no children has no select list, so the result is empty.
            if (childTokens == null) return returnList;
            try
            {
                int ctCount = childTokens.Count;
                List<List<RecursiveTokenStore>> columnLists;

                List<List<RecursiveTokenStore>> unionLists = new List<List<RecursiveTokenStore>>();

                // A derived table built from VALUES has no select list, so its column lists come
                // from the first ValuesList child.
                if (ctCount > 0 && childTokens[0].Text.Equals("VALUES", StringComparison.OrdinalIgnoreCase))
                {
                    columnLists = BuildValuesClause(childTokens);
                }
                else
                {
                    columnLists = BuildColumnTokenLists(ctCount, childTokens, unionLists);
                }

                CategorizeColumns(targetDataStore, workData, columnLists, returnList, childTokens);
                // Later branches are categorised against the same child tokens but into unionList,
                // so they never add columns of their own.
                CategorizeColumns(targetDataStore, workData, unionLists, unionList, childTokens);

                // Join the column sources of the union columns
                for (int i = 0; i < returnList.Count; i++)
                {
                    // Branches are paired by position. In SELECT a, b ... UNION SELECT c, d,
                    // column a gains c's sources and ranges and b gains d's; surplus columns on
                    // either side stay as they are.
                    if (i < unionList.Count)
                    {
                        returnList[i].ColumnSources.AddRange(unionList[i].ColumnSources);
                        returnList[i].SourceRanges.AddRange(unionList[i].SourceRanges);
                    }
                }

                // Rename columns from the column alias list
                RecursiveTokenStore columnNameSource = targetDataStore.ColumnNameSource;
                // ColumnNameSource is the list after a derived table alias, as in (SELECT a, b
                // FROM t) AS s(x, y). Names are applied in order: a becomes x with OriginalName a,
                // and each list token is retagged Alias and linked to its column. Names beyond the
                // column count are ignored.
                if (columnNameSource != null)
                {
                    List<RecursiveTokenStore> columnNames =
                        columnNameSource.Where<RecursiveTokenStore>(rts => rts.WordType == TokenWordType.Identifier).ToList();

                    // rename the columns in order.
                    for (int i = 0; i < columnNames.Count; i++)
                    {
                        if (returnList.Count > i)
                        {
                            RecursiveTokenStore rts = columnNames[i];

                            DataStoreColumn column = returnList[i];
                            column.OriginalNameIsInheritable = true;
                            column.OriginalName = column.ColumnName;
                            column.ColumnName = rts.Text.RemoveEnclosingDelimiters();
                            column.SourceRanges.Add(rts.Range);
                            rts.AssociatedColumn = column;
                            rts.WordType = TokenWordType.Alias;
                        }
                    }
                }
            }
            catch
            {
                // Any failure while splitting or resolving gives an empty column list rather than
                // a partial one.
                returnList = new List<DataStoreColumn>();
            }

            return returnList;
        }

        private static List<List<RecursiveTokenStore>> BuildColumnTokenLists(
            int ctCount, IList<RecursiveTokenStore> childTokens, ICollection<List<RecursiveTokenStore>> unionTokenLists)
        {
            // Walks the child tokens once, collecting each output column's tokens between commas
            // while a SELECT or OUTPUT list is open. FROM, INTO, GROUP, ORDER and the set
            // operators close the list. The first closed list goes to the returned lists; isUnion
            // is then set, so any later select list goes to unionTokenLists.
            bool isUnion = false;
            List<RecursiveTokenStore> currentList = new List<RecursiveTokenStore>();
            List<List<RecursiveTokenStore>> columnLists = new List<List<RecursiveTokenStore>>();
            bool inSelectClause = false;
            for (int ctIndex = 0; ctIndex < ctCount; ctIndex++)
            {
                RecursiveTokenStore token = childTokens[ctIndex];
                // Near the end of the list the neighbours fall back to Empty, so the TOP test can
                // read their Text. nextNext is three places past the current token, where PERCENT
                // would follow TOP n.
                RecursiveTokenStore nextToken = ctIndex < ctCount - 1 ? childTokens[ctIndex + 1] : Empty;
                RecursiveTokenStore nextNext = ctIndex < ctCount - 3 ? childTokens[ctIndex + 3] : Empty;
                string text = token.Text; //case sensitive and unicode chars?
                //the only reason why isUnion needs to be here is so that we know
                //where to attach tokens when they are found ( to second list or 
                //first list)
                if (token.WordType == TokenWordType.ReservedWord)
                {
                    //CTE Select statment
                    if (string.Equals(text, "SELECT", StringComparison.OrdinalIgnoreCase))
                    {
                        if (string.Equals(nextToken.Text, "TOP", StringComparison.OrdinalIgnoreCase))
                        {
                            // Skips TOP and its count. For SELECT TOP 10 PERCENT a with SELECT at
                            // k, the index moves to k + 2, then to k + 3 for PERCENT, and the
                            // loop's increment lands on a at k + 4.
                            ctIndex += 2;
                            if (string.Equals(nextNext.Text, "PERCENT", StringComparison.OrdinalIgnoreCase))
                            {
                                ctIndex++;
                            }
                        }
                        inSelectClause = true;
                    }
                    else if (string.Equals(text, "OUTPUT", StringComparison.OrdinalIgnoreCase))
                    {
                        // An OUTPUT list, as in OUTPUT inserted.id, deleted.name, is split the
                        // same way as a select list.
                        inSelectClause = true;
                    }
                    else if (inSelectClause)
                    {
                        if (string.Equals(text, "FROM", StringComparison.OrdinalIgnoreCase) ||
                            string.Equals(text, "INTO", StringComparison.OrdinalIgnoreCase) ||
                            string.Equals(text, "GROUP", StringComparison.OrdinalIgnoreCase) ||
                            string.Equals(text, "ORDER", StringComparison.OrdinalIgnoreCase) ||
                            string.Equals(text, "UNION", StringComparison.OrdinalIgnoreCase) ||
                            string.Equals(text, "EXCEPT", StringComparison.OrdinalIgnoreCase) ||
                            string.Equals(text, "INTERSECT", StringComparison.OrdinalIgnoreCase))
                        {
                            // Only non-empty lists are kept. CategorizeColumns relies on this,
                            // because it reads the first and last token of every list.
                            if (currentList.Count > 0)
                            {
                                if (!isUnion)
                                    columnLists.Add(currentList);
                                else
                                    unionTokenLists.Add(currentList);
                                currentList = new List<RecursiveTokenStore>();
                            }
                            isUnion = true;
                            inSelectClause = false;
                        }
                        else
                        {
                            // Other reserved words inside the list, such as CASE, WHEN or AS, stay
                            // part of the current column.
                            currentList.Add(token);
                            token.IsInSelectClause = true;
                        }
                    }
                }
                else if ((text == ",") && inSelectClause)
                {
                    if (currentList.Count > 0)
                    {
                        if (!isUnion)
                            columnLists.Add(currentList);
                        else
                            unionTokenLists.Add(currentList);
                    }
                    currentList = new List<RecursiveTokenStore>();
                }
                else if (inSelectClause && token.Text != ";")
                {
                    // Any other token inside an open list joins the current column, except a
                    // statement terminator. Tokens outside a select list, including FROM-list
                    // commas, fall through every branch and are ignored.
                    currentList.Add(token);
                    token.IsInSelectClause = true;
                }
            }
            return columnLists;
        }

        private static List<List<RecursiveTokenStore>> BuildValuesClause(IEnumerable<RecursiveTokenStore> childTokens)
        {
            // Only the first ValuesList child is read, and the break stops the scan after it. Its
            // children are split on commas into one token list per column, and empty lists are
            // dropped.
            List<RecursiveTokenStore> currentList = new List<RecursiveTokenStore>();
            List<List<RecursiveTokenStore>> columnLists = new List<List<RecursiveTokenStore>>();
            foreach (RecursiveTokenStore rts in childTokens)
            {
                if (rts.WordType == TokenWordType.ValuesList)
                {
                    foreach (RecursiveTokenStore list in rts)
                    {
                        if (list.Text == ",")
                        {
                            if (currentList.Count > 0)
                            {
                                columnLists.Add(currentList);
                                currentList = new List<RecursiveTokenStore>();
                            }
                        }
                        else
                        {
                            currentList.Add(list);
                        }
                    }
                    break;
                }
            }
            return columnLists;
        }

        private static void CategorizeColumns(
            DataStore targetDataStore,
            RecursiveTokenStoreWorkData workData,
            IEnumerable<List<RecursiveTokenStore>> columnTokenLists,
            List<DataStoreColumn> columns,
            List<RecursiveTokenStore> childTokens)
        {

            // Chooses a shape for each column's tokens, tested in order: alias = expression,
            // expression AS alias, expression alias, qualifier.*, *, a lone identifier, then any
            // other expression. For total = price * qty the first applies, for price * qty AS
            // total the second, and for t.* the fourth.
            foreach (List<RecursiveTokenStore> currentColumnList in columnTokenLists)
            {
                // Each list holds at least one token because both builders add only non-empty
                // lists, so the first and last token exist.
                int tokens = currentColumnList.Count;
                RecursiveTokenStore firstToken = currentColumnList[0];
                RecursiveTokenStore lastToken = currentColumnList[tokens - 1];
                // The range spans the first to the last token; an unnamed expression column later
                // reads its text from this range.
                TextRange columnRange = new TextRange(firstToken.Range.StartOffset, lastToken.Range.EndOffset);

                if (tokens > 2 && firstToken.IsAliasIdentifierOrStringDefault && currentColumnList[1].Text == "=")
                {
                    CategorizeAliasEqualsColumn(targetDataStore, workData, columns, currentColumnList, tokens,
                                                ref columnRange);
                }
                else if (tokens > 2 && currentColumnList[tokens - 2].Text != null &&
                         lastToken.IsAliasIdentifierOrStringDefault &&
                         currentColumnList[tokens - 2].Text.Equals("AS", StringComparison.OrdinalIgnoreCase))
                {
                    CategorizeAsAliasColumn(targetDataStore, workData, columns, currentColumnList, tokens, ref columnRange);
                }
                else if (tokens > 1 && lastToken.IsAliasIdentifierOrStringDefault &&
                         currentColumnList[tokens - 2].WordType != TokenWordType.Operator)
                {
                    // The Operator test keeps a + b from being read as column a with alias b,
                    // since the token before b is +.
                    CategorizeAliasColumn(targetDataStore, workData, columns, currentColumnList, tokens, ref columnRange);
                }
                else if (tokens == 2 && firstToken.Text != null &&
                         firstToken.IsAliasOrIdentifier &&
                         firstToken.Text.EndsWith(".", StringComparison.Ordinal) &&
                         currentColumnList[1].Text == "*")
                {
                    // Matches a qualifier token ending in a dot followed by a * token, such as t.
                    // and *.
                    CategorizeQualifiedStarColumn(targetDataStore, columns, childTokens, currentColumnList, columnRange);
                }
                else if (tokens == 1 && firstToken.Text == "*")
                {
                    CategorizeUnqualifiedStarColumn(targetDataStore, columns, childTokens, columnRange);
                }
                else if (tokens == 1 && firstToken.IsAliasOrIdentifier)
                {
                    // A single identifier is resolved against the stores the token can see.
                    CategorizeIdentifierColumn(targetDataStore, workData, columns, currentColumnList, columnRange);
                }
                else if (tokens > 0)
                {
                    // Anything else, such as a function call or a literal, becomes an expression
                    // column, named only when its text is itself an identifier.
                    columns.Add(_handleExpressionColumn(targetDataStore, ref columnRange, null, workData.Snapshot));
                }
            }
        }

        private static void CategorizeIdentifierColumn(DataStore targetDataStore, RecursiveTokenStoreWorkData workData, ICollection<DataStoreColumn> columns, IList<RecursiveTokenStore> currentColumnList, TextRange columnRange)
        {
            RecursiveTokenStore firstToken = currentColumnList[0];
            DataStoreColumn newColumn = _handleIdentifierColumn(workData.Broker,
                                                                ref columnRange,
                                                                null,
                                                                firstToken,
                                                                workData);

            // When no store has the name, the identifier still yields a column, named from its own
            // text, so each such select item produces one column.
            columns.Add(newColumn ?? _handleExpressionColumn(targetDataStore, ref columnRange, null, workData.Snapshot));
        }

        /// <summary>
        /// Expands a bare * into the visible columns of every store on the child tokens, in the
        /// order they appear, each inherited with an empty name. Pivoted inputs are left out
        /// because the PIVOT's own store supplies the columns, and CTE declarations and CTE bodies
        /// are not sources of this SELECT. Reaching UNION, EXCEPT or INTERSECT ends the scan, so
        /// for SELECT * FROM t JOIN u, t's columns come first, then u's.
        /// </summary>
        private static void CategorizeUnqualifiedStarColumn(DataStore targetDataStore, List<DataStoreColumn> columns, IEnumerable<RecursiveTokenStore> childTokens, TextRange columnRange)
        {
            foreach (RecursiveTokenStore child in childTokens)
            {
                if (child.DataStoreList != null)
                {
                    foreach (DataStore dataStore in child.DataStoreList.Where(
                        ds => !ds.IsPivoted &&
                        ds.StoreType != DataStoreType.Cte &&
                        ds.StoreType != DataStoreType.CteSource &&
                        child.WordType != TokenWordType.CteSubQuery))
                    {
                        columns.AddRange(dataStore.Columns.Where(x => !x.IsHidden).Select(
                            dsc => DataStoreColumn.InheritColumn(string.Empty, dsc, columnRange, targetDataStore)));
                    }
                }
                else if (child.WordType == TokenWordType.ReservedWord)
                {
                    if (child.Text.Equals("UNION", StringComparison.OrdinalIgnoreCase) ||
                        child.Text.Equals("EXCEPT", StringComparison.OrdinalIgnoreCase))
                    {
                        break;
                    }
                    if (child.Text.Equals("INTERSECT", StringComparison.OrdinalIgnoreCase))
                    {
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// inserted. and deleted. go to the OUTPUT handling; any other qualifier is matched against
        /// the stores' object names.
        /// </summary>
        private static void CategorizeQualifiedStarColumn(DataStore targetDataStore, List<DataStoreColumn> columns, IEnumerable<RecursiveTokenStore> childTokens, IList<RecursiveTokenStore> currentColumnList, TextRange columnRange)
        {
            string qualifierText = currentColumnList[0].Text;
            bool isInserted = qualifierText.Equals("inserted.", StringComparison.OrdinalIgnoreCase);
            bool isDeleted = qualifierText.Equals("deleted.", StringComparison.OrdinalIgnoreCase);
            if (isInserted || isDeleted)
            {
                CategorizeVirtualTableStarColumn(targetDataStore, columns, childTokens, currentColumnList, isInserted, isDeleted, columnRange);
            }
            else
            {
                CategorizeIdentifierStarColumn(targetDataStore, columns, childTokens, qualifierText, columnRange);
            }
        }

        /// <summary>
        /// Appends * to the qualifier and lets DataStore.SplitToColumns break it into table,
        /// schema, server and database parts. The first store in child order whose ObjectPartsApply
        /// accepts those parts supplies its visible columns. The outer loop stops at the first
        /// child that added columns; a matching store with no visible columns lets the search
        /// continue.
        /// </summary>
        private static void CategorizeIdentifierStarColumn(DataStore targetDataStore, List<DataStoreColumn> columns, IEnumerable<RecursiveTokenStore> childTokens, string columnText, TextRange columnRange)
        {
            string table;
            string schema;
            string server;
            string database;
            string column;
            DataStore.SplitToColumns(columnText + "*", out table, out schema, out server, out database, out column);
            int startCount = columns.Count;
            foreach (RecursiveTokenStore child in childTokens)
            {
                if (child.DataStoreList != null)
                {
                    foreach (DataStore dataStore in child.DataStoreList)
                    {
                        if (dataStore.ObjectPartsApply(table, schema, server, database))
                        {
                            columns.AddRange(dataStore.Columns.Where(x => !x.IsHidden).Select(
                                dsc => DataStoreColumn.InheritColumn(string.Empty, dsc, columnRange, targetDataStore)));
                            break;
                        }
                    }
                }
                if (columns.Count > startCount) break;
            }
        }

        /// <summary>
        /// Handles inserted.* and deleted.* only inside an OUTPUT list, found by walking back to
        /// the nearest reserved word in the qualifier's parent. Columns come from the first DML
        /// target of a fitting kind: inserted pairs with insert, update and merge targets, and
        /// deleted with delete, update and merge targets. Hidden columns are not filtered out here.
        /// When the nearest reserved word is not OUTPUT, nothing is added.
        /// </summary>
        private static void CategorizeVirtualTableStarColumn(DataStore targetDataStore, List<DataStoreColumn> columns, IEnumerable<RecursiveTokenStore> childTokens, IList<RecursiveTokenStore> currentColumnList, bool isInserted, bool isDeleted, TextRange columnRange)
        {
            RecursiveTokenStore firstToken = currentColumnList[0];
            if (firstToken?.ParentStore != null)
            {
                RecursiveTokenStore parent = firstToken.ParentStore;
                int firstTokenIndex = parent.IndexOf(firstToken);
                string keyword = string.Empty;
                while (firstTokenIndex > 0)
                {
                    // The pre-decrement reads the token before the current position, so the
                    // qualifier itself is never examined and the walk ends at index 0.
                    RecursiveTokenStore word = parent[--firstTokenIndex];
                    if (word != null && word.WordType == TokenWordType.ReservedWord)
                    {
                        keyword = word.Text;
                        break;
                    }
                }
                if (keyword.Equals("OUTPUT", StringComparison.OrdinalIgnoreCase))
                {
                    int startCount = columns.Count;
                    foreach (RecursiveTokenStore child in childTokens)
                    {
                        if (child.DataStoreList != null)
                        {
                            foreach (DataStore dataStore in child.DataStoreList)
                            {
                                DataStoreType type = dataStore.StoreType;
                                if ((isInserted && (type == DataStoreType.InsertTarget ||
                                                    type == DataStoreType.UpdateTarget ||
                                                    type == DataStoreType.MergeTarget)) ||
                                    (isDeleted && (type == DataStoreType.DeleteTarget ||
                                                   type == DataStoreType.UpdateTarget ||
                                                   type == DataStoreType.MergeTarget)))
                                {
                                    columns.AddRange(dataStore.Columns.Select(
                                        dsc => DataStoreColumn.InheritColumn(string.Empty, dsc, columnRange, targetDataStore)));
                                    break;
                                }
                            }
                        }
                        if (columns.Count > startCount) break;
                    }
                }
            }
        }

        /// <summary>
        /// Handles the expression alias shape. When the expression is a single identifier, as in
        /// price p, the identifier is resolved and its column named p. Otherwise, as in price * 2 p
        /// or 1 p, an expression column named p is made.
        /// </summary>
        private static void CategorizeAliasColumn(DataStore targetDataStore, RecursiveTokenStoreWorkData workData, ICollection<DataStoreColumn> columns, IList<RecursiveTokenStore> currentColumnList, int tokenCount, ref TextRange columnRange)
        {
            RecursiveTokenStore aliasToken = currentColumnList[tokenCount - 1];
            if (tokenCount == 2 && currentColumnList[0].WordType == TokenWordType.Identifier)
            {
                RecursiveTokenStore rts = currentColumnList[0];
                DataStoreColumn newColumn = _handleIdentifierColumn(workData.Broker,
                                                                    ref columnRange,
                                                                    aliasToken,
                                                                    rts,
                                                                    workData);
                columns.Add(newColumn ?? _handleExpressionColumn(targetDataStore, ref columnRange, aliasToken, workData.Snapshot));
            }
            else
            {
                columns.Add(_handleExpressionColumn(targetDataStore, ref columnRange, aliasToken, workData.Snapshot));
            }
        }

        /// <summary>
        /// Handles the expression AS alias shape. Exactly three tokens with an identifier first, as
        /// in price AS p, resolve the identifier and name the column p; anything longer becomes an
        /// expression column named p.
        /// </summary>
        private static void CategorizeAsAliasColumn(DataStore targetDataStore, RecursiveTokenStoreWorkData workData, ICollection<DataStoreColumn> columns, IList<RecursiveTokenStore> currentColumnList, int tokenCount, ref TextRange columnRange)
        {
            RecursiveTokenStore aliasToken = currentColumnList[tokenCount - 1];
            if (tokenCount == 3 && currentColumnList[0].WordType == TokenWordType.Identifier)
            {
                RecursiveTokenStore rts = currentColumnList[0];
                DataStoreColumn newColumn = _handleIdentifierColumn(workData.Broker,
                                                                    ref columnRange,
                                                                    aliasToken,
                                                                    rts,
                                                                    workData);
                columns.Add(newColumn ?? _handleExpressionColumn(targetDataStore, ref columnRange, aliasToken, workData.Snapshot));
            }
            else
            {
                columns.Add(_handleExpressionColumn(targetDataStore, ref columnRange, aliasToken, workData.Snapshot));
            }
        }

        /// <summary>
        /// Handles the T-SQL column_alias = expression shape. With exactly three tokens and an
        /// identifier last, as in p = price, the identifier is resolved and named p; otherwise an
        /// expression column named p is made.
        /// </summary>
        private static void CategorizeAliasEqualsColumn(DataStore targetDataStore, RecursiveTokenStoreWorkData workData, ICollection<DataStoreColumn> columns, IList<RecursiveTokenStore> currentColumnList, int tokenCount, ref TextRange columnRange)
        {
            RecursiveTokenStore aliasToken = currentColumnList[0];
            if (tokenCount == 3 && currentColumnList[tokenCount - 1].WordType == TokenWordType.Identifier)
            {
                RecursiveTokenStore rts = currentColumnList[tokenCount - 1];
                DataStoreColumn newColumn = _handleIdentifierColumn(workData.Broker,
                                                                    ref columnRange,
                                                                    aliasToken,
                                                                    rts,
                                                                    workData);
                columns.Add(newColumn ?? _handleExpressionColumn(targetDataStore, ref columnRange, aliasToken, workData.Snapshot));
            }
            else
            {
                columns.Add(_handleExpressionColumn(targetDataStore, ref columnRange, aliasToken, workData.Snapshot));
            }
        }

        /// <summary>
        /// Makes a column for an expression. With an alias token, a string alias such as 'Total' is
        /// turned into a delimited identifier, and any other alias is rebuilt by
        /// ReconstituteSqlIdentifier. Without one, the column's own snapshot text after
        /// RemoveEqualisedBrackets becomes the name only if it is bracket-delimited or a valid
        /// plain identifier: [total] gives total, and a + b gives an empty name.
        /// </summary>
        private static DataStoreColumn _handleExpressionColumn(DataStore targetDataStore,
            ref TextRange columnRange, RecursiveTokenStore aliasToken, ITextSnapshot snapshot)
        {
            string alias = string.Empty;
            if (aliasToken != null)
            {
                alias = aliasToken.WordType == TokenWordType.StringDefault
                            ? aliasToken.Text.ChangeStringToDelimitedIdentifier()
                            : aliasToken.Text.ReconstituteSqlIdentifier();
            }
            else
            {
                string colName = snapshot.GetSafeSubstring(columnRange).RemoveEqualisedBrackets();

                if ((colName.StartsWith("[", StringComparison.Ordinal) &&
                     colName.EndsWith("]", StringComparison.Ordinal)) ||
                     ReservedWordIdentifier.Instance.IsValidNaturalIdentifier(colName))
                {
                    alias = colName.RemoveEnclosingDelimiters();
                }
            }
            DataStoreColumn column = new DataStoreColumn(alias, columnRange, targetDataStore);
            // The alias token is retagged and linked to the new column, so later lookups on that
            // token find it.
            if (aliasToken != null)
            {
                aliasToken.AssociatedColumn = column;
                aliasToken.WordType = TokenWordType.Alias;
            }
            return column;
        }

        /// <summary>
        /// Resolves an identifier column. On success it links the identifier token, and any alias
        /// token, to the column and its ClrMemberSysEntry, and the alias also renames the column
        /// during the lookup. It returns null when no visible store has the name, and the caller
        /// then makes an expression column instead.
        /// </summary>
        private static DataStoreColumn _handleIdentifierColumn(
            ISchemaBroker broker, ref TextRange columnRange, RecursiveTokenStore aliasToken,
            RecursiveTokenStore rts, RecursiveTokenStoreWorkData workData)
        {
            string alias = string.Empty;
            if (aliasToken != null)
            {
                alias = aliasToken.WordType == TokenWordType.StringDefault
                            ? aliasToken.Text.ChangeStringToDelimitedIdentifier()
                            : aliasToken.Text.ReconstituteSqlIdentifier();
            }

            ClrMemberSysEntry member;
            DataStoreColumn column = _getDataStoreColumnForIdentifier(rts, alias, rts.Text, columnRange, broker, workData, out member);
            if (column != null)
            {
                rts.AssociatedColumn = column;
                rts.AssociatedColumnMember = member;
                if (aliasToken != null)
                {
                    aliasToken.AssociatedColumn = rts.AssociatedColumn;
                    aliasToken.AssociatedColumnMember = rts.AssociatedColumnMember;
                    aliasToken.WordType = TokenWordType.Alias;
                }
            }
            return column;
        }

        /// <summary>
        /// Makes a bare named column, used for CTE list names that have no body column to inherit
        /// from.
        /// </summary>
        private static DataStoreColumn _getExpressionDataSourceColumn(string plainIdentifier, TextRange textRange,
            DataStore targetDataStore)
        {
            return new DataStoreColumn(plainIdentifier, textRange, targetDataStore);
        }

        /// <summary>
        /// Searches for the specified name among any accessible DataStores
        /// </summary>
        private static DataStoreColumn _getDataStoreColumnForIdentifier(RecursiveTokenStore tokenStore,
                                                                        string alias,
                                                                        string identifier,
                                                                        TextRange identiferRange,
                                                                        ISchemaBroker broker,
                                                                        RecursiveTokenStoreWorkData workData,
                                                                        out ClrMemberSysEntry member)
        {
            // Decides before searching whether the identifier is the target of an assignment. It
            // qualifies when the next token ends with =, or the previous token is a comma or SET,
            // and the nearest reserved word before it in the same parent is SET. In UPDATE t SET a
            // = 1, b = 2 both a and b qualify. In SELECT x, y, y follows a comma, but its nearest
            // reserved word is SELECT.
            bool isLValue = false;
            RecursiveTokenStore parent = tokenStore.ParentStore;
            if (parent != null)
            {
                int i = parent.IndexOf(tokenStore);
                RecursiveTokenStore next = parent.Count > i + 1 ? parent[i + 1] : null;
                string text = next != null ? next.Text : string.Empty;
                RecursiveTokenStore prev = i > 0 ? parent[i - 1] : null;
                string prevtext = prev != null ? prev.Text : string.Empty;

                // Tokens without text are treated as empty, so the string tests below can run on
                // them.
                if (text == null) text = string.Empty;
                if (prevtext == null) prevtext = string.Empty;

                // EndsWith also catches compound assignments such as +=.
                if (text.EndsWith("=", StringComparison.Ordinal) || prevtext == "," || prevtext.Equals("SET", StringComparison.OrdinalIgnoreCase))
                {
                    RecursiveTokenStore findSet = null;
                    // search preceding reserved word token for the set keyword or alias.
                    for (int j = i - 1; j >= 0; j--)
                    {
                        RecursiveTokenStore rtsPrev = parent[j];
                        if (rtsPrev != null && rtsPrev.WordType == TokenWordType.ReservedWord)
                        {
                            findSet = rtsPrev;
                            break;
                        }
                    }

                    if (findSet != null && string.Equals(findSet.Text, "SET", StringComparison.OrdinalIgnoreCase))
                    {
                        //it's an lvalue
                        isLValue = true;
                    }
                }
            }
            return GetColumnFromAccessibleDataStores(tokenStore, alias, identifier, identiferRange, broker,
                                                     workData, isLValue, out member);
        }

        private static DataStoreColumn GetColumnFromAccessibleDataStores(RecursiveTokenStore tokenStore, string alias,
                                                                         string identifier, TextRange identiferRange,
                                                                         ISchemaBroker broker,
                                                                         RecursiveTokenStoreWorkData workData,
                                                                         bool isLValue,
                                                                         out ClrMemberSysEntry member)
        {
            // Asks every accessible store for the name after three filters drop stores the token
            // cannot see. A match is accepted when it is a system match, comes from a store
            // declared in the token's own parent, or when the token is not inside a correlated
            // subquery. The first accepted match is the result, and each further match is added to
            // it as another source. The result is null when nothing matches.
            member = null;
            //We look in all the accessible data stores first
            DataStoreColumn column = null;

            foreach (DataStore ds in tokenStore.AccessibleDataStores)
            {
                if (CheckColumnAliasList(tokenStore, ds)) continue;

                if (CheckPivotClauseStore(tokenStore, ds)) continue;

                // Each Check method returns true to skip the store for this token.
                if (CheckTargetStoreColumnList(tokenStore, ds, isLValue)) continue;

                bool isSystemMatch;
                ClrMemberSysEntry m;
                DataStoreColumn dsc = ds.GetColumn(identifier, identiferRange, out m, out isSystemMatch, broker);
                if (dsc != null &&
                    (isSystemMatch || ds.Source.ParentStore == tokenStore.ParentStore ||
                     tokenStore.ParentStore.WordType != TokenWordType.CorrelatedSubQuery))
                {
                    if (!string.IsNullOrEmpty(alias))
                    {
                        // An alias replaces the matched column's name, delimiters removed.
                        dsc.ColumnName = alias.RemoveEnclosingDelimiters();
                    }
                    if (m != null)
                    {
                        // The member from the last accepted match that has one is kept.
                        member = m;
                    }
                    //if the column is unresolved
                    if (!dsc.IsResolved)
                    {
                        //schedule it for a second chance at resolution after the recursion completed.
                        //for example, within a CTE
                        workData?.UnresolvedColumns.Add(dsc);
                    }
                    dsc.IsLValue = isLValue;
                    if (column != null)
                    {
                        //if its duplicated we don't need to know specifically which is which
                        column.IsLValue = isLValue;
                        // A duplicate match is folded into the first column as another source,
                        // with this token's range.
                        column.AddSource(dsc, identiferRange);
                    }
                    else
                    {
                        column = dsc;
                    }
                }
            }

            return column;
        }

        /// <summary>
        /// A token inside a derived table's column alias list, such as x in AS s(x, y), may only
        /// bind to the store that owns that list, matched by range.
        /// </summary>
        private static bool CheckColumnAliasList(RecursiveTokenStore tokenStore, DataStore ds)
        {
            if (tokenStore.ParentStore != null && tokenStore.ParentStore.WordType == TokenWordType.SubQueryColumnAliasListClause)
            {
                if (ds.ColumnNameSource == null) return true;
                if (ds.ColumnNameSource.Range != tokenStore.ParentStore.Range)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// A token that is a child or grandchild of a PIVOT or UNPIVOT clause, like amount inside
        /// SUM(amount), may only bind to the store being pivoted.
        /// </summary>
        private static bool CheckPivotClauseStore(RecursiveTokenStore tokenStore, DataStore ds)
        {
            if (tokenStore.ParentStore != null)
            {
                DataStore pivotableStore = null;
                if (tokenStore.ParentStore.WordType == TokenWordType.PivotClause ||
                    tokenStore.ParentStore.WordType == TokenWordType.UnpivotClause)
                {
                    pivotableStore = tokenStore.ParentStore.AssociatedDataStore;
                }
                else if (tokenStore.ParentStore.ParentStore != null)
                {
                    if (tokenStore.ParentStore.ParentStore.WordType == TokenWordType.PivotClause ||
                        tokenStore.ParentStore.ParentStore.WordType == TokenWordType.UnpivotClause)
                    {
                        pivotableStore = tokenStore.ParentStore.ParentStore.AssociatedDataStore;
                    }
                }

                // Checking for Pivot/UnPivot Clause
                if (pivotableStore != null && ds != pivotableStore.PivotableDataStore)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Pairs target stores with the token's context, and the first matching branch decides. An
        /// insert target is visible only inside an INSERT column list, and such a list sees only
        /// insert targets; the same holds for OUTPUT INTO targets and their clause. A MERGE insert
        /// column list sees only merge targets, and an assignment target sees only update or merge
        /// targets.
        /// </summary>
        private static bool CheckTargetStoreColumnList(RecursiveTokenStore tokenStore, DataStore ds, bool isLValue)
        {
            if (ds.StoreType == DataStoreType.InsertTarget)
            {
                if (tokenStore.ParentStore == null ||
                    tokenStore.ParentStore.WordType != TokenWordType.InsertTargetColumnsList)
                    return true;
            }
            else if (tokenStore.ParentStore != null && tokenStore.ParentStore.WordType == TokenWordType.InsertTargetColumnsList)
            {
                if (ds.StoreType != DataStoreType.InsertTarget)
                    return true;
            }
            else if (ds.StoreType == DataStoreType.OutputIntoTarget)
            {
                if (tokenStore.ParentStore == null ||
                    tokenStore.ParentStore.WordType != TokenWordType.OutputIntoClause)
                    return true;
            }
            else if (tokenStore.ParentStore != null && tokenStore.ParentStore.WordType == TokenWordType.OutputIntoClause)
            {
                if (ds.StoreType != DataStoreType.OutputIntoTarget)
                    return true;
            }
            else if (tokenStore.ParentStore != null && tokenStore.ParentStore.WordType == TokenWordType.MergeInsertColumnsClause)
            {
                if (ds.StoreType != DataStoreType.MergeTarget)
                    return true;
            }
            else if (isLValue)
            {
                if (ds.StoreType != DataStoreType.MergeTarget &&
                    ds.StoreType != DataStoreType.UpdateTarget)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Searches for the specified name among accessible DataStores
        /// </summary>
        public static DataStoreColumn GetColumnForIdentifier(RecursiveTokenStore rts, string identifier,
                                                             TextRange identifierRange, ISchemaBroker broker, out ClrMemberSysEntry member)
        {
            // Entry point for callers outside the walk. It passes no alias and no work data, so
            // unresolved matches found from here are not queued for a later Resolve.
            return _getDataStoreColumnForIdentifier(rts, string.Empty, identifier, identifierRange, broker, null, out member);
        }

        /// <summary>
        /// Called before each RecursiveTokenStore is visited, to allow supplemental information to be developed.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">RecursorEventArgs containing the event data.</param>
        private static void tokenStoreDSORecursor_PreRecurseItem(object sender, PreRecurseEventArgs<RecursiveTokenStore> e)
        {
            // First-walk pre-visit handler. It scans the node's direct children left to right,
            // tracking whether a FROM clause is open and the last two reserved word or operator
            // texts. Each identifier, variable, pivot clause or subquery goes to a handler that
            // attaches stores. Handlers return the index of the last token they consumed, such as
            // an alias, so the scan resumes after it.
            List<RecursiveTokenStore> childTokens = e.Item.ChildTokens;
            RecursiveTokenStoreWorkData workData = (RecursiveTokenStoreWorkData)e.Tag;

            if (childTokens != null)
            {
                bool inFromClause = false;
                string lastButOneText = string.Empty;
                string lastText = string.Empty;

                int ctCount = childTokens.Count;
                for (int i = 0; i < ctCount; i++)
                {
                    RecursiveTokenStore token = childTokens[i];
                    string text = token.Text; //case sensitive and unicode chars?

                    if (token.WordType == TokenWordType.ReservedWord)
                    {
                        inFromClause = _handleReservedWord(inFromClause, text);
                    }
                    else if (token.WordType == TokenWordType.Identifier)
                    {
                        // lastText and lastButOneText are updated only after dispatch, so the
                        // handlers see the words before the current token.
                        i = _handleIdentifier(childTokens, inFromClause, lastButOneText, lastText, ctCount, i, token, text,
                                              workData);
                    }
                    else if (token.WordType == TokenWordType.PivotClause || token.WordType == TokenWordType.UnpivotClause)
                    {
                        i = HandlePivotableStore(i, childTokens, ctCount, token);
                    }
                    else if (token.WordType == TokenWordType.SubQuery || token.WordType == TokenWordType.CteSubQuery)
                    {
                        i = _handleSubQueryStore(childTokens, ctCount, i, token);
                    }
                    else if (token.WordType == TokenWordType.Variable)
                    {
                        i = _handleVariableStore(childTokens, inFromClause, lastButOneText, lastText, ctCount, i, token, text);
                    }

                    //Stop odd token IDE changing examples with TOP PERCENT, and tracker # 2696
                    if (token.WordType == TokenWordType.ReservedWord || token.WordType == TokenWordType.Operator)
                    {
                        // TOP and PERCENT are not recorded, so they never displace the keyword
                        // before them from lastText.
                        if (!string.Equals(text, "TOP", StringComparison.OrdinalIgnoreCase) &&
                            !string.Equals(text, "PERCENT", StringComparison.OrdinalIgnoreCase))
                        {
                            lastButOneText = lastText;
                            lastText = text;
                        }
                    }
                }
            }
        }

        private static int HandlePivotableStore(int i, IList<RecursiveTokenStore> childTokens, int ctCount, RecursiveTokenStore rts)
        {
            // Finds the pivot input by looking two, three and then four tokens before the clause.
            // FROM src s PIVOT has src two back, and FROM src AS s PIVOT has it three back. Only a
            // table, subquery, merge source subquery, CTE reference or virtual table qualifies.
            // The first hit is marked IsPivoted, which keeps a bare * from listing its raw columns
            // as well.
            RecursiveTokenStore rtsFourPrevious = i > 3 ? childTokens[i - 4] : Empty;
            RecursiveTokenStore rtsThreePrevious = i > 2 ? childTokens[i - 3] : Empty;
            RecursiveTokenStore rtsPrevious = i > 1 ? childTokens[i - 2] : Empty;
            RecursiveTokenStore rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
            RecursiveTokenStore rtsTwoNext = i < ctCount - 2 ? childTokens[i + 2] : Empty;
            string alias = string.Empty;
            DataStore pivotableStore = null;
            if (rtsPrevious.AssociatedDataStore != null)
            {
                if (rtsPrevious.AssociatedDataStore.StoreType == DataStoreType.Source ||
                    rtsPrevious.AssociatedDataStore.StoreType == DataStoreType.SubQuery ||
                    rtsPrevious.AssociatedDataStore.StoreType == DataStoreType.MergeSourceSubQuery ||
                    rtsPrevious.AssociatedDataStore.StoreType == DataStoreType.CteReference ||
                    rtsPrevious.AssociatedDataStore.StoreType == DataStoreType.VirtualSource)
                {
                    rtsPrevious.AssociatedDataStore.IsPivoted = true;
                    pivotableStore = rtsPrevious.AssociatedDataStore;
                }
            }
            if (pivotableStore == null && rtsThreePrevious.AssociatedDataStore != null)
            {
                if (rtsThreePrevious.AssociatedDataStore.StoreType == DataStoreType.Source ||
                    rtsThreePrevious.AssociatedDataStore.StoreType == DataStoreType.SubQuery ||
                    rtsThreePrevious.AssociatedDataStore.StoreType == DataStoreType.MergeSourceSubQuery ||
                    rtsThreePrevious.AssociatedDataStore.StoreType == DataStoreType.CteReference ||
                    rtsThreePrevious.AssociatedDataStore.StoreType == DataStoreType.VirtualSource)
                {
                    rtsThreePrevious.AssociatedDataStore.IsPivoted = true;
                    pivotableStore = rtsThreePrevious.AssociatedDataStore;
                }
            }
            if (pivotableStore == null && rtsFourPrevious.AssociatedDataStore != null)
            {
                if (rtsFourPrevious.AssociatedDataStore.StoreType == DataStoreType.Source ||
                    rtsFourPrevious.AssociatedDataStore.StoreType == DataStoreType.SubQuery ||
                    rtsFourPrevious.AssociatedDataStore.StoreType == DataStoreType.MergeSourceSubQuery ||
                    rtsFourPrevious.AssociatedDataStore.StoreType == DataStoreType.CteReference ||
                    rtsFourPrevious.AssociatedDataStore.StoreType == DataStoreType.VirtualSource)
                {
                    rtsFourPrevious.AssociatedDataStore.IsPivoted = true;
                    pivotableStore = rtsFourPrevious.AssociatedDataStore;
                }
            }
            // With no qualifying input no store is made, and the second walk skips this clause.
            if (pivotableStore != null)
            {
                i = HandlePivotableStore(i, rts, rtsNext, alias, rtsTwoNext, pivotableStore);
            }

            return i;
        }

        /// <summary>
        /// Creates the store for the pivoted result, with the clause as its Source and
        /// PivotableDataStore pointing at the input. An alias after the clause, bare or after AS,
        /// names the store and is consumed by advancing i. The alias argument arrives empty from
        /// the single caller and changes only when an alias token is found.
        /// </summary>
        private static int HandlePivotableStore(int i, RecursiveTokenStore rts, RecursiveTokenStore rtsNext, string alias, RecursiveTokenStore rtsTwoNext, DataStore pivotableStore)
        {
            RecursiveTokenStore aliasToken = null;

            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                aliasToken = rtsNext;
                i++;
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsTwoNext.Text;
                aliasToken = rtsTwoNext;
                i += 2;
            }
            if (aliasToken != null)
            {
                DataStore ds = new DataStore(string.Empty, alias, false, DataStoreType.SubQuery, rts, null)
                {
                    PivotableDataStore = pivotableStore
                };
                _setAssociatedDataStore(rts, ds);
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            else
            {
                DataStore ds = new DataStore(string.Empty, string.Empty, false, DataStoreType.SubQuery, rts, null)
                {
                    PivotableDataStore = pivotableStore
                };
                _setAssociatedDataStore(rts, ds);
            }
            return i;
        }

        /// <summary>
        /// FROM opens the FROM clause, and any later reserved word closes it except WITH, as in
        /// FROM t WITH (NOLOCK), TOP and PERCENT. JOIN and APPLY also close it, but the identifier
        /// and variable handlers accept the token after them through lastText.
        /// </summary>
        private static bool _handleReservedWord(bool inFromClause, string text)
        {
            if (string.Equals(text, "FROM", StringComparison.OrdinalIgnoreCase))
            {
                inFromClause = true;
            }
            else if (inFromClause && !string.Equals(text, "WITH", StringComparison.OrdinalIgnoreCase) &&
                !string.Equals(text, "TOP", StringComparison.OrdinalIgnoreCase) &&
                !string.Equals(text, "PERCENT", StringComparison.OrdinalIgnoreCase))
            {
                //NOTE: technically this is incorrect for select TOP PERCENT [x] from [y]
                //The solution is to ignore top or percent in the intervening period

                inFromClause = false;
            }
            return inFromClause;
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Performance critical")]
        private static int _handleIdentifier(IList<RecursiveTokenStore> childTokens, bool inFromClause,
                                             string lastButOneText, string lastText,
                                             int ctCount, int i, RecursiveTokenStore rts, string text, RecursiveTokenStoreWorkData workData)
        {
            // Decides what an identifier names from the reserved words before it and the tokens
            // after it; the tests run in order and the first match wins. DELETE is tested before
            // the FROM clause, so in DELETE FROM t, t becomes a delete target. Out-of-range
            // neighbours are Empty, so their Text and WordType can be read without null checks.
            RecursiveTokenStore rtsPrevious = i > 1 ? childTokens[i - 2] : Empty;
            RecursiveTokenStore rtsCurrentLess1 = i > 0 ? childTokens[i - 1] : Empty;
            RecursiveTokenStore rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
            RecursiveTokenStore rtsTwoNext = i < ctCount - 2 ? childTokens[i + 2] : Empty;
            RecursiveTokenStore rtsThreeNext = i < ctCount - 3 ? childTokens[i + 3] : Empty;
            RecursiveTokenStore rtsFourNext = i < ctCount - 4 ? childTokens[i + 4] : Empty;

            // An identifier followed by an argument list inside FROM, JOIN or APPLY is taken as a
            // table-valued function call.
            if (rtsNext.WordType == TokenWordType.FunctionParameterList &&
                (inFromClause || string.Equals(lastText, "JOIN", StringComparison.OrdinalIgnoreCase) || string.Equals(lastText, "APPLY", StringComparison.OrdinalIgnoreCase)))
            {
                i = _handleIdentifierTableFunction(i, rts, text, rtsTwoNext, rtsThreeNext);
            }
            else if (string.Equals(lastText, "DELETE", StringComparison.OrdinalIgnoreCase) ||
                         (string.Equals(rtsPrevious.Text, "DELETE", StringComparison.OrdinalIgnoreCase) &&
                          string.Equals(rtsCurrentLess1.Text, "FROM", StringComparison.OrdinalIgnoreCase)))
            {
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.DeleteTarget, rts, null));
            }
            else if ((inFromClause || string.Equals(lastText, "JOIN", StringComparison.OrdinalIgnoreCase) ||
                      string.Equals(lastText, "APPLY", StringComparison.OrdinalIgnoreCase))
                     && !text.EndsWith(".", StringComparison.Ordinal))
            {
                // Names ending in a dot are kept out of this case. The ref arguments let the
                // handler move past an alias and an optional column list.
                _handleIdentiferDataSource(childTokens, ctCount, ref i, rts, text, ref rtsNext, rtsTwoNext);
            }
            else if (string.Equals(lastText, "INSERT", StringComparison.OrdinalIgnoreCase) ||
                     (string.Equals(lastButOneText, "INSERT", StringComparison.OrdinalIgnoreCase) &&
                      string.Equals(lastText, "INTO", StringComparison.OrdinalIgnoreCase)))
            {
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.InsertTarget, rts, null));
            }
            else if (string.Equals(lastText, "MERGE", StringComparison.OrdinalIgnoreCase) ||
                     (string.Equals(lastButOneText, "MERGE", StringComparison.OrdinalIgnoreCase) &&
                      string.Equals(lastText, "INTO", StringComparison.OrdinalIgnoreCase)))
            {
                i = _handleIdentifierMerge(i, rts, text, rtsNext, rtsTwoNext, rtsThreeNext, rtsFourNext);
            }
            else if (string.Equals(lastText, "USING", StringComparison.OrdinalIgnoreCase))
            {
                i = _handleIdentifierMergeUsing(i, rts, text, rtsNext, rtsTwoNext);
            }
            else if (string.Equals(lastText, "INTO", StringComparison.OrdinalIgnoreCase) &&
                     rts.PreviousToken != null &&
                     string.Equals(rts.PreviousToken.PreviousReservedWord(), "OUTPUT", StringComparison.OrdinalIgnoreCase))
            {
                // INTO only marks an OUTPUT INTO target when the reserved word before INTO is
                // OUTPUT, which separates it from INSERT INTO and SELECT INTO.
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.OutputIntoTarget, rts, null));
            }
            else if (string.Equals(lastText, "UPDATE", StringComparison.OrdinalIgnoreCase))
            {
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.UpdateTarget, rts, null));
            }
            else if (string.Equals(lastText, "REFERENCES", StringComparison.OrdinalIgnoreCase))
            {
                // REFERENCES targets are looked up in the schema in the first walk, just like
                // tables.
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.ForeignKeyTarget, rts, null));
            }
            else if (string.Equals(lastText, "TABLE", StringComparison.OrdinalIgnoreCase) &&
                     string.Equals(lastButOneText, "ALTER", StringComparison.OrdinalIgnoreCase))
            {
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.Source, rts, null));
            }
            else if ((string.Equals(lastText, "ON", StringComparison.OrdinalIgnoreCase) &&
                      string.Equals(lastButOneText, "INDEX", StringComparison.OrdinalIgnoreCase)) ||
                     string.Equals(lastButOneText, "STATISTICS", StringComparison.OrdinalIgnoreCase))
            {
                // In CREATE INDEX ix ON t and CREATE STATISTICS s ON t only t qualifies.
                // Identifiers do not update lastText, so ix and s see INDEX or STATISTICS as
                // lastText rather than ON.
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.Source, rts, null));
            }
            else if (string.Equals(lastText, "WITH", StringComparison.OrdinalIgnoreCase) ||
                     lastText == ",")
            {
                // A CTE declaration follows WITH or a comma. name AS (body) puts the Cte store on
                // the name with the body as its Source. i++ skips AS, so the loop next reaches the
                // body, which then gets its own SubQuery store.
                if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                    rtsTwoNext.WordType == TokenWordType.CteSubQuery)
                {
                    _setAssociatedDataStore(rts, new DataStore(string.Empty, text, false, DataStoreType.Cte, rtsTwoNext, null));
                    string name = text.RemoveEnclosingDelimiters();
                    // A repeated CTE name is not added to CteStores again, so references are
                    // resolved through the first declaration's name token.
                    if (workData.CteNames.Add(name))
                    {
                        workData.CteStores.Add(rts);
                    }
                    i++;
                }
                else if (rtsNext.WordType == TokenWordType.CteColumnsClause &&
                    string.Equals(rtsTwoNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                    rtsThreeNext.WordType == TokenWordType.CteSubQuery)
                {
                    // "name (list) AS (...)": the Cte store on the list is added first, then a
                    // CteSource store on the body that is kept off AssociatedDataStore, so the list
                    // store is the one associated.
                    _setAssociatedDataStore(rts,
                        new DataStore(string.Empty, text, false, DataStoreType.Cte, rtsNext, null));
                    _setAssociatedDataStore(rts,
                        new DataStore(string.Empty, text, false, DataStoreType.CteSource, rtsThreeNext, null));
                    string name = text.RemoveEnclosingDelimiters();
                    if (workData.CteNames.Add(name))
                    {
                        workData.CteStores.Add(rts);
                    }
                    // i += 2 skips the column list and AS, leaving the body for the loop.
                    i += 2;
                }
            }
            return i;
        }

        private static int _handleIdentifierMergeUsing(int i, RecursiveTokenStore rts, string text, RecursiveTokenStore rtsNext, RecursiveTokenStore rtsTwoNext)
        {
            // MERGE ... USING source [AS] alias: the source becomes a MergeSource store named by
            // the alias, and the alias token is consumed by advancing i.
            string alias = string.Empty;
            RecursiveTokenStore aliasToken = null;

            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                aliasToken = rtsNext;
                i++;
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsTwoNext.Text;
                aliasToken = rtsTwoNext;
                i += 2;
            }
            _setAssociatedDataStore(rts,
                new DataStore(text, alias, true, DataStoreType.MergeSource, rts, null));
            if (aliasToken != null)
            {
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            return i;
        }

        private static int _handleIdentifierMerge(int i, RecursiveTokenStore rts, string text, RecursiveTokenStore rtsNext, RecursiveTokenStore rtsTwoNext, RecursiveTokenStore rtsThreeNext, RecursiveTokenStore rtsFourNext)
        {
            // A MERGE target's alias may stand bare, follow AS, or follow a WITH table hint with
            // or without AS. i moves past whatever was consumed, up to four tokens for target WITH
            // (hint) AS alias, where the alias text is read four ahead.
            string alias = string.Empty;
            RecursiveTokenStore aliasToken = null;

            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                aliasToken = rtsNext;
                i++;
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsTwoNext.Text;
                aliasToken = rtsTwoNext;
                i += 2;
            }
            else if (string.Equals(rtsNext.Text, "WITH", StringComparison.OrdinalIgnoreCase) &&
                     rtsThreeNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsThreeNext.Text;
                aliasToken = rtsNext;
                i += 3;
            }
            else if (string.Equals(rtsNext.Text, "WITH", StringComparison.OrdinalIgnoreCase) &&
                     string.Equals(rtsThreeNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsFourNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsFourNext.Text;
                aliasToken = rtsTwoNext;
                i += 4;
            }
            _setAssociatedDataStore(rts,
                new DataStore(text, alias, true, DataStoreType.MergeTarget, rts, null));
            if (aliasToken != null)
            {
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            return i;
        }

        private static void _handleIdentiferDataSource(IList<RecursiveTokenStore> childTokens, int ctCount, ref int i, RecursiveTokenStore rts, string text, ref RecursiveTokenStore rtsNext, RecursiveTokenStore rtsTwoNext)
        {
            // A table in FROM, JOIN or APPLY, with an optional alias and, after the alias, an
            // optional column list. The list token is retagged SubQueryColumnAliasListClause,
            // which CheckColumnAliasList tests later, and handed to the store. For FROM t AS x (a,
            // b), i ends on the list.
            string alias = string.Empty;
            RecursiveTokenStore token = null;
            RecursiveTokenStore columnAliasCollection = null;

            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                token = rtsNext;
                i++;
                // rtsNext is re-read after moving, and because it is passed by ref the caller's
                // copy also points past the alias.
                rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
                if (rtsNext.WordType == TokenWordType.FunctionParameterList)
                {
                    columnAliasCollection = rtsNext;
                    rtsNext.WordType = TokenWordType.SubQueryColumnAliasListClause;
                    i++;
                }
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsTwoNext.Text;
                token = rtsTwoNext;
                i += 2;
                rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
                if (rtsNext.WordType == TokenWordType.FunctionParameterList)
                {
                    columnAliasCollection = rtsNext;
                    rtsNext.WordType = TokenWordType.SubQueryColumnAliasListClause;
                    i++;
                }
            }
            _setAssociatedDataStore(rts, new DataStore(text, alias, true, DataStoreType.Source, rts, columnAliasCollection));
            if (token != null)
            {
                token.WordType = TokenWordType.Alias;
                token.AssociatedDataStore = rts.AssociatedDataStore;
            }
        }

        private static int _handleIdentifierTableFunction(int i, RecursiveTokenStore rts, string text, RecursiveTokenStore rtsTwoNext, RecursiveTokenStore rtsThreeNext)
        {
            // i++ steps over the argument list, so the alias candidates sit two and three tokens
            // after the function name.
            i++;
            string alias = string.Empty;
            RecursiveTokenStore aliasToken = null;
            if (rtsTwoNext != null)
            {
                if (rtsTwoNext.WordType == TokenWordType.Identifier)
                {
                    aliasToken = rtsTwoNext;
                    alias = rtsTwoNext.Text;
                    i++;
                }
                else if (rtsTwoNext.Text.Equals("AS", StringComparison.OrdinalIgnoreCase) && rtsThreeNext != null &&
                         rtsThreeNext.WordType == TokenWordType.Identifier)
                {
                    aliasToken = rtsThreeNext;
                    alias = rtsThreeNext.Text;
                    i += 2;
                }
            }
            _setAssociatedDataStore(rts,
                new DataStore(text, alias, false, DataStoreType.Source, rts, null));
            if (aliasToken != null)
            {
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            return i;
        }

        private static int _handleVariableStore(IList<RecursiveTokenStore> childTokens, bool inFromClause, string lastButOneText, string lastText, int ctCount, int i, RecursiveTokenStore rts, string text)
        {
            // Counterpart of _handleIdentifier for variables such as @t, used as FROM, JOIN or
            // APPLY sources and as DELETE, INSERT, MERGE, USING, OUTPUT INTO or UPDATE targets.
            // HandleVariable supplies their columns in the second walk.
            RecursiveTokenStore rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
            RecursiveTokenStore rtsTwoNext = i < ctCount - 2 ? childTokens[i + 2] : Empty;

            if ((inFromClause || string.Equals(lastText, "JOIN", StringComparison.OrdinalIgnoreCase) ||
                 string.Equals(lastText, "APPLY", StringComparison.OrdinalIgnoreCase))
                && !text.EndsWith(".", StringComparison.Ordinal))
            {
                i = HandleVariableDataSource(i, rts, text, rtsNext, rtsTwoNext);
            }
            else if (string.Equals(lastText, "DELETE", StringComparison.OrdinalIgnoreCase) ||
                     string.Equals(lastButOneText, "DELETE", StringComparison.OrdinalIgnoreCase) &&
                     string.Equals(lastText, "FROM", StringComparison.OrdinalIgnoreCase))
            {
                // In the condition above, && binds tighter than ||, so it reads as DELETE alone,
                // or DELETE followed by FROM.
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.DeleteTarget, rts, null));
            }
            else if (string.Equals(lastText, "INSERT", StringComparison.OrdinalIgnoreCase) ||
                     string.Equals(lastButOneText, "INSERT", StringComparison.OrdinalIgnoreCase) &&
                     string.Equals(lastText, "INTO", StringComparison.OrdinalIgnoreCase))
            {
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.InsertTarget, rts, null));
            }
            else if (string.Equals(lastText, "MERGE", StringComparison.OrdinalIgnoreCase) ||
                     string.Equals(lastButOneText, "MERGE", StringComparison.OrdinalIgnoreCase) &&
                     string.Equals(lastText, "INTO", StringComparison.OrdinalIgnoreCase))
            {
                // MERGE [INTO] @t accepts the same four alias forms as a named merge target.
                i = HandleVariableMerge(childTokens, ctCount, i, rts, text, rtsNext, rtsTwoNext);
            }
            else if (string.Equals(lastText, "USING", StringComparison.OrdinalIgnoreCase))
            {
                i = HandleVariableMergeUsing(i, rts, text, rtsNext, rtsTwoNext);
            }
            else if (string.Equals(lastText, "INTO", StringComparison.OrdinalIgnoreCase) &&
                     string.Equals(rts.PreviousToken.PreviousReservedWord(), "OUTPUT", StringComparison.OrdinalIgnoreCase))
            {
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.OutputIntoTarget, rts, null));
            }
            else if (string.Equals(lastText, "UPDATE", StringComparison.OrdinalIgnoreCase))
            {
                _setAssociatedDataStore(rts,
                    new DataStore(text, string.Empty, true, DataStoreType.UpdateTarget, rts, null));
            }

            return i;
        }

        private static int HandleVariableMergeUsing(int i, RecursiveTokenStore rts, string text, RecursiveTokenStore rtsNext, RecursiveTokenStore rtsTwoNext)
        {
            // USING @t [AS] alias makes the variable a MergeSource and consumes the alias.
            string alias = string.Empty;
            RecursiveTokenStore aliasToken = null;

            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                aliasToken = rtsNext;
                i++;
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsTwoNext.Text;
                aliasToken = rtsTwoNext;
                i += 2;
            }
            _setAssociatedDataStore(rts,
                new DataStore(text, alias, true, DataStoreType.MergeSource, rts, null));
            if (aliasToken != null)
            {
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            return i;
        }

        private static int HandleVariableMerge(IList<RecursiveTokenStore> childTokens, int ctCount, int i, RecursiveTokenStore rts, string text, RecursiveTokenStore rtsNext, RecursiveTokenStore rtsTwoNext)
        {
            // The extra neighbours are needed for the WITH hint forms, whose alias sits three or
            // four tokens ahead.
            RecursiveTokenStore rtsThreeNext = i < ctCount - 3 ? childTokens[i + 3] : Empty;
            RecursiveTokenStore rtsFourNext = i < ctCount - 4 ? childTokens[i + 4] : Empty;
            string alias = string.Empty;
            RecursiveTokenStore aliasToken = null;

            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                aliasToken = rtsNext;
                i++;
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsTwoNext.Text;
                aliasToken = rtsTwoNext;
                i += 2;
            }
            else if (string.Equals(rtsNext.Text, "WITH", StringComparison.OrdinalIgnoreCase) &&
                     rtsThreeNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsThreeNext.Text;
                aliasToken = rtsNext;
                i += 3;
            }
            else if (string.Equals(rtsNext.Text, "WITH", StringComparison.OrdinalIgnoreCase) &&
                     string.Equals(rtsThreeNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsFourNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsFourNext.Text;
                aliasToken = rtsTwoNext;
                i += 4;
            }
            _setAssociatedDataStore(rts,
                new DataStore(text, alias, true, DataStoreType.MergeTarget, rts, null));
            if (aliasToken != null)
            {
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            return i;
        }

        private static int HandleVariableDataSource(int i, RecursiveTokenStore rts, string text, RecursiveTokenStore rtsNext, RecursiveTokenStore rtsTwoNext)
        {
            // A variable in FROM, JOIN or APPLY becomes a Source store, with an optional alias
            // bare or after AS.
            string alias = string.Empty;
            RecursiveTokenStore aliasToken = null;

            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                aliasToken = rtsNext;
                i++;
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsTwoNext.Text;
                aliasToken = rtsTwoNext;
                i += 2;
            }
            _setAssociatedDataStore(rts,
                new DataStore(text, alias, true, DataStoreType.Source, rts, null));
            if (aliasToken != null)
            {
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            return i;
        }

        private static int _handleSubQueryStore(IList<RecursiveTokenStore> childTokens, int ctCount, int i, RecursiveTokenStore rts)
        {
            // Makes the store for a parenthesised subquery, CTE bodies included, with an optional
            // alias and column list after it. A subquery right after USING becomes a
            // MergeSourceSubQuery; any other is a SubQuery store whose columns are built in the
            // second walk.
            RecursiveTokenStore rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
            RecursiveTokenStore rtsPrevious = i > 0 ? childTokens[i - 1] : Empty;
            RecursiveTokenStore rtsTwoNext = i < ctCount - 2 ? childTokens[i + 2] : Empty;
            string alias = string.Empty;
            RecursiveTokenStore aliasToken = null;
            RecursiveTokenStore columnAliasCollection = null;
            if (rtsNext.WordType == TokenWordType.Identifier)
            {
                alias = rtsNext.Text;
                aliasToken = rtsNext;
                i++;
                rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
                if (rtsNext.WordType == TokenWordType.FunctionParameterList)
                {
                    columnAliasCollection = rtsNext;
                    rtsNext.WordType = TokenWordType.SubQueryColumnAliasListClause;
                    i++;
                }
            }
            else if (string.Equals(rtsNext.Text, "AS", StringComparison.OrdinalIgnoreCase) &&
                     rtsTwoNext.WordType == TokenWordType.Identifier)

            {
                alias = rtsTwoNext.Text;
                aliasToken = rtsTwoNext;
                i += 2;
                rtsNext = i < ctCount - 1 ? childTokens[i + 1] : Empty;
                if (rtsNext.WordType == TokenWordType.FunctionParameterList)
                {
                    rtsNext.WordType = TokenWordType.SubQueryColumnAliasListClause;
                    columnAliasCollection = rtsNext;
                    i++;
                }
            }
            DataStoreType dst = DataStoreType.SubQuery;
            if (string.Equals(rtsPrevious.Text, "USING", StringComparison.OrdinalIgnoreCase))
            {
                dst = DataStoreType.MergeSourceSubQuery;
            }
            _setAssociatedDataStore(rts, new DataStore(string.Empty, alias, false, dst, rts, columnAliasCollection));
            if (aliasToken != null)
            {
                aliasToken.WordType = TokenWordType.Alias;
                aliasToken.AssociatedDataStore = rts.AssociatedDataStore;
            }
            return i;
        }

        private static void _setAssociatedDataStore(RecursiveTokenStore tokenStore, DataStore associatedDataStore)
        {
            // CteSource stores are only listed, so the token's associated store stays the Cte
            // store added before it.
            if (associatedDataStore.StoreType != DataStoreType.CteSource)
                tokenStore.AssociatedDataStore = associatedDataStore;
            // The list is created on first use, so a null DataStoreList means no store was
            // attached to the token, which the handlers test for.
            if (tokenStore.DataStoreList == null) tokenStore.DataStoreList = new List<DataStore>();
            tokenStore.DataStoreList.Add(associatedDataStore);
        }

        /// <summary> The predefined empty instance. </summary>
        private static readonly RecursiveTokenStore Empty = RecursiveTokenStore.Empty;
    }
}
