/*
 * Builds IntelliPrompt completion items whose inserted text quotes schema object names as SQL
 * string literals. Each Quoted method, and Objects, takes only the first schema container and
 * picks one category of schema entries from it, sometimes filtered or merged. It hands that
 * selector, the resolver, the forceNonQualified flag and a transform delegate to
 * GetContainerItems. The underscore helpers are such transforms: each builds a new item from the
 * source's text, image index and description, and rewrites only the auto-complete pre-text.
 * _getInsertableMemberListItem expands a table name into the column-list head of an INSERT
 * statement.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using ActiproSoftware.Text.Languages.SQL.Implementation;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Sql;
using StringExtensions = GarbeNix.Common.Sql.StringExtensions;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    public static partial class DatabaseMemberListItemProvider
    {
        /// <summary>
        /// Take(1) restricts the lookup to the first container, so an empty sequence passes nothing
        /// on to GetContainerItems. Every provider in this file follows this same shape and differs
        /// only in the selector and the transform.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> QuotedDatabases(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Databases, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedTables(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Tables, resolver, forceNonQualified, _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedViews(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Views, resolver, forceNonQualified, _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedFilegroups(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.FileGroups, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedFullTextCatalogs(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.FullTextCatalogs, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedSchemas(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Schemas, resolver, forceNonQualified, _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedObjectNames(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Keeps only entries whose IsComparable is true and drops SysType, SysAssemblyType and
            // SysXmlSchemaCollection entries. Objects, further down, passes the same
            // SchemaScopedObjects unfiltered.
            return GetContainerItems(containers.Take(1),
                x => x.SchemaScopedObjects.Where(se =>
                    se.IsComparable && !(se is SysType) && !(se is SysAssemblyType) && !(se is SysXmlSchemaCollection)),
                resolver, forceNonQualified, _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedCollations(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Collations, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedAssemblyNames(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Assemblies are the one category here that uses _addQuotesAndDelimit, so the name
            // goes through DelimitSqlIdentifier before the quotes are added.
            return GetContainerItems(containers.Take(1), x => x.Assemblies, resolver, forceNonQualified,
                _addQuotesAndDelimit);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedDataTypes(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Types, resolver, forceNonQualified, _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedPlanGuides(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.PlanGuides, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedIndexedViews(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // A view is offered only when its Indexes sequence has at least one element.
            return GetContainerItems(containers.Take(1), x => x.Views.Where(v => v.Indexes.Any()), resolver,
                forceNonQualified, _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedAfterTriggers(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Merges SQL and assembly DML triggers and drops those with IsInsteadOfTrigger set.
            // Cast<SysEntry> gives the first sequence the element type that Concat needs to join
            // the second.
            return GetContainerItems(containers.Take(1), x =>
                x.DmlTriggers.Where(t => !t.IsInsteadOfTrigger)
                    .Cast<SysEntry>()
                    .Concat(x.AssemblyDmlTriggers.Where(t => !t.IsInsteadOfTrigger)), resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedLinkedServers(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.LinkedServers, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedServerPrincipals(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.ServerPrincipals, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedStoredProcedures(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.StoredProcedures, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedUserDefinedFunctions(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Table-valued, inline table-valued and scalar functions are joined into one SysEntry
            // sequence, in that order.
            return GetContainerItems(containers.Take(1),
                x =>
                    x.TableFunctions.Cast<SysEntry>()
                        .Concat(x.InlineTableFunctions)
                        .Concat(x.ScalarFunctions),
                resolver, forceNonQualified, _addQuotes);
        }

        /// <summary>
        /// Unlike QuotedAfterTriggers, this includes instead-of triggers and leaves out assembly
        /// DML triggers.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> QuotedSqlDmlTriggers(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.DmlTriggers, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedSqlDdlTriggers(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.DdlTriggers, resolver, forceNonQualified,
                _addQuotes);
        }

        private static IEnumerable<ISqlCompletionItem> QuotedServiceQueues(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.ServiceQueues, resolver, forceNonQualified,
                _addQuotes);
        }

        /// <summary>
        /// Same selection as QuotedObjectNames, but without its filter, so types and XML schema
        /// collections are included.
        /// </summary>
        private static IEnumerable<ISqlCompletionItem> Objects(IEnumerable<SchemaContainer> containers,
            CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.SchemaScopedObjects, resolver, forceNonQualified,
                _addQuotes);
        }

        /// <summary>
        /// Strips enclosing delimiters from the pre-text with RemoveEnclosingDelimiters. The fifth
        /// argument is empty and the tag is carried over, as in the other transforms.
        /// </summary>
        private static IntelliPromptMemberListItem _removeDelimit(ISqlCompletionItem listItem)
        {
            return new IntelliPromptMemberListItem(listItem.Text, listItem.ImageIndex, listItem.Description,
                StringExtensions.RemoveEnclosingDelimiters(listItem.AutoCompletePreText), string.Empty,
                listItem.Tag, true);
        }

        /// <summary>
        /// Appends "()" to the pre-text, so a name such as GETDATE is inserted as GETDATE().
        /// </summary>
        private static IntelliPromptMemberListItem _addEmptyBracketsAfterwards(ISqlCompletionItem listItem)
        {
            return new IntelliPromptMemberListItem(listItem.Text, listItem.ImageIndex, listItem.Description,
                listItem.AutoCompletePreText + "()", string.Empty, listItem.Tag, true);
        }

        /// <summary>
        /// Wraps the pre-text in single quotes. For example, the pre-text Orders becomes 'Orders'.
        /// Any quote already inside the name is not escaped here.
        /// </summary>
        private static IntelliPromptMemberListItem _addQuotes(ISqlCompletionItem listItem)
        {
            return new IntelliPromptMemberListItem(listItem.Text, listItem.ImageIndex, listItem.Description,
                "'" + listItem.AutoCompletePreText + "'", string.Empty, listItem.Tag, true);
        }

        /// <summary>
        /// Delimits the identifier first and then quotes the result.
        /// </summary>
        private static IntelliPromptMemberListItem _addQuotesAndDelimit(ISqlCompletionItem listItem)
        {
            return new IntelliPromptMemberListItem(listItem.Text, listItem.ImageIndex, listItem.Description,
                "'" + listItem.AutoCompletePreText.DelimitSqlIdentifier() + "'", string.Empty, listItem.Tag, true);
        }

        /// <summary>
        /// Wraps the pre-text in parentheses.
        /// </summary>
        private static IntelliPromptMemberListItem _addBrackets(ISqlCompletionItem listItem)
        {
            return new IntelliPromptMemberListItem(listItem.Text, listItem.ImageIndex, listItem.Description,
                "(" + listItem.AutoCompletePreText + ")", string.Empty, listItem.Tag, true);
        }


        /// <summary>
        /// Sets the flag on the item it is given and returns that same instance, so the caller's
        /// item is changed in place.
        /// </summary>
        private static IntelliPromptMemberListItem _promote(IntelliPromptMemberListItem listItem, bool isHighPriority)
        {
            listItem.IsHighPriority = isHighPriority;
            return listItem;
        }

        /// <summary>
        /// Builds the text for an INSERT target: the source pre-text, followed by either a
        /// parenthesised column list or DEFAULT VALUES, plus a line break. Unlike the other
        /// transforms, the new item's tag is null.
        /// </summary>
        private static IntelliPromptMemberListItem _getInsertableMemberListItem(ISqlCompletionItem sourceItem,
            ICollection<SysColumn> columns, bool keepIdentity)
        {
            // The 64 is only the starting capacity; the builder grows as needed for long column
            // lists.
            var insertQuery = new StringBuilder(64);
            insertQuery.Append(sourceItem.AutoCompletePreText);
            // This predicate must stay identical to the one in the loop. The count guarantees that
            // at least one column is appended, which the trim below relies on.
            if (columns.Count(sc => (keepIdentity || !sc.IsIdentity) && !sc.IsComputed) > 0)
            {
                insertQuery.Append(" (");
                // Columns are appended in the collection's own order.
                foreach (var c in columns)
                {
                    // Identity columns are left out unless keepIdentity is set, and computed
                    // columns are always left out. For example, with Id (identity), Name and Total
                    // (computed) and keepIdentity false, only Name is written.
                    if ((keepIdentity || !c.IsIdentity) && !c.IsComputed)
                    {
                        // Each name passes through DelimitSqlIdentifier, and a separator follows
                        // every name, including the last.
                        insertQuery.Append(c.Name.DelimitSqlIdentifier());
                        insertQuery.Append(", ");
                    }
                }
                // Removes the trailing ", " left by the last column. Without the count check
                // above, this would cut into the table name.
                insertQuery.Length = insertQuery.Length - 2;
                // AppendLine ends the column list with a line break, ready for the VALUES or
                // SELECT part that follows.
                insertQuery.AppendLine(")");
            }
            else
            {
                // Reached when every column is excluded, including when columns is empty, so the
                // statement still stays valid SQL.
                insertQuery.AppendLine(" DEFAULT VALUES");
            }

            // Text, image index and description come from the source item; only the inserted text
            // is the newly built statement head.
            return new IntelliPromptMemberListItem(sourceItem.Text, sourceItem.ImageIndex, sourceItem.Description,
                insertQuery.ToString(), string.Empty, null, true);
        }
    }
}
