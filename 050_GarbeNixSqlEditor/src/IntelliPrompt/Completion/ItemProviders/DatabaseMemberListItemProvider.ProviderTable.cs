using System;
using System.Collections.Generic;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using GarbeNix.Common;
using System.Windows;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;


// ReSharper disable once CheckNamespace

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    /// <summary>
    /// Provides intelliprompt items containing database members.
    /// </summary>
    public static partial class DatabaseMemberListItemProvider
    {
        /// <summary>
        /// The <see cref="System.Func{T,TResult}"/>s that build Intellisense results.
        /// </summary>
        static readonly Dictionary<CodeCompletionListType, Func<IEnumerable<SchemaContainer>, CodeCompletionOptions, IContainerResolver, bool, IEnumerable<ISqlCompletionItem>>> Providers =
            new Dictionary<CodeCompletionListType, Func<IEnumerable<SchemaContainer>, CodeCompletionOptions, IContainerResolver, bool, IEnumerable<ISqlCompletionItem>>>
                 {
                     { CodeCompletionListType.AggregateFunctions, AggregateFunctions },
                     { CodeCompletionListType.ApplicationRoles, ApplicationRoles },
                     { CodeCompletionListType.Assemblies, Assemblies },
                     { CodeCompletionListType.AssemblyDdlTriggers, AssemblyDdlTriggers },
                     { CodeCompletionListType.AssemblyDmlTriggers, AssemblyDmlTriggers },
                     { CodeCompletionListType.AssemblyScalarFunctions, AssemblyScalarFunctions },
                     { CodeCompletionListType.AssemblyStoredProcedures, AssemblyStoredProcedures },
                     { CodeCompletionListType.AssemblyTableFunctions, AssemblyTableFunctions },
                     { CodeCompletionListType.AssemblyUserDefinedTypes, AssemblyUserDefinedTypes },
                     { CodeCompletionListType.AsymmetricKeys, AsymmetricKeys },
                     { CodeCompletionListType.Certificates, Certificates },
                     { CodeCompletionListType.Collations, Collations },
                     { CodeCompletionListType.DatabasePrincipals, DatabasePrincipals },
                     { CodeCompletionListType.DatabaseRoles, DatabaseRoles },
                     { CodeCompletionListType.Databases, Databases },
                     { CodeCompletionListType.DatabaseUsers, DatabaseUsers },
                     { CodeCompletionListType.DataSpaces, DataSpaces },
                     { CodeCompletionListType.DdlTriggers, DdlTriggers },
                     { CodeCompletionListType.DmlTriggers, DmlTriggers },
                     { CodeCompletionListType.ExtendedProperties, ExtendedProperties },
                     { CodeCompletionListType.Filegroups, FileGroups },
                     { CodeCompletionListType.FullTextCatalogs, FullTextCatalogs },
                     { CodeCompletionListType.FullTextStopLists, FullTextStopLists },
                     { CodeCompletionListType.InlineTableFunctions, InlineTableFunctions },
                     { CodeCompletionListType.PartitionFunctions, PartitionFunctions },
                     { CodeCompletionListType.PartitionFunctionsWithBrackets, PartitionFunctionsWithBrackets },
                     { CodeCompletionListType.PartitionSchemes, PartitionSchemes },
                     { CodeCompletionListType.PlanGuides, PlanGuides },
                     { CodeCompletionListType.RemoteServiceBindings, RemoteServiceBindings },
                     { CodeCompletionListType.ReplicationFilterProcedures, ReplicationFilterProcedures },
                     { CodeCompletionListType.Routes, Routes },
                     { CodeCompletionListType.ScalarFunctions, ScalarFunctions },
                     { CodeCompletionListType.Schemas, Schemas },
                     { CodeCompletionListType.ServerPrincipals, ServerPrincipals },
                     { CodeCompletionListType.ServiceBrokerPriorities, ServiceBrokerPriorities },
                     { CodeCompletionListType.ServiceContracts, ServiceContracts },
                     { CodeCompletionListType.ServiceMessageTypes, ServiceMessageTypes },
                     { CodeCompletionListType.ServiceQueues, ServiceQueues },
                     { CodeCompletionListType.Services, Services },
                     { CodeCompletionListType.Sequences, Sequences },
                     { CodeCompletionListType.StandaloneDefaults, StandaloneDefaults },
                     { CodeCompletionListType.StandaloneRules, StandaloneRules },
                     { CodeCompletionListType.StoredProcedures, StoredProcedures },
                     { CodeCompletionListType.SymmetricKeys, SymmetricKeys },
                     { CodeCompletionListType.Synonyms, Synonyms },
                     { CodeCompletionListType.SystemStoredProcedures, SystemStoredProcedures },
                     { CodeCompletionListType.TableFunctions, TableFunctions },
                     { CodeCompletionListType.Tables, Tables },
                     { CodeCompletionListType.ExternalTables, ExternalTables },
                     { CodeCompletionListType.UserDefinedTypes, UserDefinedTypes },
                     { CodeCompletionListType.UserSystemStoredProcedures, UserSystemStoredProcedures },
                     { CodeCompletionListType.Views, Views },
                     { CodeCompletionListType.XmlSchemaCollections, XmlSchemaCollections },
                     { CodeCompletionListType.SystemFunctions, SystemFunctions },
                     { CodeCompletionListType.BracketedDataTypes, BracketedDataTypes },
                     { CodeCompletionListType.DataTypes, DataTypes },
                     { CodeCompletionListType.QuotedConstraints, QuotedConstraints },
                     { CodeCompletionListType.QuotedServices, QuotedServices },
                     { CodeCompletionListType.QuotedDatabases, QuotedDatabases },
                     { CodeCompletionListType.QuotedTables, QuotedTables },
                     { CodeCompletionListType.QuotedViews, QuotedViews },
                     { CodeCompletionListType.QuotedFilegroups, QuotedFilegroups },
                     { CodeCompletionListType.QuotedFullTextCatalogs, QuotedFullTextCatalogs },
                     { CodeCompletionListType.QuotedSchemas, QuotedSchemas },
                     { CodeCompletionListType.QuotedObjectNames, QuotedObjectNames },
                     { CodeCompletionListType.QuotedCollations, QuotedCollations },
                     { CodeCompletionListType.QuotedAssemblyNames, QuotedAssemblyNames },
                     { CodeCompletionListType.QuotedDataTypes, QuotedDataTypes },
                     { CodeCompletionListType.QuotedPlanGuides, QuotedPlanGuides },
                     { CodeCompletionListType.QuotedIndexedViews, QuotedIndexedViews },
                     { CodeCompletionListType.QuotedAfterTriggers, QuotedAfterTriggers },
                     { CodeCompletionListType.QuotedLinkedServers, QuotedLinkedServers },
                     { CodeCompletionListType.QuotedServerPrincipals, QuotedServerPrincipals },
                     { CodeCompletionListType.QuotedStoredProcedures, QuotedStoredProcedures },
                     { CodeCompletionListType.QuotedUserDefinedFunctions, QuotedUserDefinedFunctions },
                     { CodeCompletionListType.QuotedSqlDmlTriggers, QuotedSqlDmlTriggers },
                     { CodeCompletionListType.QuotedSqlDdlTriggers, QuotedSqlDdlTriggers },
                     { CodeCompletionListType.QuotedServiceQueues, QuotedServiceQueues },
                     { CodeCompletionListType.Objects, Objects },
                     { CodeCompletionListType.StaticAssemblyMethods, StaticAssemblyMethods },
                     { CodeCompletionListType.AssemblyClasses, AssemblyClasses },
                     { CodeCompletionListType.LinkedServers, LinkedServers },
                     { CodeCompletionListType.AllProcedures, AllProcedures },
                     { CodeCompletionListType.AllTableFunctions, AllTableFunctions },
                     { CodeCompletionListType.SelectablesWithoutNolock, SelectablesWithoutNolock },
                     { CodeCompletionListType.SelectablesWithNolock, SelectablesWithNolock },
                     { CodeCompletionListType.StatementStartSelectablesWithoutNolock, StatementStartSelectablesWithoutNolock },
                     { CodeCompletionListType.StatementStartSelectablesWithNolock, StatementStartSelectablesWithNolock },
                     { CodeCompletionListType.Insertables, Insertables },
                     { CodeCompletionListType.Updateables, Updateables },
                     { CodeCompletionListType.Deleteables, Deleteables },
                     { CodeCompletionListType.AllObjects, AllObjects },
                     { CodeCompletionListType.ObjectIds, ObjectIDs },
                     { CodeCompletionListType.DefinableObjectIds, DefinableObjectIDs }
                 };
    }
}
