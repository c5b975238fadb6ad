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
    public class AmoTabularHierarchyAnnotationCollection : AmoExtractBase
    {
        public static ICarbonObject Read(m.Tabular.HierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if ((carbonObject == null))
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularHierarchyAnnotationCollection", ((carbonObject.Parent == null) ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        
        private static void ReadCount(m.Tabular.HierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        
        private static void ReadIsReadOnly(m.Tabular.HierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        
        private static void ReadItem(m.Tabular.HierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<m.Tabular.Annotation>(originalObject, carbonObject, new CarbonConverter<m.Tabular.Annotation>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularAnnotation.Read), (m.Tabular.Annotation item) => item.Name, filterProvider, reporter, referenceResolver);
        }
        
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(m.Tabular.HierarchyAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool readChildren = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularHierarchyAnnotationCollection", parent.ObjectName));
            if ((readChildren == false))
            {
                return nodes;
            }
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowseItem(m.Tabular.HierarchyAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<m.Tabular.Annotation>(originalObject, parent, nodes, (m.Tabular.Annotation item) => item.Name, excludedTypeNames, new DynamicObjectReader<m.Tabular.Annotation>(GarbeNix.Common.Providers.Ssas2016.AmoExtract.AmoTabularAnnotation.ReadDynamicNodes));
        }
    }
}
