/*
 * Copies an Analysis Services proactive caching definition into a carbon object and exposes its
 * single child binding for browsing. Read records seven settings (two enums, one bool, four
 * TimeSpans) with their own types, then reads the Source binding through
 * AmoProactiveCachingBinding.Read. ReadDynamicNodes uses BrowseSource to add one node named
 * "Source", and hands further browsing to AmoProactiveCachingBinding.ReadDynamicNodes. Both paths
 * use the same child name, "Source", so read objects and browse nodes match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas2012;
using GarbeNix.Common.Providers.Ssas2012.AmoExtract;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// The class is a static-only extractor built on AmoExtractBase, which supplies Logger,
    /// Extract, CreateProperty, CreateObject and AddDynamicNode.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoProactiveCaching: AmoExtractBase
    {

        // This method reads from the original object into the carbon object

        public static ICarbonObject Read(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) 
        {
            // The log call below dereferences carbonObject and its Parent, so a null must be
            // rejected before that point.
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // The message takes the form "Parent.Object : ProactiveCaching". For example, with no
            // parent and an object named "Cache", it reads ".Cache : ProactiveCaching".
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ProactiveCaching",
            (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName),
            carbonObject.ObjectName));

            // Start Property Block

            Extract(() => ReadAggregationStorage(originalObject, carbonObject, filterProvider)); // Microsoft.AnalysisServices.ProactiveCachingAggregationStorage (Enum)

            // Each setting gets a separate Extract call, so the settings are handled one by one in
            // this fixed order.
            Extract(() => ReadEnabled(originalObject, carbonObject, filterProvider)); // bool

            // The TimeSpan values are stored as TimeSpan through the generic argument of
            // CreateProperty, not converted to numbers or text here.
            Extract(() => ReadForceRebuildInterval(originalObject, carbonObject, filterProvider)); // System.TimeSpan

            Extract(() => ReadLatency(originalObject, carbonObject, filterProvider)); // System.TimeSpan

            // Enum values keep their Analysis Services enum type, as AggregationStorage does
            // above.
            Extract(() => ReadOnlineMode(originalObject, carbonObject, filterProvider)); // Microsoft.AnalysisServices.ProactiveCachingOnlineMode (Enum)

            Extract(() => ReadSilenceInterval(originalObject, carbonObject, filterProvider)); // System.TimeSpan

            Extract(() => ReadSilenceOverrideInterval(originalObject, carbonObject, filterProvider)); // System.TimeSpan
            // End Property Block

            // Start Child Block

            Extract(() => ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); // GarbeNix.CarbonFramework.ICarbonObject

            // End Child Block

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // The carbonObject that was passed in is returned, so the result is the same instance
            // the caller supplied.
            return carbonObject;
        }

        // Start Property Methods

        private static void ReadAggregationStorage(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The generic argument fixes the stored type as ProactiveCachingAggregationStorage.
            // The lambda defers reading originalObject.AggregationStorage until CreateProperty
            // invokes it.
            CreateProperty<Microsoft.AnalysisServices.ProactiveCachingAggregationStorage>(carbonObject, "AggregationStorage", () => originalObject.AggregationStorage, filterProvider);
        }

        private static void ReadEnabled(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "Enabled", () => originalObject.Enabled, filterProvider);
        }

        private static void ReadForceRebuildInterval(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The lambda reads ForceRebuildInterval only when CreateProperty calls it, not when
            // this method runs.
            CreateProperty<System.TimeSpan>(carbonObject, "ForceRebuildInterval", () => originalObject.ForceRebuildInterval, filterProvider);
        }

        private static void ReadLatency(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.TimeSpan>(carbonObject, "Latency", () => originalObject.Latency, filterProvider);
        }

        private static void ReadOnlineMode(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ProactiveCachingOnlineMode>(carbonObject, "OnlineMode", () => originalObject.OnlineMode, filterProvider);
        }

        private static void ReadSilenceInterval(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.TimeSpan>(carbonObject, "SilenceInterval", () => originalObject.SilenceInterval, filterProvider);
        }

        private static void ReadSilenceOverrideInterval(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.TimeSpan>(carbonObject, "SilenceOverrideInterval", () => originalObject.SilenceOverrideInterval, filterProvider);
        }

        // End Property Methods

        // Start Child Methods

        private static void ReadSource(Microsoft.AnalysisServices.ProactiveCaching originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // Source is a nested object rather than a plain value. CreateObject receives a lambda
            // that yields the binding and the AmoProactiveCachingBinding.Read method that fills
            // its carbon counterpart under the name "Source".
            CreateObject<Microsoft.AnalysisServices.ProactiveCachingBinding>(carbonObject, "Source", () => originalObject.Source, AmoProactiveCachingBinding.Read, filterProvider, reporter, referenceResolver);
        }
        // End Child Methods

        // Start Future Child Identification

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.ProactiveCaching originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            // BrowseSource adds to this list by reference. If it adds nothing, the empty list is
            // returned.
            var nodes = new List<DynamicCarbonObjectNode>();
            // Reading parent.ObjectName here makes a null parent throw before any node is created.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ProactiveCaching", parent.ObjectName));

            // Child: Source
            Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes)); // GarbeNix.CarbonFramework.ICarbonObject

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            // Only the nodes gathered by BrowseSource are returned, so the result holds at most
            // what that one call added.
            return nodes;
        }

        // This method is called to browse the object child
        private static void BrowseSource(Microsoft.AnalysisServices.ProactiveCaching originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            // The node name "Source" matches the name used in ReadSource.
            // AmoProactiveCachingBinding.ReadDynamicNodes is passed so the binding's own children
            // can be browsed.
            AddDynamicNode<Microsoft.AnalysisServices.ProactiveCachingBinding>(parent, nodes, "Source", () => originalObject.Source, excludedTypeNames, AmoProactiveCachingBinding.ReadDynamicNodes);
}
        // End Future Child Identification
    }
}
