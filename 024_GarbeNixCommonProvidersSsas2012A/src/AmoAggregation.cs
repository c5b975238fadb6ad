namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    #region Namespaces
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.CodeDom.Compiler;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    #endregion Namespaces

    #region AmoAggregation    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregation : AmoExtractBase
    {
        #region Read

        public static ICarbonObject Read(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // Validate required parameters here as needed.
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : Aggregation", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            // Annotations
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            // Description
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            // Dimensions
            Extract(() => ReadDimensions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            // ID
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            // Name
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            // ParentCube
            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
            // ParentDatabase
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            // ParentMeasureGroup
            Extract(() => ReadParentMeasureGroup(originalObject, carbonObject, referenceResolver));
            // ParentServer
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            // SiteID
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        #region Properties

        private static void ReadAnnotations(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => { return originalObject.Annotations; }, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDescription(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => { return originalObject.Description; }, filterProvider);
        }
        private static void ReadDimensions(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Dimensions", () => { return originalObject.Dimensions; }, AmoAggregationDimensionCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadID(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => { return originalObject.ID; }, filterProvider);
        }
        private static void ReadName(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
        }
        private static void ReadParentCube(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentCube; }, "ParentCube", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadParentDatabase(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentDatabase; }, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadParentMeasureGroup(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentMeasureGroup; }, "ParentMeasureGroup", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadParentServer(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentServer; }, "ParentServer", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadSiteID(Microsoft.AnalysisServices.Aggregation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => { return originalObject.SiteID; }, filterProvider);
        }
        #endregion Properties

        #endregion Read

        #region ReadDynamicNodes

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Aggregation originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            bool buildOthers = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began reading dynamic children for object {0} : Aggregation", parent.ObjectName));
            if (!buildOthers)
                return nodes;
            // Dimensions
            Extract(() => BrowseDimensions(originalObject, parent, excludedTypeNames, nodes));
            // Annotations
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseDimensions(Microsoft.AnalysisServices.Aggregation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Dimensions", () => { return originalObject.Dimensions; }, excludedTypeNames, AmoAggregationDimensionCollection.ReadDynamicNodes);
        }
        private static void BrowseAnnotations(Microsoft.AnalysisServices.Aggregation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => { return originalObject.Annotations; }, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
        #endregion ReadDynamicNodes
    }
    #endregion AmoAggregation
}
