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

    #region AmoAggregationDesignDimension    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationDesignDimension : AmoExtractBase
    {
        #region Read

        public static ICarbonObject Read(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // Validate required parameters here as needed.
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : AggregationDesignDimension", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            // Annotations
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            // Attributes
            Extract(() => ReadAttributes(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            // CubeDimension
            Extract(() => ReadCubeDimension(originalObject, carbonObject, referenceResolver));
            // CubeDimensionID
            Extract(() => ReadCubeDimensionID(originalObject, carbonObject, filterProvider));
            // Dimension
            Extract(() => ReadDimension(originalObject, carbonObject, referenceResolver));
            // MeasureGroupDimension
            Extract(() => ReadMeasureGroupDimension(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            // ParentCube
            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
            // ParentDatabase
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            // ParentMeasureGroup
            Extract(() => ReadParentMeasureGroup(originalObject, carbonObject, referenceResolver));
            // ParentServer
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        #region Properties

        private static void ReadAnnotations(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => { return originalObject.Annotations; }, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadAttributes(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Attributes", () => { return originalObject.Attributes; }, AmoAggregationDesignAttributeCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadCubeDimension(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.CubeDimension; }, "CubeDimension", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadCubeDimensionID(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CubeDimensionID", () => { return originalObject.CubeDimensionID; }, filterProvider);
        }
        private static void ReadDimension(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.Dimension; }, "Dimension", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadMeasureGroupDimension(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "MeasureGroupDimension", () => { return originalObject.MeasureGroupDimension; }, AmoMeasureGroupDimension.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadParentCube(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentCube; }, "ParentCube", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadParentDatabase(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentDatabase; }, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadParentMeasureGroup(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentMeasureGroup; }, "ParentMeasureGroup", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadParentServer(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentServer; }, "ParentServer", "Direct", carbonObject, referenceResolver);
        }
        #endregion Properties

        #endregion Read

        #region ReadDynamicNodes

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.AggregationDesignDimension originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            bool buildOthers = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began reading dynamic children for object {0} : AggregationDesignDimension", parent.ObjectName));
            if (!buildOthers)
                return nodes;
            // Attributes
            Extract(() => BrowseAttributes(originalObject, parent, excludedTypeNames, nodes));
            // MeasureGroupDimension
            Extract(() => BrowseMeasureGroupDimension(originalObject, parent, excludedTypeNames, nodes));
            // Annotations
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAttributes(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Attributes", () => { return originalObject.Attributes; }, excludedTypeNames, AmoAggregationDesignAttributeCollection.ReadDynamicNodes);
        }
        private static void BrowseMeasureGroupDimension(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "MeasureGroupDimension", () => { return originalObject.MeasureGroupDimension; }, excludedTypeNames, AmoMeasureGroupDimension.ReadDynamicNodes);
        }
        private static void BrowseAnnotations(Microsoft.AnalysisServices.AggregationDesignDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => { return originalObject.Annotations; }, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
        #endregion ReadDynamicNodes
    }
    #endregion AmoAggregationDesignDimension
}
