/*
 * Turns cached schema completion entries into the items shown in the SQL completion list,
 * rewriting their inserted text where needed. GetItems and GetItemsForStatementStart walk each
 * schema container in a fixed order: resolved synonyms (when enabled), tables, external tables,
 * views, then the three table-valued function kinds. For each object they look up its
 * IntelliPromptCache and take either the qualified or the non-qualified member list item.
 * Depending on the list type, table and view items are rebuilt to carry a WITH (NOLOCK) hint, and
 * statement-start items are rebuilt into SELECT @Variable text. Every path ends in _promote, which
 * swaps the icon when the entry's flag is set. Both enumerators are iterators, so cache lookups
 * and image registration run only as the caller enumerates.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using ActiproSoftware.Text;

using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

using Garvibex.SchemaEngine.Interfaces;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability",
        "CA1506:AvoidExcessiveClassCoupling",
        Justification = "Provides entries from a variety of sources")]
    public static partial class DatabaseMemberListItemProvider
    {

        /// <summary>
        /// Gives the item the promoted icon only when userEntity is true. The "UserTable" image is
        /// first registered under the key "Promoted_UserTable", and then that key is written into
        /// ImageKey. The item passed in is changed and returned as the same reference, so callers
        /// can cast the result back to TextCompletionItem. With userEntity false the item comes
        /// back untouched.
        /// </summary>
        private static ISqlCompletionItem _promote(ISqlCompletionItem item, Boolean userEntity)
        {
            if (userEntity)
            {
                IntelliPromptImageList.AddImage("UserTable", "Promoted_UserTable");
                item.ImageKey = "Promoted_UserTable";
            }
            return item;
        }

        /// <summary>
        /// Builds a new TextCompletionItem instead of changing the passed item, keeping its title.
        /// When nolockBeforeCursor is true, "WITH (NOLOCK)" goes in front of the inserted text and
        /// "(Nolock Before Cursor)" in front of the description. Otherwise the hint follows the
        /// text and "(Nolock Hint)" follows the description. The pieces are joined exactly as
        /// written, with no separator added.
        /// </summary>
        private static ISqlCompletionItem _promoteItemToNOLOCK(ISqlCompletionItem item, bool nolockBeforeCursor, bool userEntity)
        {
            var returnItem = nolockBeforeCursor 
                ? new TextCompletionItem(item.Title, "WITH (NOLOCK)" + item.FormatInto, "(Nolock Before Cursor)" + item.Description) 
                : new TextCompletionItem(item.Title, item.FormatInto + "WITH (NOLOCK)", item.Description + "(Nolock Hint)");

            // The cast holds because _promote returns the same instance it was given.
            returnItem = (TextCompletionItem) _promote(returnItem, userEntity);

            return returnItem;
        }

        private static ISqlCompletionItem _promoteItemToStatementStart(ISqlCompletionItem item, bool userEntity)
        {
            var cursorIndex = item.FormatInto.IndexOf(" CURSOR FOR");
            // Remove and Substring split the text at the match and rejoin it in the original order
            // after the prefix, with no comma rewriting. The description is copied across.
            if (cursorIndex >= 0)
            {
                var returnItem = new TextCompletionItem(String.Format("{0} INTO @Variable{0}{1}", item.Title, item.FormatInto), 
                    String.Format("SELECT @Variable{0}{1}", item.FormatInto.Remove(cursorIndex), item.FormatInto.Substring(cursorIndex)));
                returnItem.Description = item.Description;

                returnItem = (TextCompletionItem)_promote(returnItem, userEntity);

                return returnItem;
            }

            // The format inserts FormatInto twice, and then every comma in the whole string
            // becomes ", @Variable". Example: FormatInto "a,b" gives "SELECT @Variablea,ba,b" and
            // then "SELECT @Variablea, @Variableb, @Variablea, @Variableb".
            var returnItemOther = new TextCompletionItem(String.Format("{0} INTO @Variable{0}{1}", item.Title, item.FormatInto), 
                String.Format("SELECT @Variable{0}{1}", item.FormatInto, item.FormatInto).Replace(",", ", @Variable"));

            returnItemOther = (TextCompletionItem)_promote(returnItemOther, userEntity);

            return returnItemOther;
        }

        /// <summary>
        /// Same shape as _promoteItemToStatementStart, with " WITH (NOLOCK)" (leading space
        /// included) spliced into the inserted text.
        /// </summary>
        private static ISqlCompletionItem _promoteItemToNOLOCKForStatementStart(ISqlCompletionItem item, bool userEntity)
        {
            var cursorIndex = item.FormatInto.IndexOf(" CURSOR FOR");
            if (cursorIndex >= 0)
            {
                // Example: for FormatInto "x CURSOR FOR y", cursorIndex is 1, so the text becomes
                // "SELECT @Variablex WITH (NOLOCK) CURSOR FOR y". The hint lands just before the
                // cursor clause.
                var returnItem = new TextCompletionItem(String.Format("{0} INTO @Variable{0}{1}", item.Title, item.FormatInto), 
                    String.Format("SELECT @Variable{0}{1}{2}", item.FormatInto.Remove(cursorIndex), " WITH (NOLOCK)", item.FormatInto.Substring(cursorIndex)));

                returnItem.Description = item.Description;

                returnItem = (TextCompletionItem)_promote(returnItem, userEntity);

                return returnItem;
            }

            // The hint sits between the two copies of FormatInto and contains no comma, so Replace
            // changes only commas that come from the text. Example: "a" gives "SELECT @Variablea
            // WITH (NOLOCK)a".
            var returnItemOther = new TextCompletionItem(String.Format("{0} INTO @Variable{0}{1}", item.Title, item.FormatInto), 
                String.Format("SELECT @Variable{0}{1}{2}",item.FormatInto, " WITH (NOLOCK)", item.FormatInto).Replace(",", ", @Variable"));

            returnItemOther = (TextCompletionItem)_promote(returnItemOther, userEntity);

            return returnItemOther;
        }

        /// <summary>
        /// Yields one item per listed schema object, container by container, in the order of the
        /// loops below. forceNonQualified picks NonQualifiedMemberListItem over MemberListItem
        /// throughout. Objects without a cache entry are skipped silently. An empty container list
        /// yields nothing.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> GetItems(IEnumerable<SchemaContainer> containers, CodeCompletionListType listType, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified = false)
        {
            foreach(var container in containers)
            {
                // Synonyms are listed only when this option is on. Each one is built from the
                // cache of the entry it resolves to, not from the synonym itself.
                if (options.UseSynonymResolution)
                {
                    foreach (var synonym in container.Synonyms)
                    {
                        var entry = synonym.ResolvedEntry;
                        // Unresolved synonyms, and synonyms resolving to anything other than a
                        // table, view or one of the three table-valued function types, are
                        // dropped.
                        if (entry == null || 
                            !(entry is SysTable || entry is SysView || entry is SysAssemblyTableFunction || entry is SysInlineTableFunction || entry is SysTableFunction))
                            continue;

                        var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver);

                        if (cache == null)
                            continue;

                        // A synonym gets the NOLOCK form for every list type except
                        // SelectablesWithoutNolock, unless it points at a function. Synonyms are
                        // passed userEntity false, so they never get the promoted icon.
                        if (listType == CodeCompletionListType.SelectablesWithoutNolock || 
                            entry is SysAssemblyTableFunction || entry is SysInlineTableFunction || entry is SysTableFunction)
                            yield return _promote(forceNonQualified ? 
                                cache.NonQualifiedMemberListItem : cache.MemberListItem, false);
                        else
                            yield return _promoteItemToNOLOCK(forceNonQualified ? 
                                cache.NonQualifiedMemberListItem : cache.MemberListItem, options.NolockBeforeCursor, false);
                    }
                }
                // Tables follow the same list-type rule, and IsUserTable decides the icon.
                foreach (var table in container.Tables)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(table, resolver);

                    if (cache == null)
                        continue;

                    if (listType == CodeCompletionListType.SelectablesWithoutNolock)
                        yield return _promote(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, table.IsUserTable);
                    else
                        yield return _promoteItemToNOLOCK(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, options.NolockBeforeCursor, 
                            table.IsUserTable);
                }
                // External tables are always passed userEntity true, so every one gets the
                // promoted icon.
                foreach (var table in container.ExternalTables)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(table, resolver);

                    if (cache == null)
                        continue;

                    if (listType == CodeCompletionListType.SelectablesWithoutNolock)
                        yield return _promote(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, true);
                    else
                        yield return _promoteItemToNOLOCK(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, options.NolockBeforeCursor, true);
                }
                // Views follow the table rule, and IsUserView decides the icon.
                foreach (var view in container.Views)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(view, resolver);

                    if (cache == null)
                        continue;

                    if (listType == CodeCompletionListType.SelectablesWithoutNolock)
                        yield return _promote(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, view.IsUserView);
                    else
                        yield return _promoteItemToNOLOCK(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, options.NolockBeforeCursor, 
                            view.IsUserView);
                }
                // All three table-valued function kinds skip the NOLOCK form whatever the list
                // type, and IsComparable decides the icon.
                foreach (var func in container.AssemblyTableFunctions)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(func, resolver);

                    if (cache == null)
                        continue;

                    yield return _promote(forceNonQualified ?
                        cache.NonQualifiedMemberListItem : cache.MemberListItem, func.IsComparable);                             
                }

                foreach (var inlineFunction in container.InlineTableFunctions)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(inlineFunction, resolver);

                    if (cache == null)
                        continue;

                    yield return _promote(forceNonQualified ? 
                        cache.NonQualifiedMemberListItem : cache.MemberListItem, inlineFunction.IsComparable);                             
                }

                foreach (var function in container.TableFunctions)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(function, resolver);

                    if (cache == null)
                        continue;

                    yield return _promote(forceNonQualified ? 
                        cache.NonQualifiedMemberListItem : cache.MemberListItem, function.IsComparable);                             
                }
            }
        }

        /// <summary>
        /// Mirrors GetItems loop for loop, but every item is rebuilt into statement-start text. The
        /// hint choice is keyed to StatementStartSelectablesWithoutNolock, and
        /// options.NolockBeforeCursor is not read here.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> GetItemsForStatementStart(IEnumerable<SchemaContainer> containers, CodeCompletionListType listType, CodeCompletionOptions options, 
            IContainerResolver resolver, bool forceNonQualified = false)
        {
            foreach (var container in containers)
            {
                // Synonym filtering matches GetItems: only resolved tables, views and table-valued
                // functions pass, and their target's cache supplies the item.
                if (options.UseSynonymResolution)
                {
                    foreach (var synonym in container.Synonyms)
                    {
                        var entry = synonym.ResolvedEntry;
                        if (entry == null || 
                            !(entry is SysTable || entry is SysView || entry is SysAssemblyTableFunction || entry is SysInlineTableFunction || entry is SysTableFunction))
                            continue;

                        var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(entry, resolver);

                        if (cache == null)
                            continue;

                        // Function targets and the without-nolock list type get the plain SELECT
                        // form. Other targets get the NOLOCK form. userEntity is always false for
                        // synonyms.
                        if (listType == CodeCompletionListType.StatementStartSelectablesWithoutNolock ||
                            entry is SysAssemblyTableFunction || entry is SysInlineTableFunction || entry is SysTableFunction)
                            yield return _promoteItemToStatementStart(forceNonQualified ? 
                                cache.NonQualifiedMemberListItem : cache.MemberListItem, false);
                        else
                            yield return _promoteItemToNOLOCKForStatementStart(forceNonQualified ? 
                                cache.NonQualifiedMemberListItem : cache.MemberListItem, false);
                    }
                }

                foreach (var table in container.Tables)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(table, resolver);

                    if (cache == null)
                        continue;

                    // IsUserTable decides the icon for table items in both forms.
                    if (listType == CodeCompletionListType.StatementStartSelectablesWithoutNolock)
                        yield return _promoteItemToStatementStart(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, table.IsUserTable);
                    else
                        yield return _promoteItemToNOLOCKForStatementStart(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, table.IsUserTable);
                }
                // As in GetItems, external tables are always flagged as user entities.
                foreach(var table in container.ExternalTables)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(table, resolver);

                    if (cache == null)
                        continue;

                    if (listType == CodeCompletionListType.StatementStartSelectablesWithoutNolock)
                        yield return _promoteItemToStatementStart(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, true);
                    else
                        yield return _promoteItemToNOLOCKForStatementStart(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, true);    
                }
                // IsUserView decides the icon for view items in both forms.
                foreach (var view in container.Views)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(view, resolver);

                    if (cache == null)
                        continue;

                    if (listType == CodeCompletionListType.StatementStartSelectablesWithoutNolock)
                        yield return _promoteItemToStatementStart(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, view.IsUserView);
                    else
                        yield return _promoteItemToNOLOCKForStatementStart(forceNonQualified ? 
                            cache.NonQualifiedMemberListItem : cache.MemberListItem, view.IsUserView);           
                }

                // Functions never take the NOLOCK statement-start form, and IsComparable decides
                // the icon.
                foreach (var func in container.AssemblyTableFunctions)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(func, resolver);

                    if (cache == null)
                        continue;

                    yield return _promoteItemToStatementStart(forceNonQualified ? 
                        cache.NonQualifiedMemberListItem : cache.MemberListItem, func.IsComparable);
                }

                foreach (var inlineFunction in container.InlineTableFunctions)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(inlineFunction, resolver);

                    if (cache == null)
                        continue;

                    yield return _promoteItemToStatementStart(forceNonQualified ? 
                        cache.NonQualifiedMemberListItem : cache.MemberListItem, inlineFunction.IsComparable);

                }

                foreach (var function in container.TableFunctions)
                {
                    var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(function, resolver);

                    if (cache == null)
                        continue;

                    yield return _promoteItemToStatementStart(forceNonQualified ? 
                        cache.NonQualifiedMemberListItem : cache.MemberListItem, function.IsComparable);
                }
            }
        }
    }
}
