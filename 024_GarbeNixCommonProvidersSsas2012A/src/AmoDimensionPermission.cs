namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using GarbeNix.Common.Providers.Ssas;
    using System.CodeDom.Compiler;

    /// <summary>
    /// Represents a class for Reading a AmoDimensionPermission CarbonObject from a AmoDimensionPermission object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDimensionPermission : AmoExtractBase
    {
        /// <summary>
        /// Read AMO object to a DimensionPermission CarbonObject
        /// </summary>
        /// <param name="originalObject">AMO Object for extraction</param>
        /// <param name="carbonObject">Carbon Object to keep extracted data</param>
        /// <param name="filterProvider">Filter to skip properties</param>
        /// <param name="reporter">Progress reporter to update the UI</param>
        /// <param name="referenceResolver"> Object instance location for the resultant AMO object after extraction</param>
        /// <param name="itemIndex"> Current item no. in the list of similar items</param>
        /// <param name="itemsCount"> Total similar item count</param>
        public static ICarbonObject Read(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DimensionPermission", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
            Extract(() => ReadAllowedRowsExpression(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAttributePermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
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

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadAllowedRowsExpression(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "AllowedRowsExpression", () => { return originalObject.AllowedRowsExpression; }, filterProvider);
        }

        private static void ReadAnnotations(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => { return originalObject.Annotations; }, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAttributePermissions(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<AttributePermissionCollection>(carbonObject, "AttributePermissions", () => { return originalObject.AttributePermissions; }, AmoAttributePermissionCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCreatedTimestamp(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // This is setting created date of the object.
            CreateProperty<DateTime>(carbonObject, "CreatedTimestamp", () => { return originalObject.CreatedTimestamp; }, filterProvider);
        }

        private static void ReadDescription(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Description", () => { return originalObject.Description; }, filterProvider);
        }

        private static void ReadID(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // Setting the ID of the object here
            CreateProperty<string>(carbonObject, "ID", () => { return originalObject.ID; }, filterProvider);
        }

        private static void ReadIsLoaded(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsLoaded", () => { return originalObject.IsLoaded; }, filterProvider);
        }

        private static void ReadLastSchemaUpdate(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // This is setting the date the object's schema was updated.
            CreateProperty<DateTime>(carbonObject, "LastSchemaUpdate", () => { return originalObject.LastSchemaUpdate; }, filterProvider);
        }

        private static void ReadName(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
        }

        private static void ReadParentDatabase(DimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentDatabase; }, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentServer(DimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.ParentServer; }, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadProcess(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "Process", () => { return originalObject.Process; }, filterProvider);
        }

        private static void ReadRead(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ReadAccess>(carbonObject, "Read", () => { return originalObject.Read; }, filterProvider);
        }

        private static void ReadReadDefinition(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ReadDefinitionAccess>(carbonObject, "ReadDefinition", () => { return originalObject.ReadDefinition; }, filterProvider);
        }

        private static void ReadRole(DimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => { return originalObject.Role; }, "Role", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadRoleID(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "RoleID", () => { return originalObject.RoleID; }, filterProvider);
        }

        private static void ReadSiteID(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "SiteID", () => { return originalObject.SiteID; }, filterProvider);
        }

        private static void ReadWrite(DimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<WriteAccess>(carbonObject, "Write", () => { return originalObject.Write; }, filterProvider);
        }

        /// <summary>
        /// Generates the dynamic child nodes for a DimensionPermission object.
        /// </summary>
        /// <param name="originalObject">The original AMO object.</param>
        /// <param name="parent">Indicates the parent node to be used as a base for the dynamic nodes.</param>
        /// <param name="excludedTypeNames">Indiciates the nodes to ignore if they appear</param>
        /// <returns>A list of DynamicCarbonObjectNodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DimensionPermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DimensionPermission", parent.ObjectName));

            Extract(() => BrowseAttributePermissions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAttributePermissions(DimensionPermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "AttributePermissions", () => { return originalObject.AttributePermissions; }, excludedTypeNames, AmoAttributePermissionCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(DimensionPermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => { return originalObject.Annotations; }, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
