/*
 * Builds lists of SQL code-completion items from the objects held in a set of schema containers.
 * GetItemsFor is the public entry point: it looks up the provider registered for a list type in
 * Providers and calls it with the containers, options, resolver and qualification flag. Each
 * provider either flattens one collection from every container or merges several collections with
 * Union. It then turns each schema entry into a completion item through IntelliPromptCache,
 * skipping entries that have no cache entry. The forceNonQualified flag picks the non-qualified
 * item over the qualified one for the whole list, and every result is a deferred LINQ query that
 * runs when the caller enumerates it.
 */
#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{

    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Provides entries from a variety of sources")]
    public static partial class DatabaseMemberListItemProvider
    {
        #region CompletionListTypeProviders

        /// <summary>
        /// Convenience overload that passes an identity transform, so each cache item is returned
        /// exactly as IntelliPromptCache holds it. Providers that need no reshaping of items call
        /// this form.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> GetContainerItems<T>(IEnumerable<SchemaContainer> containers
            , Func<SchemaContainer, IEnumerable<T>> selector
            , IContainerResolver resolver
            , bool forceNonQualified) where T : SysEntry
        {
            return GetContainerItems<T>(containers, selector, resolver, forceNonQualified, x => x);
        }

        /// <summary>
        /// Core of the single-collection providers. It applies selector to each container in order
        /// and concatenates the results, so two containers holding three and two entries give five
        /// candidates. Each candidate is mapped to its cache entry through the resolver, and
        /// entries whose cache lookup returns null are dropped. The chosen member-list item is then
        /// passed through transform. Nothing here removes duplicates: an entry present in two
        /// containers is yielded twice.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> GetContainerItems<T>(IEnumerable<SchemaContainer> containers
            , Func<SchemaContainer, IEnumerable<T>> selector
            , IContainerResolver resolver
            , bool forceNonQualified
            , Func<IntelliPromptMemberListItem, IntelliPromptMemberListItem> transform) where T : SysEntry
        {
            // The query is deferred, so the selector, the cache lookups and the transform all run
            // only when the caller enumerates the result. Each new enumeration repeats every
            // lookup.
            return containers
                .SelectMany(selector)
                .Select(x => IntelliPromptCache.GetIntelliPromptCacheForEntry(x, resolver))
                .Where(x => x != null)
                .Select(cacheEntry => transform.Invoke(
                    forceNonQualified
                        ? cacheEntry.NonQualifiedMemberListItem
                        : cacheEntry.MemberListItem));
        }

        /// <summary>
        /// Dispatches on listType to the provider registered in Providers. The containers list is
        /// handed on as an IEnumerable, and because the providers build deferred queries, changes
        /// made to that list before the result is enumerated are seen by the enumeration.
        /// </summary>
        public static IEnumerable<ISqlCompletionItem> GetItemsFor
            (CodeCompletionListType listType, IList<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            Func<IEnumerable<SchemaContainer>, CodeCompletionOptions, IContainerResolver, bool, IEnumerable<ISqlCompletionItem>> provider;
            // TryGetValue keeps an unregistered list type from throwing a KeyNotFoundException;
            // provider is only used when the lookup succeeds.
            if (Providers.TryGetValue(listType, out provider))
            {
                return provider(containers, options, resolver, forceNonQualified);
            }
            // A list type with no registered provider yields an empty completion list rather than
            // null, so callers can enumerate the result without a null check.
            return Enumerable.Empty<ISqlCompletionItem>();
        }

        /// <summary>
        /// Hands all four arguments, including options, unchanged to GetAssemblyClassMethodItems,
        /// which does the actual work.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> StaticAssemblyMethods(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            // Only the static methods of the assembly classes are kept; instance methods are
            // excluded.
            return GetAssemblyClassMethodItems(containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// Shared tail for the Union-based providers. The caller has already flattened and merged
        /// the entries, so only the cache lookup, the null filter and the qualified or
        /// non-qualified choice remain. Unlike GetContainerItems it applies no transform.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> GetItems<T>(IEnumerable<T> items
            , IContainerResolver resolver, bool forceNonQualified) where T : SysEntry
        {
            // Deferred like GetContainerItems. For three input entries where one has no cache
            // entry, two items come out, in the input order.
            return items
                .Select(item => IntelliPromptCache.GetIntelliPromptCacheForEntry(item, resolver))
                .Where(ic => ic != null)
                .Select(ic => (forceNonQualified) ? ic.NonQualifiedMemberListItem : ic.MemberListItem);
        }

        /// <summary>
        /// Classes come from the comparable assemblies of the first container.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> AssemblyClasses(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetAssemblyClassItems(containers, options, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AllProcedures(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            // Every kind of procedure: assembly, T-SQL, replication filter, user system and system
            // procedures, and those reached through synonyms.
            return StoredProcedures(containers, options, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AllTableFunctions(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            // Assembly, inline and multi-statement table-valued functions, and those reached
            // through synonyms.
            return UserDefinedFunctions(containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// Passes its own list type to Selectables, so it and SelectablesWithNolock can be
        /// registered as separate providers sharing one body.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> SelectablesWithoutNolock(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return Selectables(CodeCompletionListType.SelectablesWithoutNolock, containers, options, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> SelectablesWithNolock(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return Selectables(CodeCompletionListType.SelectablesWithNolock, containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// Builds the list by calling GetSelectList with the containers, options, resolver and flag
        /// it received.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Selectables(CodeCompletionListType listType
            , IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetSelectList(containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// Passes its own list type to StatementStartSelectables, in the same way as the
        /// Selectables pair above.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> StatementStartSelectablesWithNolock(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return StatementStartSelectables(CodeCompletionListType.StatementStartSelectablesWithNolock, containers, options, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> StatementStartSelectablesWithoutNolock(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return StatementStartSelectables(CodeCompletionListType.StatementStartSelectablesWithoutNolock, containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// Builds the list by calling GetSelectList, the same helper Selectables uses, with the
        /// arguments it received.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> StatementStartSelectables(CodeCompletionListType listType
            , IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetSelectList(containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// The list comes from GetList, called with the same four arguments.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Insertables(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetList(containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// The list comes from GetUpdateList, called with the same four arguments.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Updateables(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetUpdateList(containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// The list comes from GetDeleteList, called with the same four arguments.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Deleteables(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetDeleteList(containers, options, resolver, forceNonQualified);
        }

        /// <summary>
        /// Merges thirteen kinds of object into one list: aggregate, assembly and T-SQL functions,
        /// procedures, assembly types, synonyms, tables, table types, table-valued functions, types
        /// and views. Union removes duplicates using the default equality of SysEntry, and yields
        /// elements in first-seen order. All aggregate functions from every container therefore
        /// come first, then assembly stored procedures, and so on.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> AllObjects(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            // OfType<SysEntry> gives the chain an IEnumerable<SysEntry> start, so the later
            // collections of more specific entry types can be merged through covariance. It also
            // drops null elements from the first sequence. The later sequences are not filtered
            // this way.
            return GetItems(
                containers.SelectMany(x => x.AggregateFunctions).OfType<SysEntry>()
                    .Union(containers.SelectMany(x => x.AssemblyStoredProcedures))
                    .Union(containers.SelectMany(x => x.AssemblyTableFunctions))
                    .Union(containers.SelectMany(x => x.AssemblyUserDefinedTypes))
                    .Union(containers.SelectMany(x => x.AssemblyScalarFunctions))
                    .Union(containers.SelectMany(x => x.Synonyms))
                    .Union(containers.SelectMany(x => x.StoredProcedures))
                    .Union(containers.SelectMany(x => x.Tables))
                    .Union(containers.SelectMany(x => x.TableTypes()))
                    .Union(containers.SelectMany(x => x.TableValuedFunctions()))
                    .Union(containers.SelectMany(x => x.ScalarFunctions))
                    .Union(containers.SelectMany(x => x.Types))
                    .Union(containers.SelectMany(x => x.Views)), resolver, forceNonQualified);
        }

        /// <summary>
        /// Merges five sources: synonyms, tables, table types, table-valued functions and views. As
        /// in AllObjects, Union keeps the first occurrence of each entry, so an entry yielded by
        /// more than one source appears once.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> ObjectIDs(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetItems(
                containers.SelectMany(x => x.Synonyms).OfType<SysEntry>()
                    .Union(containers.SelectMany(x => x.Tables))
                    .Union(containers.SelectMany(x => x.TableTypes()))
                    .Union(containers.SelectMany(x => x.TableValuedFunctions()))
                    .Union(containers.SelectMany(x => x.Views)), resolver, forceNonQualified);
        }

        /// <summary>
        /// Merges the five ObjectIDs sources first, then procedures, functions, assembly objects
        /// and types. That makes twelve distinct sources; it has every AllObjects source except
        /// aggregate functions. Synonyms and TableValuedFunctions() are each read twice. Because
        /// Union drops entries already yielded, the second reads add no items but still enumerate
        /// those collections again.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> DefinableObjectIDs(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            // Because of the Union ordering, the five ObjectIDs sources appear at the front of the
            // list. Procedures, functions and types follow.
            return GetItems(
                containers.SelectMany(x => x.Synonyms).OfType<SysEntry>()
                    .Union(containers.SelectMany(x => x.Tables))
                    .Union(containers.SelectMany(x => x.TableTypes()))
                    .Union(containers.SelectMany(x => x.TableValuedFunctions()))
                    .Union(containers.SelectMany(x => x.Views))
                    .Union(containers.SelectMany(x => x.AssemblyStoredProcedures))
                    .Union(containers.SelectMany(x => x.AssemblyTableFunctions))
                    .Union(containers.SelectMany(x => x.AssemblyUserDefinedTypes))
                    .Union(containers.SelectMany(x => x.AssemblyScalarFunctions))
                    .Union(containers.SelectMany(x => x.Synonyms))
                    .Union(containers.SelectMany(x => x.StoredProcedures))
                    .Union(containers.SelectMany(x => x.TableValuedFunctions()))
                    .Union(containers.SelectMany(x => x.ScalarFunctions))
                    .Union(containers.SelectMany(x => x.Types)), resolver, forceNonQualified);
        }

        /// <summary>
        /// From here on, each provider passes one container collection as the selector to
        /// GetContainerItems. The result is that collection taken from every container in order,
        /// with entries that have no cache entry removed and no de-duplication. The options
        /// argument is accepted only so every method fits the common provider signature.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> AggregateFunctions(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AggregateFunctions, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> ApplicationRoles(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ApplicationRoles, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> Assemblies(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Assemblies, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AssemblyDdlTriggers(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AssemblyDdlTriggers, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AssemblyDmlTriggers(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AssemblyDmlTriggers, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AssemblyScalarFunctions(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AssemblyScalarFunctions, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AssemblyStoredProcedures(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AssemblyStoredProcedures, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AssemblyTableFunctions(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AssemblyTableFunctions, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AssemblyUserDefinedTypes(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AssemblyUserDefinedTypes, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> AsymmetricKeys(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.AsymmetricKeys, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> Certificates(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Certificates, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> Collations(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Collations, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> DatabasePrincipals(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.DatabasePrincipals, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> DatabaseRoles(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.DatabaseRoles, resolver, forceNonQualified);
        }

        /// <summary>
        /// Each container contributes its own Databases collection. If the same database entry is
        /// reachable from two containers, it is listed twice, because GetContainerItems does no
        /// Union.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Databases(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Databases, resolver, forceNonQualified);
        }

        /// <summary>
        /// Users, roles and principals come from three separate container collections. Each list
        /// holds only its own collection; none is merged with another.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> DatabaseUsers(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.DatabaseUsers, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> DataSpaces(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.DataSpaces, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> DdlTriggers(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.DdlTriggers, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> DmlTriggers(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.DmlTriggers, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> ExtendedProperties(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ExtendedProperties, resolver, forceNonQualified);
        }

        private static IEnumerable<ISqlCompletionItem> FileGroups(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.FileGroups, resolver, forceNonQualified);
        }

        /// <summary>
        /// Full-text catalogs follow the same single-collection pattern. The empty-on-null rule
        /// applies: catalogs without a cache entry are left out of the list.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> FullTextCatalogs(IEnumerable<SchemaContainer> containers
            , CodeCompletionOptions options
            , IContainerResolver resolver
            , bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.FullTextCatalogs, resolver, forceNonQualified);
        }

        #endregion
    }
}
