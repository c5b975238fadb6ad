using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.CodeDom.Compiler;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularPerspectiveTable : AmoExtractBase
    {

        public static ICarbonObject Read(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveTable", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadIncludeAll(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadPerspective(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadPerspectiveColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadPerspectiveHierarchies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadPerspectiveMeasures(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadTable(originalObject, carbonObject, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        #region READ ATTRIBUTES

        private static void ReadAnnotations(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularPerspectiveTableAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadIncludeAll(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IncludeAll", () => originalObject.IncludeAll, filterProvider);
        }
        private static void ReadIsRemoved(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        private static void ReadModifiedTime(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }
        private static void ReadName(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadObjectType(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        #endregion READ ATTRIBUTES

        #region READ COLLECTIONS

        #endregion READ COLLECTIONS

        #region READ OBJECTS

        private static void ReadPerspective(PerspectiveTable originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Perspective>(() => originalObject.Perspective, "Perspective", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadPerspectiveColumns(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "PerspectiveColumns", () => originalObject.PerspectiveColumns, AmoTabularPerspectiveColumnCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadPerspectiveHierarchies(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "PerspectiveHierarchies", () => originalObject.PerspectiveHierarchies, AmoTabularPerspectiveHierarchyCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadPerspectiveMeasures(PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "PerspectiveMeasures", () => originalObject.PerspectiveMeasures, AmoTabularPerspectiveMeasureCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadTable(PerspectiveTable originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Table>(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
        }

        #endregion READ OBJECTS

        #region READ DYNAMIC NODES

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool IncludeDynamicExtract = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveTable", parent.ObjectName));
			if(IncludeDynamicExtract == false)
                return nodes;

            Extract(() => BrowsePerspectiveColumns(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowsePerspectiveMeasures(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowsePerspectiveHierarchies(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowsePerspectiveColumns(PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "PerspectiveColumns", () => originalObject.PerspectiveColumns, excludedTypeNames, AmoTabularPerspectiveColumnCollection.ReadDynamicNodes);
        }

        private static void BrowsePerspectiveMeasures(PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "PerspectiveMeasures", () => originalObject.PerspectiveMeasures, excludedTypeNames, AmoTabularPerspectiveMeasureCollection.ReadDynamicNodes);
        }

        private static void BrowsePerspectiveHierarchies(PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "PerspectiveHierarchies", () => originalObject.PerspectiveHierarchies, excludedTypeNames, AmoTabularPerspectiveHierarchyCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularPerspectiveTableAnnotationCollection.ReadDynamicNodes);
		}

        #endregion READ DYNAMIC NODES
    }
}
