namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using CarbonFramework;
    using CarbonFramework.Providers;
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularLevel : AmoExtractBase
    {
        public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) 
            { 
                throw new ArgumentNullException("carbonObject"); 
            }

            Logger.Info(
                string.Format(
                CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : TabularLevel",
                ((carbonObject.Parent == null) ? string.Empty : ((ICarbonObjectNameTree) carbonObject.Parent).ObjectName), 
                ((ICarbonObjectNameTree) carbonObject).ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadColumn(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadHierarchy(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadOrdinal(originalObject, carbonObject, filterProvider));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, "Finished Processing Object {0}", 
                    ((ICarbonObjectNameTree) carbonObject).ObjectName));

            return carbonObject;
        }

        private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.LevelAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularLevelAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadColumn(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Column>(() => originalObject.Column, "Column", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadDescription(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(
                carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadHierarchy(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Hierarchy>(() => originalObject.Hierarchy, "Hierarchy", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Boolean>(
                carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        
        private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.DateTime>(
                carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }
        
        private static void ReadName(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(
                carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(
                carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        
        private static void ReadOrdinal(Microsoft.AnalysisServices.Tabular.Level originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Int32>(
                carbonObject, "Ordinal", () => originalObject.Ordinal, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Level originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool breakOnError = true;
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, 
                    "Began reading dynamic children for object {0} : TabularLevel", 
                    parent.ObjectName));

            if (!breakOnError) 
            { 
                return nodes; 
            }

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
        
        private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Level originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(
                parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularLevelAnnotationCollection.ReadDynamicNodes);
        }
    }
}
