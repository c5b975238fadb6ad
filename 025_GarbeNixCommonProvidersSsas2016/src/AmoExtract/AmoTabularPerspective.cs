using System;
using System.Collections.Generic;
using CodeDom = System.CodeDom;
using Globalization = System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    // <summary>
    // This is the object extract class for the SsasTabularPerspective node
    // </summary>
    [CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularPerspective : AmoExtractBase
    {
        public static CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
            
            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspective", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadPerspectiveTables(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }

        #region Properties
        private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", 
                          () => originalObject.Annotations, 
                          AmoTabularPerspectiveAnnotationCollection.Read, 
                          filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadDescription(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        
        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        
        private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }
        
        private static void ReadName(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        
        private static void ReadPerspectiveTables(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "PerspectiveTables", 
                          () => originalObject.PerspectiveTables, 
                          AmoTabularPerspectiveTableCollection.Read, 
                          filterProvider, reporter, referenceResolver);
        }
        #endregion
        
        #region Dynamic Nodes
        public static IEnumerable<CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var hasChildRelationships = true;
            var nodes = new List<CarbonFramework.Providers.DynamicCarbonObjectNode>();

            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspective", parent.ObjectName));
            if (!hasChildRelationships) return nodes;
            
            Extract(() => BrowsePerspectiveTables(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            
            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowsePerspectiveTables(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "PerspectiveTables", () => originalObject.PerspectiveTables, excludedTypeNames, AmoTabularPerspectiveTableCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Perspective originalObject, CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularPerspectiveAnnotationCollection.ReadDynamicNodes);
        }
        #endregion

    }
}
