using System.Collections.Generic;
using ActiproSoftware.Text.Utility;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    /// <summary>
    /// IMPORTANT NOTE: THESE VALUES ARE HARDCODED INTO CCD FILES! DO NOT MODIFY!!! THIS INCLUDES THE TYPE NAME AS WELL!
    /// To modify code completions and provider source types you must modify the GarbeNix.Presentation\Source\Editor\Dictionary\CodeCompletion.xml
    /// Any changes to the naming or values of the CodeCompletionListType has to be performed in the CodeCompletion.xml file 
    /// </summary>
    public enum CodeCompletionListType
    {
        /// <summary>
        /// AllObjectNames is 1100 and each following member counts up by one from it.
        /// </summary>
        AliasesInScope = 1000,      
        AllObjectNames = 1100,
        BracketedCteColumns,
        BracketedColumns,
        BracketedObjectNames,
        QuotedObjectNames,
        BracketedTableColumns,
        BracketedTableFunctions,
        BracketedUserDefinedTypes,
        BracketedViewColumns,
        BracketedXmlColumns,
        BracketedSpatialColumns,
        FileGroupIndexProperties,
        GrantRevokeDenyDatabaseWideProperties,
        IdentityColumns,
        Keywords,
        KeywordsForOutput,
        ObjectIds,
        ObjectTypeTableValuedParameterBracketedColumns,
        OutputCteColumnsSourcedOnly,
        OutputColumsSourcedOnly,
        OutputColumns,
        OutputTableColumns,
        OutputViewColumnsSourcedOnly,
        OutputViewColumns,
        OutputXmlColumnsSourcedOnly,
        OutputXmlColumns,
        OutputSpatialColumnsSourcedOnly,
        OutputSpatialColumns,
        PrimaryXmlIndexes,
        QuotedAssemblyNames,
        QuotedAfterTriggers,
        QuotedColumns,
        QuotedCteColumns,
        BracketedDataTypes,
        QuotedCollations,
        QuotedConstraints,
        QuotedDataTypes,
        QuotedDatabases,
        QuotedFilegroups,
        QuotedFullTextCatalogs,
        QuotedIndexedViews,
        QuotedLinkedServers,
        QuotedObjects,
        QuotedSchemas,
        QuotedServerPrincipals,
        QuotedServices,
        QuotedSqlDdlTriggers,
        QuotedSqlDmlTriggers,
        QuotedServiceBrokerMessageTypes,
        QuotedServiceContracts,
        QuotedServiceQueues,
        QuotedSpatialColumns,
        QuotedSpatialCteColumns,
        QuotedStoredProcedures,
        QuotedSynonyms,
        QuotedTableColumns,
        QuotedTableFunctions,
        QuotedTables,
        QuotedUserDefinedFunctions,
        QuotedUserDefinedTypes,
        QuotedViewColumns,
        QuotedViews,
        QuotedXmlColumns,
        QuotedXmlCteColumns,
        DataStorageVariables,
        InsertableVariables,
        ScalarVariables,
        TableColumnSets,
        QuotedPlanGuides,
        /// <summary>
        /// New members go only at the end so existing numbers stay unchanged.
        /// </summary>
        DefinableObjectIds
    }
}
