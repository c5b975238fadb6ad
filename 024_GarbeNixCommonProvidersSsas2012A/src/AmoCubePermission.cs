namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCubePermission :
        AmoExtractBase
    {
        public static ICarbonObject Read(CubePermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CubePermission",
                (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


            Extract(() => { ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadCellPermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadCreatedTimestamp(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadDescription(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadDimensionPermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadIsLoaded(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadName(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadParentDatabase(originalObject, carbonObject, referenceResolver); });
            Extract(() => { ReadParentServer(originalObject, carbonObject, referenceResolver); });
            Extract(() => { ReadProcess(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadRead(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadReadDefinition(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadReadSourceData(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadRole(originalObject, carbonObject, referenceResolver); });
            Extract(() => { ReadRoleID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadSiteID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadWrite(originalObject, carbonObject, filterProvider); });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCellPermissions(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<CellPermissionCollection>(carbonObject, "CellPermissions", () => originalObject.CellPermissions, AmoCellPermissionCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCreatedTimestamp(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }

        private static void ReadDescription(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadDimensionPermissions(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<CubeDimensionPermissionCollection>(carbonObject, "DimensionPermissions", () => originalObject.DimensionPermissions, AmoCubeDimensionPermissionCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadID(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        private static void ReadIsLoaded(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }

        private static void ReadLastSchemaUpdate(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }

        private static void ReadName(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadParentDatabase(CubePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentServer(CubePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadProcess(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Process", () => originalObject.Process, filterProvider);
        }

        private static void ReadRead(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Read", () => originalObject.Read, filterProvider);
        }

        private static void ReadReadDefinition(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ReadDefinition", () => originalObject.ReadDefinition, filterProvider);
        }

        private static void ReadReadSourceData(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ReadSourceData", () => originalObject.ReadSourceData, filterProvider);
        }

        private static void ReadRole(CubePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadRoleID(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "RoleID", () => originalObject.RoleID, filterProvider);
        }

        private static void ReadSiteID(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }

        private static void ReadWrite(CubePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Write", () => originalObject.Write, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CubePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CubePermission", parent.ObjectName));

            Extract(() => { BrowseDimensionPermissions(originalObject, parent, excludedTypeNames, nodes); });
            Extract(() => { BrowseCellPermissions(originalObject, parent, excludedTypeNames, nodes); });
            Extract(() => { BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes); });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseDimensionPermissions(CubePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "DimensionPermissions", () => originalObject.DimensionPermissions, excludedTypeNames, AmoCubeDimensionPermissionCollection.ReadDynamicNodes);
        }

        private static void BrowseCellPermissions(CubePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "CellPermissions", () => originalObject.CellPermissions, excludedTypeNames, AmoCellPermissionCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(CubePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
