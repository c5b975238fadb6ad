namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMiningStructurePermission : AmoExtractBase
    {
        public static ICarbonObject Read(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : MiningStructurePermission", 
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName));

            Extract(() => ReadAllowDrillThrough(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadProcess(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRead(originalObject, carbonObject, filterProvider));
            Extract(() => ReadReadDefinition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadRoleID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadWrite(originalObject, carbonObject, filterProvider));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAllowDrillThrough(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject,
                "AllowDrillThrough",
                delegate () { return originalObject.AllowDrillThrough; },
                filterProvider);
        }

        private static void ReadAnnotations(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<global::Microsoft.AnalysisServices.AnnotationCollection>(carbonObject,
                "Annotations",
                delegate () { return originalObject.Annotations; },
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadCreatedTimestamp(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.DateTime>(carbonObject,
                "CreatedTimestamp",
                delegate () { return originalObject.CreatedTimestamp; },
                filterProvider);
        }

        private static void ReadDescription(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "Description",
                delegate () { return originalObject.Description; },
                filterProvider);
        }

        private static void ReadID(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "ID",
                delegate () { return originalObject.ID; },
                filterProvider);
        }

        private static void ReadIsLoaded(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject,
                "IsLoaded",
                delegate () { return originalObject.IsLoaded; },
                filterProvider);
        }

        private static void ReadLastSchemaUpdate(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.DateTime>(carbonObject,
                "LastSchemaUpdate",
                delegate () { return originalObject.LastSchemaUpdate; },
                filterProvider);
        }

        private static void ReadName(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "Name",
                delegate () { return originalObject.Name; },
                filterProvider);
        }

        private static void ReadParentDatabase(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<global::Microsoft.AnalysisServices.Database>(
                delegate () { return originalObject.ParentDatabase; },
                "ParentDatabase",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadParentServer(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<global::Microsoft.AnalysisServices.Server>(
                delegate () { return originalObject.ParentServer; },
                "ParentServer",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadProcess(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject,
                "Process",
                delegate () { return originalObject.Process; },
                filterProvider);
        }

        private static void ReadRead(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<global::Microsoft.AnalysisServices.ReadAccess>(carbonObject,
                "Read",
                delegate () { return originalObject.Read; },
                filterProvider);
        }

        private static void ReadReadDefinition(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<global::Microsoft.AnalysisServices.ReadDefinitionAccess>(carbonObject,
                "ReadDefinition",
                delegate () { return originalObject.ReadDefinition; },
                filterProvider);
        }

        private static void ReadRole(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<global::Microsoft.AnalysisServices.Role>(
                delegate () { return originalObject.Role; },
                "Role",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadRoleID(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "RoleID",
                delegate () { return originalObject.RoleID; },
                filterProvider);
        }

        private static void ReadSiteID(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.String>(carbonObject,
                "SiteID",
                delegate () { return originalObject.SiteID; },
                filterProvider);
        }

        private static void ReadWrite(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<global::Microsoft.AnalysisServices.WriteAccess>(carbonObject,
                "Write",
                delegate () { return originalObject.Write; },
                filterProvider);
        }
    
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool allowDynamicReading = true;
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MiningStructurePermission", parent.ObjectName));
            if (!allowDynamicReading)
            {
                return nodes;
            }

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAnnotations(global::Microsoft.AnalysisServices.MiningStructurePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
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
