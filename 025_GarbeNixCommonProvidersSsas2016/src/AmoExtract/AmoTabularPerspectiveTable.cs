namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Linq;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using m = Microsoft.AnalysisServices;
    
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularPerspectiveTable : AmoExtractBase
    {
        public static ICarbonObject Read(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if ((carbonObject == null))
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveTable", ((carbonObject.Parent == null) ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));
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
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        
        private static void ReadAnnotations(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<m.Tabular.PerspectiveTableAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, new CarbonConverter<m.Tabular.PerspectiveTableAnnotationCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveTableAnnotationCollection.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadIncludeAll(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IncludeAll", () => originalObject.IncludeAll, filterProvider);
        }
        
        private static void ReadIsRemoved(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        
        private static void ReadModifiedTime(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }
        
        private static void ReadName(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadObjectType(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<m.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        
        private static void ReadPerspective(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Perspective, "Perspective", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadPerspectiveColumns(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<m.Tabular.PerspectiveColumnCollection>(carbonObject, "PerspectiveColumns", () => originalObject.PerspectiveColumns, new CarbonConverter<m.Tabular.PerspectiveColumnCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveColumnCollection.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadPerspectiveHierarchies(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<m.Tabular.PerspectiveHierarchyCollection>(carbonObject, "PerspectiveHierarchies", () => originalObject.PerspectiveHierarchies, new CarbonConverter<m.Tabular.PerspectiveHierarchyCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveHierarchyCollection.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadPerspectiveMeasures(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<m.Tabular.PerspectiveMeasureCollection>(carbonObject, "PerspectiveMeasures", () => originalObject.PerspectiveMeasures, new CarbonConverter<m.Tabular.PerspectiveMeasureCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveMeasureCollection.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadTable(m.Tabular.PerspectiveTable originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
        }
        
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(m.Tabular.PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool readChildren = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveTable", parent.ObjectName));
            if ((readChildren == false))
            {
                return nodes;
            }
            Extract(() => BrowsePerspectiveColumns(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowsePerspectiveMeasures(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowsePerspectiveHierarchies(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowsePerspectiveColumns(m.Tabular.PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "PerspectiveColumns", () => originalObject.PerspectiveColumns, excludedTypeNames, new DynamicObjectReader<m.Tabular.PerspectiveColumnCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveColumnCollection.ReadDynamicNodes));
        }
        
        private static void BrowsePerspectiveMeasures(m.Tabular.PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "PerspectiveMeasures", () => originalObject.PerspectiveMeasures, excludedTypeNames, new DynamicObjectReader<m.Tabular.PerspectiveMeasureCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveMeasureCollection.ReadDynamicNodes));
        }
        
        private static void BrowsePerspectiveHierarchies(m.Tabular.PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "PerspectiveHierarchies", () => originalObject.PerspectiveHierarchies, excludedTypeNames, new DynamicObjectReader<m.Tabular.PerspectiveHierarchyCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveHierarchyCollection.ReadDynamicNodes));
        }
        
        private static void BrowseAnnotations(m.Tabular.PerspectiveTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, new DynamicObjectReader<m.Tabular.PerspectiveTableAnnotationCollection>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularPerspectiveTableAnnotationCollection.ReadDynamicNodes));
        }
    }
}
