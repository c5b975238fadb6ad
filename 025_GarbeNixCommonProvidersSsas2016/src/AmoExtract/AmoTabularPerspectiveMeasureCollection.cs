namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using CarbonFramework;
    using CarbonFramework.Providers;
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularPerspectiveMeasureCollection : AmoExtractBase
    {
        public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.PerspectiveMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) 
            { 
                throw new ArgumentNullException("carbonObject"); 
            }

            Logger.Info(
                string.Format(
                CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : TabularPerspectiveMeasureCollection",
                ((carbonObject.Parent == null) ? string.Empty : ((ICarbonObjectNameTree) carbonObject.Parent).ObjectName), 
                ((ICarbonObjectNameTree) carbonObject).ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, "Finished Processing Object {0}", 
                    ((ICarbonObjectNameTree) carbonObject).ObjectName));

            return carbonObject;
        }

        private static void ReadCount(Microsoft.AnalysisServices.Tabular.PerspectiveMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Int32>(
                carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        
        private static void ReadIsReadOnly(Microsoft.AnalysisServices.Tabular.PerspectiveMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Boolean>(
                carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        
        private static void ReadItem(Microsoft.AnalysisServices.Tabular.PerspectiveMeasureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateCollection<Microsoft.AnalysisServices.Tabular.PerspectiveMeasure>(
                originalObject, carbonObject, AmoTabularPerspectiveMeasure.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }
        
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.PerspectiveMeasureCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool breakOnError = true;
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, 
                    "Began reading dynamic children for object {0} : TabularPerspectiveMeasureCollection", 
                    parent.ObjectName));

            if (!breakOnError) 
            { 
                return nodes; 
            }

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
        
        private static void BrowseItem(Microsoft.AnalysisServices.Tabular.PerspectiveMeasureCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicCollectionNodes(
                originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularPerspectiveMeasure.ReadDynamicNodes);
        }
    }
}
