namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    using System.Linq;
    using global::GarbeNix.CarbonFramework;
    using global::GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common;

    /// <summary>
    /// Contains helper functionality to extract attributes for SSAS 2012 objects.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataRowCollection : AmoExtractBase
    {
        /// <summary>
        /// Reads the object extracting its attributes.
        /// </summary>
        /// <param name="originalObject">The original object to extract from.</param>
        /// <param name="carbonObject">The target object to store the extraction into.</param>
        /// <param name="filterProvider">The filter provider used to filter out properties.</param>
        /// <param name="reporter">The progress reporter object.</param>
        /// <param name="referenceResolver">The reference resolver object.</param>
        /// <param name="itemIndex">The index of the item in the parent collection.</param>
        /// <param name="itemsCount">The number of items in the parent collection.</param>
        /// <returns>The target object.</returns>
        public static ICarbonObject Read(
            DataRowCollection originalObject, 
            ICarbonObject carbonObject, 
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : DataRowCollection",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));

            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished Processing Object {0}",
                    carbonObject.ObjectName));
            return carbonObject;
        }

     
        private static void ReadCount(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "Count",
                () => originalObject.Count,
                filterProvider);
        }
      
        private static void ReadIsReadOnly(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "IsReadOnly",
                () => originalObject.IsReadOnly,
                filterProvider);
        }
      
        private static void ReadIsSynchronized(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                carbonObject,
                "IsSynchronized",
                () => originalObject.IsSynchronized,
                filterProvider);
        }
        
        private static void ReadItem(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;

            ProviderExtractBase.CreateCollection<DataRow>(
                originalObject,
                carbonObject,
                AmoDataRow.Read,
                item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex),
                filterProvider,
                reporter,
                referenceResolver);
        }
       
        /// <summary>
        /// Reads the object dynamic children nodes.
        /// </summary>
        /// <param name="originalObject">The original object to extract from.</param>
        /// <param name="parent">The carbon object to extract onto.</param>
        /// <param name="excludedTypeNames">The set of excluded objects.</param>
        /// <returns>The object dynamic children nodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            DataRowCollection originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : DataRowCollection",
                    parent.ObjectName));

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished loading from dynamic object {0}",
                    parent.ObjectName));
            return nodes;
        }
   
        private static void BrowseItem(DataRowCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            int ItemIndex = 0;
            ProviderExtractBase.AddDynamicCollectionNodes<DataRow>(
                originalObject, 
                parent, 
                nodes,
                item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex),
                excludedTypeNames,
                AmoDataRow.ReadDynamicNodes);
        }
    }
}
