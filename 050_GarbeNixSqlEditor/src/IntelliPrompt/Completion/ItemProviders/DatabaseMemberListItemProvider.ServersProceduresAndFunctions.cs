namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using Garvibex.SchemaEngine;
    using Garvibex.SchemaEngine.Container;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Interfaces;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using GarbeNix.Common.Sql;
    using GarbeNix.SqlEditor.Helper;

    /// <summary>
    /// Provides database member list entries from various sources
    /// </summary>
    [SuppressMessage(
    "Microsoft.Maintainability",
    "CA1506:AvoidExcessiveClassCoupling",
    Justification = "Provides entries from a variety of sources")]
    public static partial class DatabaseMemberListItemProvider
    {
        /// <summary>
        /// Gets linked server from container item.
        /// </summary>
        /// <param name="containers">The containers.</param>
        /// <param name="options">The options.</param>
        /// <param name="resolver">The resolver.</param>
        /// <param name="forceNonQualified">if set to <c>true</c> [force non qualified].</param>
        /// <returns>A list of CodeCompletionItems.</returns>
        public static IEnumerable<ISqlCompletionItem> LinkedServers(
            IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options,
            IContainerResolver resolver,
            bool forceNonQualified)
        {
            // Only the first container is used for linked servers and the primary server, because
            // they belong to the server rather than to each database. The rest are skipped, so a
            // caller passing several databases on one server gets each linked server once.
            var c = containers.FirstOrDefault();

            // An empty container sequence yields nothing, not even the primary server entry.
            if (c == null)
            {
                yield break;
            }

            foreach (var item in GetItems(c.LinkedServers, resolver, forceNonQualified))
            {
                yield return item;
            }

            // The primary server entry always comes after the linked servers. It is built here
            // instead of through GetItems, so it does not come from the shared IntelliPrompt
            // cache.
            const DatabaseObjectSubClass Type = DatabaseObjectSubClass.LinkedServer;
            var image = SqlImageHelper.GetImageIndex(Type);
            var name = c.ServerName;
            // The title is markup: an image tag, a heading, then seven non-breaking spaces that
            // set the server name apart from the heading in the popup.
            var title = IntelliPromptCache.Image(image) + " " + IntelliPromptCache.Heading("Primary Server") + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + name;

            // Only the insertion text is delimited, so the list shows the raw server name while
            // the editor inserts a valid identifier, bracketed only where the options ask for it.
            var k = new IntelliPromptMemberListItem(name, image, title, name.DelimitSqlIdentifier(options.OnlyDelimitWhenNecessary), string.Empty);
            yield return k;
        }

        /// <summary>
        /// Gets the stored procedures from container.
        /// </summary>
        /// <param name="containers">The containers.</param>
        /// <param name="options">The options.</param>
        /// <param name="resolver">The resolver.</param>
        /// <param name="forceNonQualified">if set to <c>true</c> [force non qualified].</param>
        /// <returns>A list of CodeCompletionItems.</returns>
        public static IEnumerable<ISqlCompletionItem> StoredProcedures(
            IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options,
            IContainerResolver resolver,
            bool forceNonQualified)
        {
            // iterate all properties for each container
            foreach (var c in containers)
            {
                // Synonym targets come before the container's own procedures. A procedure reached
                // both through a synonym and directly shows up twice, once from each path.
                if (options.UseSynonymResolution)
                {
                    foreach (var syn in c.Synonyms)
                    {
                        // A synonym that does not resolve has a null entry and is skipped, not
                        // reported.
                        var entry = syn.ResolvedEntry;

                        // check that the entry is a stored procedure
                        if (entry == null ||
                            !(entry is SysAssemblyStoredProcedure ||
                            entry is SysReplicationFilterProcedure ||
                            entry is SysStoredProcedure))
                        {
                            continue;
                        }

                        // The cache may yield null for an entry it cannot build. That synonym is
                        // dropped instead of stopping the enumeration.
                        var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver);

                        if (cache == null)
                        {
                            continue;
                        }

                        // forceNonQualified picks the bare-name item over the schema-qualified
                        // one. The same choice is passed down to GetItems for the container's own
                        // objects.
                        yield return forceNonQualified ?
                            cache.NonQualifiedMemberListItem :
                            cache.MemberListItem;
                    }
                }

                // for each container create the assembly stored procedure list
                foreach (var item in GetItems(c.AssemblyStoredProcedures, resolver, forceNonQualified))
                {
                    yield return item;
                }

                // for each container create the stored procedure list
                foreach (var item in GetItems(c.StoredProcedures, resolver, forceNonQualified))
                {
                    yield return item;
                }

                // for each container create the  replication filter procedures list
                foreach (var item in GetItems(c.ReplicationFilterProcedures, resolver, forceNonQualified))
                {
                    yield return item;
                }

                // for each container create the user system stored procedures list
                foreach (var item in GetItems(c.UserSystemStoredProcedures, resolver, forceNonQualified))
                {
                    yield return item;
                }

                // for each container create the system stored procedures list
                foreach (var item in GetItems(c.SystemStoredProcedures, resolver, forceNonQualified))
                {
                    yield return item;
                }
            }
        }

        /// <summary>
        /// Gets user defined functions from container.
        /// </summary>
        /// <param name="containers">The containers.</param>
        /// <param name="options">The options.</param>
        /// <param name="resolver">The resolver.</param>
        /// <param name="forceNonQualified">if set to <c>true</c> [force non qualified].</param>
        /// <returns>A list of CodeCompletionItems.</returns>
        public static IEnumerable<ISqlCompletionItem> UserDefinedFunctions(
            IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options,
            IContainerResolver resolver,
            bool forceNonQualified)
        {
            // iterate all properties for each container
            foreach (var c in containers)
            {
                // This has the same ordering and duplicate behaviour as StoredProcedures. Only
                // table-valued function subclasses pass the filter, so a synonym to a scalar
                // function is left out.
                if (options.UseSynonymResolution)
                {
                    foreach (var syn in c.Synonyms)
                    {
                        // The filter checks ObjectSubClass here, while the stored-procedure filter
                        // checks the concrete type, so the two filters follow different rules.
                        var entry = syn.ResolvedEntry;

                        // check that the entry is a user defined function
                        if (entry == null ||
                            !(entry.ObjectSubClass == DatabaseObjectSubClass.AssemblyTableFunction ||
                            entry.ObjectSubClass == DatabaseObjectSubClass.InlineTableFunction ||
                            entry.ObjectSubClass == DatabaseObjectSubClass.TableFunction))
                        {
                            continue;
                        }

                        var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver);

                        if (cache == null)
                        {
                            continue;
                        }

                        yield return forceNonQualified ?
                            cache.NonQualifiedMemberListItem :
                            cache.MemberListItem;
                    }
                }

                // for each container create the assembly table function list
                foreach (var item in GetItems(c.AssemblyTableFunctions, resolver, forceNonQualified))
                {
                    yield return item;
                }

                // for each container create the inline table function list
                foreach (var item in GetItems(c.InlineTableFunctions, resolver, forceNonQualified))
                {
                    yield return item;
                }

                // for each container create the table function list
                foreach (var item in GetItems(c.TableFunctions, resolver, forceNonQualified))
                {
                    yield return item;
                }
            }
        }

        /// <summary>
        /// Gets user defined functions from container.
        /// </summary>
        /// <param name="containers">The containers.</param>
        /// <param name="options">The options.</param>
        /// <param name="resolver">The resolver.</param>
        /// <param name="listType">Type of the list.</param>
        /// <param name="forceNonQualified">if set to <c>true</c> [force non qualified].</param>
        /// <returns>A list of CodeCompletionItems.</returns>
        public static IEnumerable<ISqlCompletionItem> TableAndViewColumnNamesAndFunctionParameters(
            IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options,
            IContainerResolver resolver,
            CodeCompletionListType listType,
            bool forceNonQualified)
        {
            // iterate all properties for each container
            foreach (var c in containers)
            {
                // handle explicit selection first
                if (!options.UseSynonymResolution)
                {
                    // When synonyms are off, the columns of tables, external tables, views and
                    // table-valued functions are listed through GetItems. The listType argument
                    // decides the form of each column item.
                    foreach (var item in GetItems(c.Tables, resolver, forceNonQualified, listType))
                    {
                        yield return item;
                    }

                    // External tables are listed only on this path. The synonym path below accepts
                    // only SysTable and SysView targets.
                    foreach (var item in GetItems(c.ExternalTables, resolver, forceNonQualified, listType))
                    {
                        yield return item;
                    }

                    foreach (var item in GetItems(c.Views, resolver, forceNonQualified, listType))
                    {
                        yield return item;
                    }

                    // Functions are included here because their columns or parameters can be
                    // referenced like those of a table.
                    foreach (var item in GetItems(c.AssemblyTableFunctions, resolver, forceNonQualified, listType))
                    {
                        yield return item;
                    }

                    foreach (var item in GetItems(c.InlineTableFunctions, resolver, forceNonQualified, listType))
                    {
                        yield return item;
                    }

                    foreach (var item in GetItems(c.TableFunctions, resolver, forceNonQualified, listType))
                    {
                        yield return item;
                    }

                    // no need to continue on
                    continue;
                }

                ////
                //// synonym resolution below
                ////

                // handle synonym selection
                foreach (var syn in c.Synonyms)
                {
                    // On the synonym path the container's own tables and views are never listed,
                    // only objects reached through its synonyms.
                    var entry = syn.ResolvedEntry;

                    if (entry == null)
                    {
                        continue;
                    }

                    // check that the entry is a table or view
                    var cache = entry is SysTable ?
                        IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver) as IntelliPromptMemberListTableItem :
                        entry is SysView ?
                            IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver) as IntelliPromptMemberListViewItem :
                            null;

                    // A table or view whose columns are not loaded has null ChildItems and
                    // contributes nothing.
                    if (cache == null || cache.ChildItems == null)
                    {
                        continue;
                    }

                    ////
                    //// child item list (columns) generation
                    ////

                    switch (listType)
                    {
                        // The plain column name is offered.
                        case CodeCompletionListType.NameOnly:
                            foreach (var obj in cache.ChildItems)
                            {
                                yield return forceNonQualified ?
                                    obj.NonQualifiedMemberListItem :
                                    obj.MemberListItem;
                            }

                            break;
                        // The column item used here fits after an alias and a dot.
                        case CodeCompletionListType.AliasDotName:
                            foreach (var obj in cache.ChildItems)
                            {
                                yield return forceNonQualified ?
                                    obj.NonQualifiedDotMemberListItem :
                                    obj.DotMemberListItem;
                            }

                            break;
                        // The column item used here fits the alias-equals form.
                        case CodeCompletionListType.AliasEqualsName:
                            foreach (var obj in cache.ChildItems)
                            {
                                yield return forceNonQualified ?
                                    obj.NonQualifiedEqualsMemberListItem :
                                    obj.EqualsMemberListItem;
                            }

                            break;
                        // Any other list type yields no columns for this synonym.
                        default:
                            break;
                    }
                }
            }
        }
    }
}
