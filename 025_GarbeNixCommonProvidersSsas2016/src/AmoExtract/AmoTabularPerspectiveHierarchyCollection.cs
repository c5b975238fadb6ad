using System;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Collections.Generic;
using Microsoft.AnalysisServices.Tabular;
using System.CodeDom.Compiler;
using CFP = GarbeNix.CarbonFramework.Providers;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
    public class AmoTabularPerspectiveHierarchyCollection
        : AmoExtractBase
    {
        public static ICarbonObject Read(
            Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyCollection originalObject, 
            ICarbonObject carbonObject, 
            IFilterProvider filterProvider, 
            IProgressReporter reporter,
            IReferenceResolver referenceResolver, 
            Int32 itemIndex, 
            Int32 itemsCount
        )
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }


            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveHierarchyCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        
        private static void ReadCount(Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);

            
        }
        private static void ReadIsReadOnly(Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);

            
        }
        private static void ReadItem(Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<PerspectiveHierarchy>(originalObject, 
                carbonObject, 
                AmoTabularPerspectiveHierarchy.Read, 
                (item) => (item as NamedMetadataObject).Name, 
                filterProvider, 
                reporter, 
                referenceResolver
            );

            
        }

        // Reading Dynamic Children 

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyCollection originalObject, 
            DynamicCarbonObjectNode parent, 
            ISet<String> excludedTypeNames
        )
        {
            
            Boolean StaticCompilation = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveHierarchyCollection", parent.ObjectName));
            if (StaticCompilation == false)
            {
                return nodes;
            }   

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(Microsoft.AnalysisServices.Tabular.PerspectiveHierarchyCollection originalObject,  DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<PerspectiveHierarchy>(
                originalObject, 
                parent, 
                nodes, 
                (item) => (item as NamedMetadataObject).Name, 
                excludedTypeNames,
                AmoTabularPerspectiveHierarchy.ReadDynamicNodes);
        }
    }
}
