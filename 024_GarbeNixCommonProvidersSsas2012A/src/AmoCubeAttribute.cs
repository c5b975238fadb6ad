namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using Microsoft.AnalysisServices;

    using GarbeNix.Common.Providers.Ssas;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCubeAttribute
        : AmoExtractBase
    {
        public static ICarbonObject Read(CubeAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CubeAttribute", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            Extract(delegate { ReadAggregationUsage(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(delegate { ReadAttribute(originalObject, carbonObject, referenceResolver); });
            Extract(delegate { ReadAttributeHierarchyEnabled(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadAttributeHierarchyOptimizedState(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadAttributeHierarchyVisible(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadAttributeID(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadParentCube(originalObject, carbonObject, referenceResolver); });
            Extract(delegate { ReadParentDatabase(originalObject, carbonObject, referenceResolver); });
            Extract(delegate { ReadParentServer(originalObject, carbonObject, referenceResolver); });

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }

        private static void ReadAggregationUsage(CubeAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<AggregationUsage>(carbonObject, "AggregationUsage", () => originalObject.AggregationUsage, filterProvider);
        }

        private static void ReadAnnotations(CubeAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAttribute(CubeAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<DimensionAttribute>(() => originalObject.Attribute, "Attribute", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadAttributeHierarchyEnabled(CubeAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "AttributeHierarchyEnabled", () => originalObject.AttributeHierarchyEnabled, filterProvider);
        }

        private static void ReadAttributeHierarchyOptimizedState(CubeAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<OptimizationType>(carbonObject, "AttributeHierarchyOptimizedState", () => originalObject.AttributeHierarchyOptimizedState, filterProvider);
        }

        private static void ReadAttributeHierarchyVisible(CubeAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "AttributeHierarchyVisible", () => originalObject.AttributeHierarchyVisible, filterProvider);
        }

        private static void ReadAttributeID(CubeAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider);
        }

        private static void ReadParentCube(CubeAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Cube>(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentDatabase(CubeAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentServer(CubeAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CubeAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CubeAttribute", parent.ObjectName));
    
            Extract(delegate { BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes); });
            
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseAnnotations(CubeAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
