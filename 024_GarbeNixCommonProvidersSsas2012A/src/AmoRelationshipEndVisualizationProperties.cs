namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Dynamic;
    using System.Globalization;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoRelationshipEndVisualizationProperties : AmoExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            { throw new System.ArgumentNullException("carbonObject"); }
            ProviderExtractBase.Logger.Info((string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RelationshipEndVisualizationProperties", carbonObject.Parent == null ? string.Empty : ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName)));
            Extract(() => ReadCommonIdentifierPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadContextualNameRule(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDefaultDetailsPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayKeyPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFolderPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultImage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultMeasure(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSortPropertiesPosition(originalObject, carbonObject, filterProvider));
            ProviderExtractBase.Logger.Info((string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName)));
            return carbonObject;
        }

        private static void ReadCommonIdentifierPosition(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "CommonIdentifierPosition", () => originalObject.CommonIdentifierPosition, filterProvider); }

        private static void ReadContextualNameRule(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "ContextualNameRule", () => originalObject.ContextualNameRule, filterProvider); }

        private static void ReadDefaultDetailsPosition(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "DefaultDetailsPosition", () => originalObject.DefaultDetailsPosition, filterProvider); }

        private static void ReadDisplayKeyPosition(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "DisplayKeyPosition", () => originalObject.DisplayKeyPosition, filterProvider); }

        private static void ReadFolderPosition(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "FolderPosition", () => originalObject.FolderPosition, filterProvider); }

        private static void ReadIsDefaultImage(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "IsDefaultImage", () => originalObject.IsDefaultImage, filterProvider); }

        private static void ReadIsDefaultMeasure(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "IsDefaultMeasure", () => originalObject.IsDefaultMeasure, filterProvider); }

        private static void ReadSortPropertiesPosition(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "SortPropertiesPosition", () => originalObject.SortPropertiesPosition, filterProvider); }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.RelationshipEndVisualizationProperties originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool executeDynamicExtract = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : RelationshipEndVisualizationProperties", parent.ObjectName));
            if (!executeDynamicExtract)
            { return nodes; }
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
    }
}
