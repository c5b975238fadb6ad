/*
 * Copies an Analysis Services AggregationInstanceMeasureCollection into a carbon object and lists
 * its children as browsable nodes. Read validates its target, logs, then runs five reads through
 * Extract: Count, IsFixedSize, IsReadOnly, IsSynchronized, then the measures via CreateCollection
 * with AmoAggregationInstanceMeasure.Read. ReadDynamicNodes fills a new node list through
 * BrowseItem and AmoAggregationInstanceMeasure.ReadDynamicNodes. Measures are labelled with "Item"
 * and a per-call counter rather than by any value of their own.
 */
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationInstanceMeasureCollection : AmoExtractBase
    {

        /// <summary>
        /// Writes into the given carbonObject and returns that same instance.
        /// </summary>
        public static ICarbonObject Read(AggregationInstanceMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {

            // Placed before logging because the log call reads carbonObject.Parent and
            // carbonObject.ObjectName.
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // A missing parent yields an empty prefix: "Agg1.Measures" under a parent, ".Measures"
            // at the root.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AggregationInstanceMeasureCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // Each step goes to Extract as a lambda, so the base class controls how every read
            // runs.
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            // The measures are read last, after the four scalar properties, and only this read
            // receives reporter and referenceResolver.
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(AggregationInstanceMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The lambda defers the Count lookup until CreateProperty invokes it.
            CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(AggregationInstanceMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(AggregationInstanceMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(AggregationInstanceMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        private static void ReadItem(AggregationInstanceMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // Reset to zero on each call, so each collection's labels start afresh. The lambda
            // captures the local and hands it by ref, so whatever CreateLabel does to it is seen
            // by the next item.
            int ItemIndex = 0;
            // The label lambda never reads item, so measure labels depend only on "Item" and the
            // counter.
            CreateCollection<AggregationInstanceMeasure>(originalObject, carbonObject, AmoAggregationInstanceMeasure.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }

        public static System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationInstanceMeasureCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            // True as set here, so control always passes to the item browse.
            bool isExcludedPropertiesNode = true;
            var nodes = new System.Collections.Generic.List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationInstanceMeasureCollection", parent.ObjectName));

            if (isExcludedPropertiesNode == false)
            {
                return nodes;
            }

            // BrowseItem adds into this per-call list through its IList parameter, and the list is
            // then returned.
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(AggregationInstanceMeasureCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, System.Collections.Generic.IList<DynamicCarbonObjectNode> nodes)
        {
            // Independent of ReadItem's counter and starting at zero, so browse labels do not
            // continue from an earlier read.
            int ItemIndex = 0;

            // Mirrors ReadItem's "Item" labelling and passes excludedTypeNames to each measure's
            // node reader.
            AddDynamicCollectionNodes<AggregationInstanceMeasure>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoAggregationInstanceMeasure.ReadDynamicNodes);
        }

    }
}
