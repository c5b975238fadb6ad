namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using Microsoft.AnalysisServices;

    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    /// <summary>
    /// Code for AmoAggregationDesignCollection
    /// </summary>
    public partial class AmoAggregationDesignCollection
    {
        /// <summary>
        /// A dynamic read of Dynamic nodes on the Tliq object.
        /// </summary>
        /// <param name="originalObject">The AS Object.</param>
        /// <param name="parent">The parent CarbonObject.</param>
        /// <param name="excludedTypeNames">A collection of excluded type names.</param>
        /// <returns>A list of DynamicCarbonObjectNodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.AggregationDesignCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool isInSubset = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationDesignCollection", parent.ObjectName));


            if (!isInSubset)
            {
                return nodes;
            }

            AmoExtractBase.Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        /// <summary>
        /// Browses the Item dynamic nodes.
        /// </summary>
        /// <param name="originalObject">The original BIDS helper Collection.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="excludedTypeNames">The excluded type names.</param>
        /// <param name="nodes">The nodes collection.</param>
        private static void BrowseItem(Microsoft.AnalysisServices.AggregationDesignCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicCollectionNodes<AggregationDesign>(
                originalObject,
                parent,
                nodes,
                item => item.Name,
                excludedTypeNames,
                AmoAggregationDesign.ReadDynamicNodes);
        }
    }
}
