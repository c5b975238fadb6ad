using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using RC = GarbeNix.CarbonFramework;
using AO = Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCommand : AmoExtractBase
    {
        public static ICarbonObject Read(AO.Command originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Command", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadText(originalObject, carbonObject, filterProvider));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(AO.Command originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadText(AO.Command originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Text", () => originalObject.Text, filterProvider);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AO.Command originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            IList<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Command", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;

        }

        private static void BrowseAnnotations(AO.Command originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMiningModelPermission : AmoExtractBase
    {
        public static ICarbonObject Read(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MiningModelPermission", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
            Extract(() => ReadAllowBrowsing(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAllowDrillThrough(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentMiningStructure(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadProcess(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRead(originalObject, carbonObject, filterProvider));
            Extract(() => ReadReadDefinition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadRoleID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadWrite(originalObject, carbonObject, filterProvider));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadAllowBrowsing(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "AllowBrowsing", () => originalObject.AllowBrowsing, filterProvider);
        }

        private static void ReadAllowDrillThrough(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "AllowDrillThrough", () => originalObject.AllowDrillThrough, filterProvider);
        }

        private static void ReadAnnotations(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCreatedTimestamp(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }

        private static void ReadDescription(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadID(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        private static void ReadIsLoaded(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }

        private static void ReadLastSchemaUpdate(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }

        private static void ReadName(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadParentDatabase(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentMiningStructure(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentMiningStructure, "ParentMiningStructure", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentServer(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadProcess(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Process", () => originalObject.Process, filterProvider);
        }

        private static void ReadRead(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Read", () => originalObject.Read, filterProvider);
        }

        private static void ReadReadDefinition(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ReadDefinition", () => originalObject.ReadDefinition, filterProvider);
        }

        private static void ReadRole(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadRoleID(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "RoleID", () => originalObject.RoleID, filterProvider);
        }

        private static void ReadSiteID(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }

        private static void ReadWrite(AO.MiningModelPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Write", () => originalObject.Write, filterProvider);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AO.MiningModelPermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            IList<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MiningModelPermission", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;

        }

        private static void BrowseAnnotations(AO.MiningModelPermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }

}
