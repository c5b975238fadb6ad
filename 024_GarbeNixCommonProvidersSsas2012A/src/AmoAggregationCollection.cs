namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
    using log4net;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    
    
    /// <summary>
    /// This class provides methods for extracting properties and other objects from objects of type AmoAggregationCollection.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationCollection : AmoExtractBase {

        /// <summary>
        /// Reads the specified amo aggregation collection.
        /// </summary>
        /// <param name="carbonObject">The carbon aggregation collection.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter</param>
        /// <param name="referenceResolver"></param>
        /// <param name="itemIndex">Index for notifying ProgressReporter that this object is complete.</param>
        /// <param name="itemsCount">Count for notifying ProgressReporter that this object is complete.</param>
        public static ICarbonObject Read(AggregationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount) {
            // Ensure that at least one of the parameters is not null.
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "AggregationCollection");

            // Process properties
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName);
            return carbonObject;
        }
        
        private static void ReadCount(AggregationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        
        private static void ReadIsFixedSize(AggregationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
        
        private static void ReadIsReadOnly(AggregationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        
        private static void ReadIsSynchronized(AggregationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
        
        private static void ReadItem(AggregationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            CreateCollection<Aggregation>(originalObject, carbonObject, new CarbonConverter<Aggregation>(AmoAggregation.Read), item => item.Name, filterProvider, reporter, referenceResolver);
        }
        
        /// <summary>
        /// Reads all dynamic children for this object.
        /// </summary>
        /// <param name="originalObject"></param>
        /// <param name="parent"></param>
        /// <param name="excludedTypeNames"></param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : {1}", parent.ObjectName, "AggregationCollection");

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName);

            return nodes;
        }
        
        private static void BrowseItem(AggregationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicCollectionNodes<Aggregation>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoAggregation.ReadDynamicNodes);
        }
    }
}
