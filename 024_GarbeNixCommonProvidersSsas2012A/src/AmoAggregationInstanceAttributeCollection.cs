namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.CodeDom.Compiler;
    using System.Linq;
    using System.ComponentModel.Composition;
    using System.ComponentModel.Composition.Hosting;
    

    using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers;
    using GarbeNix.Common.Providers.Ssas;
    using Microsoft.AnalysisServices;
    
    using sys_Object = System.Object;
    using e_AggregationInstanceAttributeCollection = Microsoft.AnalysisServices.AggregationInstanceAttributeCollection;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationInstanceAttributeCollection : AmoExtractBase
    {
        public static new ICarbonObject Read(e_AggregationInstanceAttributeCollection originalObject,
            ICarbonObject carbonObject, 
            IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : AggregationInstanceAttributeCollection",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                carbonObject.ObjectName));

            AmoExtractBase.Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
AmoExtractBase.Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
AmoExtractBase.Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
AmoExtractBase.Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
AmoExtractBase.Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            
            
            return carbonObject;
        }

        private static void ReadCount(e_AggregationInstanceAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Count",
                () => originalObject.Count,
                filterProvider);
        }

        private static void ReadIsFixedSize(e_AggregationInstanceAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "IsFixedSize",
                () => originalObject.IsFixedSize,
                filterProvider);
        }

        private static void ReadIsReadOnly(e_AggregationInstanceAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "IsReadOnly",
                () => originalObject.IsReadOnly,
                filterProvider);
        }

        private static void ReadIsSynchronized(e_AggregationInstanceAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "IsSynchronized",
                () => originalObject.IsSynchronized,
                filterProvider);
        }

        
        private static void ReadItem(e_AggregationInstanceAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;
            ProviderExtractBase.CreateCollection<AggregationInstanceAttribute>(
                originalObject,
                carbonObject,
                AmoAggregationInstanceAttribute.Read,
                item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex),
                filterProvider,
                reporter,
                referenceResolver);
        }


        /// <summary>
        /// Reads the dynamic child nodes of the collection
        /// </summary>
        /// <param name="originalObject">The original moniker object returned from the underlying provider</param>
        /// <param name="parent">The parent dynamic node of this collection of dynamic nodes</param>
        /// <param name="excludedTypeNames">The names of the types to leave out</param>
        /// <returns>A collection of dynamic nodes discovered on the original moniker object, to parent to a collection of the specified node</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(e_AggregationInstanceAttributeCollection originalObject,
            DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationInstanceAttributeCollection", parent.ObjectName));

            AmoExtractBase.Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        #region BrowseMethods
        private static void BrowseItem(e_AggregationInstanceAttributeCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            int ItemIndex = 0;
            ProviderExtractBase.AddDynamicCollectionNodes<AggregationInstanceAttribute>(
                originalObject,
                parent,
                nodes,
                item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex),
                excludedTypeNames,
                AmoAggregationInstanceAttribute.ReadDynamicNodes);
        }
        #endregion
    }
}
