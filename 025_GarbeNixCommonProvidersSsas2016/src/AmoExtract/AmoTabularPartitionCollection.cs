using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    /// <summary>Read a class of type PartitionCollection</summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularPartitionCollection : AmoExtractBase
    {
        /// <summary>Reads a class of type PartitionCollection</summary>
        public static ICarbonObject Read(PartitionCollection originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver
            , int itemIndex
            , int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(
                CultureInfo.CurrentCulture
                , "Began Processing Object {0}.{1} : TabularPartitionCollection"
                , carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName
                , carbonObject.ObjectName));

            // Read Count
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

            // Read IsReadOnly
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));

            // Read Item
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(
                CultureInfo.CurrentCulture
                , "Finished Processing Object {0}"
                , carbonObject.ObjectName));

            return carbonObject;
        }

        /// <summary>Reads Count</summary>
        private static void ReadCount(
            PartitionCollection originalObject, 
            ICarbonObject carbonObject, 
            IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "Count", () => originalObject.Count
                , filterProvider);
        }

        /// <summary>Reads IsReadOnly</summary>
        private static void ReadIsReadOnly(
            PartitionCollection originalObject, 
            ICarbonObject carbonObject, 
            IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly
                , filterProvider);
        }

        /// <summary>Reads Item</summary>
        private static void ReadItem(
            PartitionCollection originalObject, 
            ICarbonObject carbonObject, 
            IFilterProvider filterProvider, 
            IProgressReporter reporter, 
            IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateCollection(
                originalObject,
                carbonObject,
                AmoTabularPartition.Read,
                item => item.Name,
                filterProvider,
                reporter,
                referenceResolver);
        }

        /// <summary>Reads dynamic children from original object</summary>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            PartitionCollection originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            bool hasAccess = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(
                CultureInfo.CurrentCulture,
                "Began reading dynamic children for object {0} : TabularPartitionCollection",
                parent.ObjectName));

            if (!hasAccess)
            {
                return nodes;
            }

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(
                CultureInfo.CurrentCulture,
                "Finished loading from dynamic object {0}",
                parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(
            PartitionCollection originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicCollectionNodes(
                originalObject,
                parent,
                nodes,
                item => item.Name,
                excludedTypeNames,
                AmoTabularPartition.ReadDynamicNodes);
        }
    }
} // GarbeNix.Common.Providers.Ssas2016.AmoExtract
