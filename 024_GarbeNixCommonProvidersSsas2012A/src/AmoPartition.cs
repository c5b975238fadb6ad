namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using GarbeNix.Common.Providers.Ssas2012.Helpers;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPartition : AmoExtractBase
    {
        private static void CreateWrappers(XContainer element, ICarbonObject carbonObject)
        {
            XmlAnnotationExtractor.Wrap(carbonObject, element.Elements("ColumnFilter").FirstOrDefault());
            XmlAnnotationExtractor.Wrap(carbonObject, element.Elements("SelectionFilter").FirstOrDefault());
            XmlAnnotationExtractor.Wrap(carbonObject, element.Elements("FilterParameters").FirstOrDefault());
        }

        private static void PostProcessCarbonObject(ref Microsoft.AnalysisServices.Partition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            var tableWidgetElement = XmlAnnotationExtractor.ExtractElement(originalObject, "TableWidgetSerialization");

            if (tableWidgetElement == null)
            {
                return;
            }

            try
            {
                var node = tableWidgetElement.FirstNode as XElement;

                if (node != null)
                {
                    tableWidgetElement = XElement.Parse(node.Value);
                    CreateWrappers(tableWidgetElement, carbonObject);
                }
            }
            catch (XmlException)
            {
            }
            catch (ArgumentException)
            {
            }
        }

        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : {2}",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName,
                    "Partition"));

            Extract(() => ReadAggregationDesign(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAggregationDesignID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAggregationInstances(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAggregationInstanceSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAggregationPrefix(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCurrentStorageMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCurrentStringStoresCompatibilityLevel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataSource(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDataSourceView(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDirectQueryUsage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadErrorConfiguration(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadEstimatedRows(originalObject, carbonObject, filterProvider));
            Extract(() => ReadEstimatedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastProcessed(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadProactiveCaching(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadProcessingMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProcessingPriority(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRemoteDataSource(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadRemoteDataSourceID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSlice(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStorageLocation(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStorageMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStringStoresCompatibilityLevel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));

            PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished Processing Object {0}",
                    carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAggregationDesign(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "AggregationDesign", () => originalObject.AggregationDesign, AmoAggregationDesign.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAggregationDesignID(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "AggregationDesignID", () => originalObject.AggregationDesignID, filterProvider);
        }

        private static void ReadAggregationInstances(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "AggregationInstances", () => originalObject.AggregationInstances, AmoAggregationInstanceCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAggregationInstanceSource(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "AggregationInstanceSource", () => originalObject.AggregationInstanceSource, AmoDataSourceViewBinding.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAggregationPrefix(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "AggregationPrefix", () => originalObject.AggregationPrefix, filterProvider);
        }

        private static void ReadAnnotations(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCreatedTimestamp(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }

        private static void ReadCurrentStorageMode(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CurrentStorageMode", () => originalObject.CurrentStorageMode, filterProvider);
        }

        private static void ReadCurrentStringStoresCompatibilityLevel(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CurrentStringStoresCompatibilityLevel", () => originalObject.CurrentStringStoresCompatibilityLevel, filterProvider);
        }

        private static void ReadDataSource(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.DataSource, "DataSource", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadDataSourceView(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.DataSourceView, "DataSourceView", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadDescription(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadDirectQueryUsage(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DirectQueryUsage", () => originalObject.DirectQueryUsage, filterProvider);
        }

        private static void ReadErrorConfiguration(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ErrorConfiguration", () => originalObject.ErrorConfiguration, AmoErrorConfiguration.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadEstimatedRows(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "EstimatedRows", () => originalObject.EstimatedRows, filterProvider);
        }

        private static void ReadEstimatedSize(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "EstimatedSize", () => originalObject.EstimatedSize, filterProvider);
        }

        private static void ReadID(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        private static void ReadIsLoaded(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }

        private static void ReadLastProcessed(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastProcessed", () => originalObject.LastProcessed, filterProvider);
        }

        private static void ReadLastSchemaUpdate(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }

        private static void ReadName(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadParentCube(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentDatabase(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentServer(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadProactiveCaching(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ProactiveCaching", () => originalObject.ProactiveCaching, AmoProactiveCaching.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadProcessingMode(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ProcessingMode", () => originalObject.ProcessingMode, filterProvider);
        }

        private static void ReadProcessingPriority(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ProcessingPriority", () => originalObject.ProcessingPriority, filterProvider);
        }

        private static void ReadRemoteDataSource(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.RemoteDataSource, "RemoteDataSource", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadRemoteDataSourceID(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "RemoteDataSourceID", () => originalObject.RemoteDataSourceID, filterProvider);
        }

        private static void ReadSiteID(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }

        private static void ReadSlice(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Slice", () => originalObject.Slice, filterProvider);
        }

        private static void ReadSource(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Source", () => originalObject.Source, AmoTabularBinding.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadState(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "State", () => originalObject.State, filterProvider);
        }

        private static void ReadStorageLocation(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "StorageLocation", () => originalObject.StorageLocation, filterProvider);
        }

        private static void ReadStorageMode(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "StorageMode", () => originalObject.StorageMode, filterProvider);
        }

        private static void ReadStringStoresCompatibilityLevel(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "StringStoresCompatibilityLevel", () => originalObject.StringStoresCompatibilityLevel, filterProvider);
        }

        private static void ReadType(Microsoft.AnalysisServices.Partition originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            bool includeAllDynamicInfo = true;

            IList<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : {1}",
                    parent.ObjectName,
                    "Partition"));

            if (!includeAllDynamicInfo)
            {
                return nodes;
            }

            Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseErrorConfiguration(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseProactiveCaching(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAggregationInstances(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAggregationInstanceSource(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAggregationDesign(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished loading from dynamic object {0}",
                    parent.ObjectName));

            return nodes;
        }

        private static void BrowseSource(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Source", () => originalObject.Source, excludedTypeNames, GarbeNix.Common.Providers.Ssas2012.AmoExtract.AmoTabularBinding.ReadDynamicNodes);
        }

        private static void BrowseErrorConfiguration(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ErrorConfiguration", () => originalObject.ErrorConfiguration, excludedTypeNames, GarbeNix.Common.Providers.Ssas2012.AmoExtract.AmoErrorConfiguration.ReadDynamicNodes);
        }

        private static void BrowseProactiveCaching(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ProactiveCaching", () => originalObject.ProactiveCaching, excludedTypeNames, GarbeNix.Common.Providers.Ssas2012.AmoExtract.AmoProactiveCaching.ReadDynamicNodes);
        }

        private static void BrowseAggregationInstances(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "AggregationInstances", () => originalObject.AggregationInstances, excludedTypeNames, GarbeNix.Common.Providers.Ssas2012.AmoExtract.AmoAggregationInstanceCollection.ReadDynamicNodes);
        }

        private static void BrowseAggregationInstanceSource(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "AggregationInstanceSource", () => originalObject.AggregationInstanceSource, excludedTypeNames, GarbeNix.Common.Providers.Ssas2012.AmoExtract.AmoDataSourceViewBinding.ReadDynamicNodes);
        }

        private static void BrowseAggregationDesign(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "AggregationDesign", () => originalObject.AggregationDesign, excludedTypeNames, GarbeNix.Common.Providers.Ssas2012.AmoExtract.AmoAggregationDesign.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(Microsoft.AnalysisServices.Partition originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, GarbeNix.Common.Providers.Ssas2012.AmoExtract.AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
