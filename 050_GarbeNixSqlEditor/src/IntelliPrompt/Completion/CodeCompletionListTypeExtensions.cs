/*
 * Reports whether a completion list type counts as quotable, first by rejecting large integer
 * values and then by checking a fixed exclusion set.
 */
using System.Collections.Generic;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    internal static class CodeCompletionListTypeExtensions
    {
        public static bool IsQuotable(this CodeCompletionListType listType)
        {
            // Values of 10000 and above can only arrive here by casting an integer, since the
            // enum's declared members sit far below that. They return false before the set lookup.
            if ((int)listType >= 10000)
                return false;

            return !NonQuoteableTypes.Contains(listType);
        }

        /// <summary>
        /// Membership here overrides the type's name. QuotedTables, QuotedViews and other Quoted
        /// entries are listed, so IsQuotable returns false for them. Any type missing from the set,
        /// such as QuotedColumns or BracketedTableColumns, counts as quotable. Adding or removing
        /// an entry here changes the answer for that type alone.
        /// </summary>
        private static readonly HashSet<CodeCompletionListType> NonQuoteableTypes = new HashSet<CodeCompletionListType>(new[]
        {
            CodeCompletionListType.ScalarVariables,
            CodeCompletionListType.InsertableVariables,
            CodeCompletionListType.DataStorageVariables,
            CodeCompletionListType.BracketedXmlColumns,
            CodeCompletionListType.BracketedSpatialColumns,
            CodeCompletionListType.PrimaryXmlIndexes,
            CodeCompletionListType.BracketedDataTypes,
            CodeCompletionListType.QuotedServices,
            CodeCompletionListType.QuotedDatabases,
            CodeCompletionListType.QuotedConstraints,
            CodeCompletionListType.QuotedTables,
            CodeCompletionListType.QuotedViews,
            CodeCompletionListType.QuotedFilegroups,
            CodeCompletionListType.QuotedFullTextCatalogs,
            CodeCompletionListType.QuotedSchemas,
            CodeCompletionListType.QuotedObjectNames,
            CodeCompletionListType.QuotedAssemblyNames,
            CodeCompletionListType.QuotedCollations,
            CodeCompletionListType.QuotedDataTypes,
            CodeCompletionListType.QuotedIndexedViews,
            CodeCompletionListType.QuotedAfterTriggers,
            CodeCompletionListType.QuotedLinkedServers,
            CodeCompletionListType.QuotedServerPrincipals,
            CodeCompletionListType.QuotedStoredProcedures,
            CodeCompletionListType.QuotedUserDefinedFunctions,
            CodeCompletionListType.QuotedSqlDmlTriggers,
            CodeCompletionListType.QuotedSqlDdlTriggers,
            CodeCompletionListType.QuotedServiceQueues,
            CodeCompletionListType.ObjectIds,
            CodeCompletionListType.DefinableObjectIds,
            CodeCompletionListType.QuotedPlanGuides
        });
    }
}
