using System.Collections.Generic;
using System.Linq;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    public static partial class DatabaseMemberListItemProvider
    {
        /// <summary>
        /// The column items of tabular entries in the form the list type asks for: plain
        /// (NameOnly), after "alias." (AliasDotName) or "column = " (AliasEqualsName).
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> GetItems<T>(IEnumerable<T> items
            , IContainerResolver resolver, bool forceNonQualified, CodeCompletionListType listType) where T : SysEntry
        {
            foreach (var item in items)
            {
                var cache = IntelliPromptCache.GetIntelliPromptCacheForEntry(item, resolver) as IntelliPromptMemberListTableItem;
                if (cache == null || cache.ChildItems == null)
                    continue;

                foreach (var column in cache.ChildItems)
                {
                    switch (listType)
                    {
                        case CodeCompletionListType.NameOnly:
                            yield return forceNonQualified ? column.NonQualifiedMemberListItem : column.MemberListItem;
                            break;
                        case CodeCompletionListType.AliasDotName:
                            yield return forceNonQualified ? column.NonQualifiedDotMemberListItem : column.DotMemberListItem;
                            break;
                        case CodeCompletionListType.AliasEqualsName:
                            yield return forceNonQualified ? column.NonQualifiedEqualsMemberListItem : column.EqualsMemberListItem;
                            break;
                    }
                }
            }
        }

        /// <summary>The user-defined table types of a container.</summary>
        private static IEnumerable<SysType> TableTypes(this SchemaContainer container)
        {
            return container.UserDefinedTypes.Where(t => t.IsTableType);
        }

        /// <summary>The table-valued functions of a container: assembly, inline and multi-statement.</summary>
        private static IEnumerable<SysEntry> TableValuedFunctions(this SchemaContainer container)
        {
            return container.AssemblyTableFunctions.Cast<SysEntry>()
                .Concat(container.InlineTableFunctions)
                .Concat(container.TableFunctions);
        }
    }
}
