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
    public class AmoLevel : AmoExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            { throw new System.ArgumentNullException("carbonObject"); }
            ProviderExtractBase.Logger.Info((string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Level", carbonObject.Parent == null ? string.Empty : ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName)));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadHideMemberIf(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDimension(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSourceAttribute(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSourceAttributeID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            ProviderExtractBase.Logger.Info((string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName)));
            return carbonObject;
        }

        private static void ReadAnnotations(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        { ProviderExtractBase.CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver); }

        private static void ReadDescription(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider); }

        private static void ReadHideMemberIf(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "HideMemberIf", () => originalObject.HideMemberIf, filterProvider); }

        private static void ReadID(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider); }

        private static void ReadName(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider); }

        private static void ReadParentDatabase(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        { ProviderExtractBase.CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver); }

        private static void ReadParentDimension(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        { ProviderExtractBase.CreateDeferredReference(() => originalObject.ParentDimension, "ParentDimension", "Direct", carbonObject, referenceResolver); }

        private static void ReadParentServer(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        { ProviderExtractBase.CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver); }

        private static void ReadSiteID(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider); }

        private static void ReadSourceAttribute(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        { ProviderExtractBase.CreateDeferredReference(() => originalObject.SourceAttribute, "SourceAttribute", "Direct", carbonObject, referenceResolver); }

        private static void ReadSourceAttributeID(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        { ProviderExtractBase.CreateProperty(carbonObject, "SourceAttributeID", () => originalObject.SourceAttributeID, filterProvider); }

        private static void ReadTranslations(Microsoft.AnalysisServices.Level originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        { ProviderExtractBase.CreateObject(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver); }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Level originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool executeDynamicExtract = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Level", parent.ObjectName));
            if (!executeDynamicExtract)
            { return nodes; }
            Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseTranslations(Microsoft.AnalysisServices.Level originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        { ProviderExtractBase.AddDynamicNode(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes); }

        private static void BrowseAnnotations(Microsoft.AnalysisServices.Level originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        { ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes); }
    }
}
