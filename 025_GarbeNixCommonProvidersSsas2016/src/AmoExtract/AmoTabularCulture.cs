using System;
using System.Collections.Generic;
using CodeDom = System.CodeDom;
using Globalization = System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    // <summary>
    // This is the object extract class for the SsasTabularCulture node
    // </summary>
    [CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularCulture : AmoExtractBase
    {
        public static CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
            
            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularCulture", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLinguisticMetadata(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }

        #region Properties
        private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", 
                          () => originalObject.Annotations, 
                          AmoTabularCultureAnnotationCollection.Read, 
                          filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        
        private static void ReadLinguisticMetadata(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "LinguisticMetadata", 
                          () => originalObject.LinguisticMetadata, 
                          AmoTabularLinguisticMetadata.Read, 
                          filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }
        
        private static void ReadName(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadObjectTranslations(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ObjectTranslations", 
                          () => originalObject.ObjectTranslations, 
                          AmoTabularObjectTranslationCollection.Read, 
                          filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        
        private static void ReadStructureModifiedTime(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
        }
        #endregion
        
        #region Dynamic Nodes
        public static IEnumerable<CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var hasChildRelationships = true;
            var nodes = new List<CarbonFramework.Providers.DynamicCarbonObjectNode>();

            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularCulture", parent.ObjectName));
            if (!hasChildRelationships) return nodes;
            
            Extract(() => BrowseObjectTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseLinguisticMetadata(originalObject, parent, excludedTypeNames, nodes));
            
            Logger.Info(string.Format(Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowseObjectTranslations(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ObjectTranslations", () => originalObject.ObjectTranslations, excludedTypeNames, AmoTabularObjectTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularCultureAnnotationCollection.ReadDynamicNodes);
        }
        
        private static void BrowseLinguisticMetadata(Microsoft.AnalysisServices.Tabular.Culture originalObject, CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "LinguisticMetadata", () => originalObject.LinguisticMetadata, excludedTypeNames, AmoTabularLinguisticMetadata.ReadDynamicNodes);
        }
        #endregion

    }
}
