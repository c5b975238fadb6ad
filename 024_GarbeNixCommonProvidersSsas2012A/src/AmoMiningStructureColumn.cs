namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMiningStructureColumn : AmoExtractBase
    {
        public static ICarbonObject Read(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : MiningStructureColumn", 
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentMiningStructure(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<global::Microsoft.AnalysisServices.AnnotationCollection>(carbonObject,
                "Annotations",
                delegate () { return originalObject.Annotations; },
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadDescription(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "Description",
                delegate () { return originalObject.Description; },
                filterProvider);
        }

        private static void ReadID(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "ID",
                delegate () { return originalObject.ID; },
                filterProvider);
        }

        private static void ReadName(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "Name",
                delegate () { return originalObject.Name; },
                filterProvider);
        }

        private static void ReadParentDatabase(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<global::Microsoft.AnalysisServices.Database>(
                delegate () { return originalObject.ParentDatabase; },
                "ParentDatabase",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadParentMiningStructure(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<global::Microsoft.AnalysisServices.MiningStructure>(
                delegate () { return originalObject.ParentMiningStructure; },
                "ParentMiningStructure",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadParentServer(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<global::Microsoft.AnalysisServices.Server>(
                delegate () { return originalObject.ParentServer; },
                "ParentServer",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadSiteID(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "SiteID",
                delegate () { return originalObject.SiteID; },
                filterProvider);
        }
    
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool allowDynamicReading = true;
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MiningStructureColumn", parent.ObjectName));
            if (!allowDynamicReading)
            {
                return nodes;
            }

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAnnotations(global::Microsoft.AnalysisServices.MiningStructureColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<global::Microsoft.AnalysisServices.AnnotationCollection>(parent,
                nodes,
                "Annotations",
                delegate () { return originalObject.Annotations; },
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
