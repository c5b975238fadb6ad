/*
 * Copies an Analysis Services AggregationInstanceDimensionCollection into a carbon object and
 * lists its children as browsable nodes. Read validates its target, logs, then runs five reads
 * through Extract: Count, IsFixedSize, IsReadOnly, IsSynchronized, then the dimensions via
 * CreateCollection with AmoAggregationInstanceDimension.Read. ReadDynamicNodes fills a new node
 * list through BrowseItem and AmoAggregationInstanceDimension.ReadDynamicNodes. Items get no key
 * from their own data; both paths label them with "Item" and a local counter.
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
    public class AmoAggregationInstanceDimensionCollection : AmoExtractBase
    {

        /// <summary>
        /// Writes into the given carbonObject and returns it.
        /// </summary>
        public static ICarbonObject Read(AggregationInstanceDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {

            // Must run first, since the log call below dereferences carbonObject and its Parent.
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // An empty parent name gives a leading dot, as in ".Dims" for a root object versus
            // "Agg1.Dims" under a parent.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AggregationInstanceDimensionCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // The scalar reads take only filterProvider; reporter and referenceResolver go just to
            // the item read at the end.
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(AggregationInstanceDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // Deferred in a lambda, so Count is read from originalObject only when CreateProperty
            // calls it.
            CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(AggregationInstanceDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(AggregationInstanceDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(AggregationInstanceDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        private static void ReadItem(AggregationInstanceDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // Starts at zero on every ReadItem call, so labels restart for each collection. The
            // lambda captures this local and passes it by ref, so any change CreateLabel makes
            // carries over to the next item's label.
            int ItemIndex = 0;
            // The label ignores item, so the "Item" text and the counter alone name each
            // dimension.
            CreateCollection<AggregationInstanceDimension>(originalObject, carbonObject, AmoAggregationInstanceDimension.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }

        public static System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationInstanceDimensionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            // Set to true here, so the early return is never taken.
            bool isExcludedPropertiesNode = true;
            var nodes = new System.Collections.Generic.List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationInstanceDimensionCollection", parent.ObjectName));

            if (isExcludedPropertiesNode == false)
            {
                return nodes;
            }

            // nodes is a fresh list each call and BrowseItem adds to it through its IList
            // parameter.
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(AggregationInstanceDimensionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, System.Collections.Generic.IList<DynamicCarbonObjectNode> nodes)
        {
            // A separate counter from ReadItem's, also starting at zero, so browsing labels are
            // built from scratch rather than continuing from a read.
            int ItemIndex = 0;

            // Passes the same "Item" label scheme as ReadItem, with excludedTypeNames handed to
            // each dimension's node reader.
            AddDynamicCollectionNodes<AggregationInstanceDimension>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoAggregationInstanceDimension.ReadDynamicNodes);
        }

    }
}
