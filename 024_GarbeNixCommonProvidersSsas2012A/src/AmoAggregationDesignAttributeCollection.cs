/*
 * Copies an Analysis Services AggregationDesignAttributeCollection into a carbon object and lists
 * its children as browsable nodes. Read checks its target, logs, then hands five reads to Extract
 * in turn: four scalar properties through CreateProperty, then the attributes through
 * CreateCollection with AmoAggregationDesignAttribute.Read. ReadDynamicNodes builds a fresh node
 * list that BrowseItem fills through AmoAggregationDesignAttribute.ReadDynamicNodes. Both paths
 * pass AttributeID as the item key selector.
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
    public class AmoAggregationDesignAttributeCollection : AmoExtractBase
    {

        /// <summary>
        /// Fills carbonObject in place and returns that same instance rather than a new one.
        /// </summary>
        public static ICarbonObject Read(AggregationDesignAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {

            // The check must come before the log line below, which reads carbonObject's name and
            // parent.
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // A root object has no parent, so the prefix is empty: parent "Design1" with object
            // "Attrs" logs "Design1.Attrs", while a root logs ".Attrs".
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AggregationDesignAttributeCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // Each read is passed to Extract as a lambda, so the base class decides how it runs;
            // the readers themselves catch nothing.
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            // Items come after the four scalar properties and are the only read that takes
            // reporter and referenceResolver.
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(AggregationDesignAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The getter sits in a lambda, so originalObject.Count is evaluated only when
            // CreateProperty invokes it.
            CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(AggregationDesignAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(AggregationDesignAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(AggregationDesignAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        private static void ReadItem(AggregationDesignAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // Keys each AggregationDesignAttribute by its AttributeID and hands its contents to
            // AmoAggregationDesignAttribute.Read.
            CreateCollection<AggregationDesignAttribute>(originalObject, carbonObject, AmoAggregationDesignAttribute.Read, item => item.AttributeID, filterProvider, reporter, referenceResolver);
        }

        public static System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationDesignAttributeCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            // Set to true here, so the early return below is never taken and the items are always
            // browsed.
            bool isExcludedPropertiesNode = true;
            var nodes = new System.Collections.Generic.List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationDesignAttributeCollection", parent.ObjectName));

            if (isExcludedPropertiesNode == false)
            {
                return nodes;
            }

            // BrowseItem appends into nodes through the IList it receives; the list is created per
            // call, so results from separate calls never share a list.
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(AggregationDesignAttributeCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, System.Collections.Generic.IList<DynamicCarbonObjectNode> nodes)
        {
            // Uses the same AttributeID key as ReadItem and passes excludedTypeNames down to each
            // attribute's node reader.
            AddDynamicCollectionNodes<AggregationDesignAttribute>(originalObject, parent, nodes, item => item.AttributeID, excludedTypeNames, AmoAggregationDesignAttribute.ReadDynamicNodes);
        }

    }
}
