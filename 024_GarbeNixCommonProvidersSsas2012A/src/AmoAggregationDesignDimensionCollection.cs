using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{

    /// <summary>
    /// Generated data reader implementation.
    /// </summary>

    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationDesignDimensionCollection : AmoExtractBase
    {
        /// <summary>
        /// Static method to extract carbon data from SSAS2012.Microsoft.AnalysisServices.AggregationDesignDimensionCollection
        /// This method extracts data for all properties marked as ReadOnly="False" and not filtered via a property expression .
        /// </summary>
        /// <param name="originalObject">The original SSAS object from which the data is extracted.</param>
        /// <param name="carbonObject">The carbon object in which the data will be stored.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter provider.</param>
        /// <param name="referenceResolver">The reference resolver provider.</param>
        /// <param name="itemIndex">Index of the item in the collection of items.</param>
        /// <param name="itemsCount">The number of items in the items collection.</param>
        /// <exception cref="System.ArgumentNullException">carbonObject is null.</exception>
        public static ICarbonObject Read(AggregationDesignDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AggregationDesignDimensionCollection", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));

            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }


        static void ReadCount(AggregationDesignDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {

            CreateProperty(
                carbonObject,
                "Count",
                () => originalObject.Count,
                filterProvider);
        }


        static void ReadIsFixedSize(AggregationDesignDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {

            CreateProperty(
                carbonObject,
                "IsFixedSize",
                () => originalObject.IsFixedSize,
                filterProvider);
        }


        static void ReadIsReadOnly(AggregationDesignDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {

            CreateProperty(
                carbonObject,
                "IsReadOnly",
                () => originalObject.IsReadOnly,
                filterProvider);
        }


        static void ReadIsSynchronized(AggregationDesignDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {

            CreateProperty(
                carbonObject,
                "IsSynchronized",
                () => originalObject.IsSynchronized,
                filterProvider);
        }


        static void ReadItem(AggregationDesignDimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {

            CreateCollection<AggregationDesignDimension>(originalObject, carbonObject, AmoAggregationDesignDimension.Read, item => item.CubeDimensionID, filterProvider, reporter, referenceResolver);
        }



        /// <summary>
        /// Static method to extract dynamic nodes from SSAS2012.Microsoft.AnalysisServices.AggregationDesignDimensionCollection
        /// This method extracts nodes for all properties marked as ReadOnly="False" and not filtered via a property expression.
        /// </summary>
        /// <param name="originalObject">The original SSAS object from which the data is extracted.</param>
        /// <param name="parent">The parent node into which the dynamic nodes will be added.</param>
        /// <param name="excludedTypeNames">The excluded type names which are handled by other providers.</param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationDesignDimensionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool process = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationDesignDimensionCollection", parent.ObjectName));

            if (!process) return nodes;

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        static void BrowseItem(AggregationDesignDimensionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {

            AddDynamicCollectionNodes<AggregationDesignDimension>(originalObject, parent, nodes, item => item.CubeDimensionID, excludedTypeNames, AmoAggregationDesignDimension.ReadDynamicNodes);
        }

    }
}// end of GarbeNix.Common.Providers.Ssas2012.AmoExtract
