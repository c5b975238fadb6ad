/*
 * Builds code-completion item lists for individual kinds of schema object, one static method per
 * kind, inside a partial class whose other parts hold the shared helpers. Every method has the
 * same signature and hands its containers, a selector lambda, the resolver and the
 * forceNonQualified flag to GetContainerItems. The selector decides which collection of a
 * SchemaContainer becomes items, sometimes narrowed by a Where or OfType filter. Some methods also
 * pass a fifth delegate (_addEmptyBracketsAfterwards, _removeDelimit, _addBrackets or _addQuotes)
 * as an extra argument. The last five methods use containers.Take(1), so only the first container
 * in the sequence contributes. The Where, Concat, Take and Cast calls used here are deferred LINQ
 * operators, so the filtering happens only when the results are enumerated.
 */
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    /// <summary>
    /// Provides database list items for the current database instance
    /// </summary>
    public static partial class DatabaseMemberListItemProvider
    {
        

        /// <summary>
        /// Pattern shared by the plain providers below: the lambda names one SchemaContainer
        /// collection, and resolver and forceNonQualified are passed through unchanged. Every
        /// container in the sequence is handed on, unlike the Take(1) providers at the end.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> FullTextStopLists(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.FullTextStopLists, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// Inline table functions are also read by SystemFunctions, which filters them together
        /// with scalar and table functions from the first container only.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> InlineTableFunctions(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.InlineTableFunctions, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> PartitionFunctions(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.PartitionFunctions, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// Reads the same PartitionFunctions collection as the method above. The only difference is
        /// the extra _addEmptyBracketsAfterwards delegate, so changing the selector in one of the
        /// two methods does not change the other.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> PartitionFunctionsWithBrackets(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.PartitionFunctions, resolver, forceNonQualified,
                x => _addEmptyBracketsAfterwards(x));
        }


        static IEnumerable<ISqlCompletionItem> PartitionSchemes(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.PartitionSchemes, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> PlanGuides(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.PlanGuides, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> RemoteServiceBindings(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.RemoteServiceBindings, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> ReplicationFilterProcedures(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ReplicationFilterProcedures, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> Routes(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Routes, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// Returns every scalar function in each container, with no IsComparable filter, unlike
        /// SystemFunctions.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> ScalarFunctions(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ScalarFunctions, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> Schemas(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Keeps only schemas whose SchemaID is below 16384. For example, an ID of 16383 is
            // kept and 16384 is dropped. The comparison is strict, so moving the bound by one
            // changes which single ID sits on the edge. The filter is applied per container before
            // GetContainerItems sees the schemas.
            return GetContainerItems(containers, x => x.Schemas.Where(s => s.SchemaID < 16384), resolver, forceNonQualified);
        }


        static IEnumerable<ISqlCompletionItem> ServerPrincipals(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ServerPrincipals, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> ServiceBrokerPriorities(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ServiceBrokerPriorities, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> ServiceContracts(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ServiceContracts, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> ServiceMessageTypes(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ServiceMessageTypes, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> ServiceQueues(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ServiceQueues, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> Services(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Services, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// Sequences is one of several one-collection providers whose only per-method logic is the
        /// property chosen in the selector.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> Sequences(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Sequences, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> StandaloneDefaults(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.StandaloneDefaults, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> StandaloneRules(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.StandaloneRules, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> SymmetricKeys(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.SymmetricKeys, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> Synonyms(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Synonyms, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// System stored procedures and the user system stored procedures further down come from
        /// two separate collections, so each provider lists only its own set.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> SystemStoredProcedures(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.SystemStoredProcedures, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// Table functions here come from all containers. SystemFunctions reuses the same
        /// collection but from the first container only.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> TableFunctions(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.TableFunctions, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// External tables are a collection separate from Tables, so neither provider includes the
        /// other's entries.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> ExternalTables(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.ExternalTables, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> Tables(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Tables, resolver, forceNonQualified);
        }
		
		/// <summary>
		/// Same selector pattern as the others; UserDefinedTypes is read from every container,
		/// while DataTypes below reads Types from the first container only.
		/// </summary>
		static IEnumerable<ISqlCompletionItem> UserDefinedTypes(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.UserDefinedTypes, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> UserSystemStoredProcedures(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.UserSystemStoredProcedures, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> Views(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.Views, resolver, forceNonQualified);
        }

        
        static IEnumerable<ISqlCompletionItem> XmlSchemaCollections(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers, x => x.XmlSchemaCollections, resolver, forceNonQualified);
        }

        
        /// <summary>
        /// Draws on the first container alone and merges three function collections into one list.
        /// Scalar functions come first, then table functions, then inline table functions, and only
        /// entries whose IsComparable is false are kept.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> SystemFunctions(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Enumerable.Cast<SysEntry> is deferred and throws InvalidCastException when the
            // sequence is enumerated if any element is not a SysEntry. The Where applies to the
            // concatenated result, so all three collections are filtered the same way. The
            // trailing _removeDelimit delegate is the fifth argument.
            return GetContainerItems(containers.Take(1),
                x => Enumerable.Cast<SysEntry>(x.ScalarFunctions)
                .Concat(Enumerable.Cast<SysEntry>(x.TableFunctions))
                .Concat(Enumerable.Cast<SysEntry>(x.InlineTableFunctions)).Where(f => !f.IsComparable), resolver, forceNonQualified,
                x => _removeDelimit(x));
        }

        /// <summary>
        /// Same source as DataTypes, the Types collection of the first container, plus the
        /// _addBrackets delegate as the fifth argument.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> BracketedDataTypes(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Take(1) passes at most one container. If containers is empty, an empty sequence
            // reaches GetContainerItems, and any containers after the first are ignored.
            return GetContainerItems(containers.Take(1),
                x => x.Types, resolver, forceNonQualified,
                x => _addBrackets(x));
        }
        
        /// <summary>
        /// Lists the Types of the first container with no extra delegate, the counterpart of
        /// BracketedDataTypes.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> DataTypes(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Types, resolver, forceNonQualified);
        }

        /// <summary>
        /// Enumerates the container itself rather than a named collection property, keeping only
        /// the elements that are SysConstraint instances.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> QuotedConstraints(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // OfType skips elements of other types and null elements without throwing, unlike the
            // Cast calls in SystemFunctions. The result is passed with the _addQuotes delegate.
            return GetContainerItems(containers.Take(1), x => x.OfType<SysConstraint>(), resolver, forceNonQualified, x => _addQuotes(x));
        }

        /// <summary>
        /// Uses the same Services collection as Services above, but from the first container only
        /// and with the _addQuotes delegate. The two providers can therefore return different sets
        /// when several containers are supplied.
        /// </summary>
        static IEnumerable<ISqlCompletionItem> QuotedServices(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            return GetContainerItems(containers.Take(1), x => x.Services, resolver, forceNonQualified, x => _addQuotes(x));
        }
    }
}
