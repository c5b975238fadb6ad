using System.Collections;
using System.Collections.Generic;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common;
using GarbeNix.Common.Sql;
using CodeAnalysis = System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders {
    /// <summary>Provides the list items that make up the "Database Member List" on the code completion window.</summary>
    [CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Provides entries from a variety of sources")]
    public static partial class DatabaseMemberListItemProvider {
        /// <summary>Retrieves the list of code completion items for a "Database Member List".</summary>
        /// <param name="containers">A list of SchemaContainers that defines the scope of objects for the member list.</param>
        /// <param name="options">Flag for SELECT statement should be column list or star.</param>
        /// <param name="resolver">The <see cref="IContainerResolver" /> to use to determine what views and functions have had their signatures retrieved</param>
        /// <param name="forceNonQualified">Indicates whether to force <see cref="IntelliPromptMemberListItems" /> to be non-qualified.</param>
        /// <returns>An <see cref="IEnumerable" /> of <see cref="ISqlCompletionItem" /> objects.</returns>
        public static IEnumerable<ISqlCompletionItem> GetList(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options,
            IContainerResolver resolver, bool forceNonQualified) {
            // Both insert options are read once here, before any item is produced, so every item
            // in this list gets the same column-list and identity handling. The views loop further
            // down reads InsertIntoExpandColumnLists from options directly rather than using this
            // local.
            bool keepIdentity = options.InsertIntoKeepIdentity;
            bool expandColumnList = options.InsertIntoExpandColumnLists;
            // Iteration is lazy: nothing is looked up until the caller enumerates, and
            // re-enumerating repeats every cache lookup. Within each container, synonym targets
            // come first, then tables, then views. An object reachable both through a synonym and
            // directly is yielded twice.
            foreach(var container in containers) {
                // With synonym resolution off, synonyms contribute nothing at all. They are never
                // offered under their own name here, only as the table or view they resolve to.
                if(options.UseSynonymResolution) {
                    foreach(SysSynonym synonym in container.Synonyms) {
                        var resolvedEntry = synonym.ResolvedEntry;
                        // A synonym whose target could not be resolved is skipped rather than
                        // failing the whole list.
                        if(resolvedEntry != null) {
                            // Any resolved table is offered with no further check. Views below
                            // must also pass IsInsertable, and targets of any other kind are
                            // ignored.
                            if(resolvedEntry is SysTable) {
                                var resolvedTable = (SysTable)resolvedEntry;
                                var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedTable, resolver);
                                // Every lookup in this class can return null. A null result
                                // silently drops that entry, so a table or view without a cache
                                // entry does not appear.
                                if(tableCache != null) {
                                    // The column list comes from the synonym's resolved table, so
                                    // the inserted text lists the target's columns.
                                    if(expandColumnList) {
                                        yield return
                                            _getInsertableMemberListItem(
                                                (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem),
                                                resolvedTable.Columns.ToList(), keepIdentity);
                                    }
                                    else {
                                        yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                                    }
                                }
                            }
                            else if(resolvedEntry is SysView && ((SysView)resolvedEntry).IsInsertable) {
                                // This is the same pattern as the table branch above. Only views
                                // that report IsInsertable can appear as INSERT targets.
                                var resolvedView = (SysView)resolvedEntry;
                                var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedView, resolver);
                                if(viewCache != null) {
                                    if(expandColumnList) {
                                        yield return
                                            _getInsertableMemberListItem(
                                                (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem),
                                                resolvedView.Columns.ToList(), keepIdentity);
                                    }
                                    else {
                                        yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                                    }
                                }
                            }
                        }
                    }
                }
                // All tables are offered unconditionally for INSERT, with no insertability flag
                // checked. Only views are filtered.
                foreach(SysTable oTable in container.Tables) {
                    var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(oTable, resolver);
                    if(tableCache != null) {
                        if(expandColumnList) {
                            // The columns are copied into a list before the call, so that call
                            // works on a snapshot of the table's columns at this point.
                            yield return
                                _getInsertableMemberListItem((forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem),
                                    oTable.Columns.ToList(), keepIdentity);
                        }
                        else {
                            yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                        }
                    }
                }
                foreach(SysView view in container.Views) {
                    // A view that is not insertable is skipped before any cache lookup, so
                    // rejected views cost no lookup.
                    if(view.IsInsertable) {
                        var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(view, resolver);
                        if(viewCache != null) {
                            // This reads the option live rather than using the expandColumnList
                            // local captured at the top. A change to the options while the list is
                            // being enumerated would affect only this loop.
                            if(options.InsertIntoExpandColumnLists) {
                                yield return
                                    _getInsertableMemberListItem((forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem),
                                        view.Columns.ToList(), keepIdentity);
                            }
                            else {
                                yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>Retrieves the list of code completion items for a "Database Select Member List".</summary>
        /// <param name="containers">A list of SchemaContainers that defines the scope of objects for the member list.</param>
        /// <param name="options">Flag for SELECT statement should be column list or star.</param>
        /// <param name="resolver">The <see cref="IContainerResolver" /> to use to determine what views and functions have had their signatures retrieved</param>
        /// <param name="forceNonQualified">Indicates whether to force <see cref="IntelliPromptMemberListItems" /> to be non-qualified.</param>
        /// <returns>An <see cref="IEnumerable" /> of <see cref="ISqlCompletionItem" /> objects.</returns>
        public static IEnumerable<ISqlCompletionItem> GetSelectList(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options,
            IContainerResolver resolver, bool forceNonQualified) {
            // This has the same structure and order as GetList, but without column expansion.
            // Items are always the plain cached member-list items.
            foreach(var container in containers) {
                if(options.UseSynonymResolution) {
                    foreach(SysSynonym synonym in container.Synonyms) {
                        var resolvedEntry = synonym.ResolvedEntry;
                        if(resolvedEntry != null) {
                            // Tables reached through a synonym are always selectable. Only views
                            // are filtered, here by IsSelectable.
                            if(resolvedEntry is SysTable) {
                                // resolvedEntry is passed uncast. The cache lookup accepts the
                                // general entry type, so the cast used in GetList is not needed
                                // here.
                                var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedEntry, resolver);
                                if(tableCache != null) {
                                    yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                                }
                            }
                            else if(resolvedEntry is SysView && ((SysView)resolvedEntry).IsSelectable) {
                                var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedEntry, resolver);
                                if(viewCache != null) {
                                    yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                                }
                            }
                        }
                    }
                }
                // Every table in the container is offered for SELECT.
                foreach(SysTable oTable in container.Tables) {
                    var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(oTable, resolver);
                    if(tableCache != null) {
                        yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                    }
                }
                foreach(SysView view in container.Views) {
                    // Views failing IsSelectable never reach the cache lookup.
                    if(view.IsSelectable) {
                        var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(view, resolver);
                        if(viewCache != null) {
                            yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                        }
                    }
                }
            }
        }

        /// <summary>Retrieves the list of code completion items for a "Database Update Member List".</summary>
        /// <param name="containers">A list of SchemaContainers that defines the scope of objects for the member list.</param>
        /// <param name="options">Flag for SELECT statement should be column list or star.</param>
        /// <param name="resolver">The <see cref="IContainerResolver" /> to use to determine what views and functions have had their signatures retrieved</param>
        /// <param name="forceNonQualified">Indicates whether to force <see cref="IntelliPromptMemberListItems" /> to be non-qualified.</param>
        /// <returns>An <see cref="IEnumerable" /> of <see cref="ISqlCompletionItem" /> objects.</returns>
        public static IEnumerable<ISqlCompletionItem> GetUpdateList(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options,
            IContainerResolver resolver, bool forceNonQualified) {
            // This mirrors GetSelectList, with views filtered by IsUpdatable instead. The options
            // parameter is consulted only for UseSynonymResolution.
            foreach(var container in containers) {
                if(options.UseSynonymResolution) {
                    foreach(SysSynonym synonym in container.Synonyms) {
                        var resolvedEntry = synonym.ResolvedEntry;
                        if(resolvedEntry != null) {
                            // Tables resolved through a synonym are offered for UPDATE with no
                            // updatability check.
                            if(resolvedEntry is SysTable) {
                                var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedEntry, resolver);
                                if(tableCache != null) {
                                    yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                                }
                            }
                            else if(resolvedEntry is SysView && ((SysView)resolvedEntry).IsUpdatable) {
                                var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedEntry, resolver);
                                if(viewCache != null) {
                                    yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                                }
                            }
                        }
                    }
                }
                // Every table is offered as an UPDATE target.
                foreach(SysTable oTable in container.Tables) {
                    var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(oTable, resolver);
                    if(tableCache != null) {
                        yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                    }
                }
                foreach(SysView view in container.Views) {
                    // Only updatable views are offered. The same check applies to synonym targets
                    // above.
                    if(view.IsUpdatable) {
                        var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(view, resolver);
                        if(viewCache != null) {
                            yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                        }
                    }
                }
            }
        }

        /// <summary>Retrieves the list of code completion items for a "Database Delete Member List".</summary>
        /// <param name="containers">A list of SchemaContainers that defines the scope of objects for the member list.</param>
        /// <param name="options">Flag for SELECT statement should be column list or star.</param>
        /// <param name="resolver">The <see cref="IContainerResolver" /> to use to determine what views and functions have had their signatures retrieved</param>
        /// <param name="forceNonQualified">Indicates whether to force <see cref="IntelliPromptMemberListItems" /> to be non-qualified.</param>
        /// <returns>An <see cref="IEnumerable" /> of <see cref="ISqlCompletionItem" /> objects.</returns>
        public static IEnumerable<ISqlCompletionItem> GetDeleteList(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options,
            IContainerResolver resolver, bool forceNonQualified) {
            // This mirrors GetUpdateList, with views filtered by IsDeletable instead.
            foreach(var container in containers) {
                if(options.UseSynonymResolution) {
                    foreach(SysSynonym synonym in container.Synonyms) {
                        var resolvedEntry = synonym.ResolvedEntry;
                        if(resolvedEntry != null) {
                            // Tables resolved through a synonym are offered for DELETE with no
                            // deletability check.
                            if(resolvedEntry is SysTable) {
                                var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedEntry, resolver);
                                if(tableCache != null) {
                                    yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                                }
                            }
                            else if(resolvedEntry is SysView && ((SysView)resolvedEntry).IsDeletable) {
                                var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(resolvedEntry, resolver);
                                if(viewCache != null) {
                                    yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                                }
                            }
                        }
                    }
                }
                // Every table is offered as a DELETE target.
                foreach(SysTable oTable in container.Tables) {
                    var tableCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(oTable, resolver);
                    if(tableCache != null) {
                        yield return (forceNonQualified ? tableCache.NonQualifiedMemberListItem : tableCache.MemberListItem);
                    }
                }
                foreach(SysView view in container.Views) {
                    // Non-deletable views are skipped before the cache lookup.
                    if(view.IsDeletable) {
                        var viewCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(view, resolver);
                        if(viewCache != null) {
                            yield return (forceNonQualified ? viewCache.NonQualifiedMemberListItem : viewCache.MemberListItem);
                        }
                    }
                }
            }
        }

        /// <summary>Retrieves the list of code completion items for a "Database Member List".</summary>
        /// <param name="containers">A list of SchemaContainers that defines the scope of objects for the member list.</param>
        /// <param name="resolver">The <see cref="IContainerResolver" /> to use to determine what views and functions have had their signatures retrieved</param>
        /// <param name="forceNonQualified">Indicates whether to force <see cref="IntelliPromptMemberListItems" /> to be non-qualified.</param>
        /// <returns>An <see cref="IEnumerable" /> of <see cref="ISqlCompletionItem" /> objects.</returns>
        public static IEnumerable<ISqlCompletionItem> GetExecList(IEnumerable<SchemaContainer> containers,
            IContainerResolver resolver, bool forceNonQualified) {
            // Unlike the other lists, this one ignores synonym resolution and covers both
            // database-scoped and schema-scoped objects. Database-scoped entries come first within
            // each container.
            foreach(var container in containers) {
                foreach(SysEntry entry in container.DatabaseScopedObjects) {
                    // Properties, columns, parameters and index objects are excluded from the
                    // database-scoped set. The schema-scoped loop below applies no such exclusion.
                    if((entry is SysAttachableProperty || entry is SysColumn || entry is SysParameter || entry is SysIndexObject))
                        continue;

                    // Entries without a cache entry are dropped, the same as in the other lists.
                    var entryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver);
                    if(entryCache != null) {
                        yield return forceNonQualified ? entryCache.NonQualifiedMemberListItem : entryCache.MemberListItem;
                    }
                }
                // Every schema-scoped object with a cache entry is offered, whatever its type.
                foreach(SysEntry entry in container.SchemaScopedObjects) {
                    var entryCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver);
                    if(entryCache != null) {
                        yield return forceNonQualified ? entryCache.NonQualifiedMemberListItem : entryCache.MemberListItem;
                    }
                }
            }
        }
    }
}
