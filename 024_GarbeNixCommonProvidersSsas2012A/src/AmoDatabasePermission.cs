namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    // DatabasePermission Reader Generated 6/29/2017 2:00:57 PM
    /// <summary>
    /// Extraction Class Reading DatabasePermission Object Type
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDatabasePermission : AmoExtractBase
    {
        /// <summary>
        /// Reads the Processing carbon object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The carbon object.</param>
        /// <returns>The carbon object.</returns>
        public static ICarbonObject Read(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DatabasePermission", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAdminister(originalObject, carbonObject, filterProvider));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));

            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));

            Extract(() => ReadID(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));

            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));

            Extract(() => ReadName(originalObject, carbonObject, filterProvider));

            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadProcess(originalObject, carbonObject, filterProvider));

            Extract(() => ReadRead(originalObject, carbonObject, filterProvider));

            Extract(() => ReadReadDefinition(originalObject, carbonObject, filterProvider));

            Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadRoleID(originalObject, carbonObject, filterProvider));

            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));

            Extract(() => ReadWrite(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAdminister(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "Administer", () => originalObject.Administer, filterProvider);
        }

        private static void ReadAnnotations(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, (o, c, f, r, rr, ii, ic) => AmoAnnotationCollection.Read(o, c, f, r, rr, ii, ic), filterProvider, reporter, referenceResolver);
        }

        private static void ReadCreatedTimestamp(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }

        private static void ReadDescription(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadID(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        private static void ReadIsLoaded(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }

        private static void ReadLastSchemaUpdate(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }

        private static void ReadName(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadParentServer(DatabasePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadProcess(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "Process", () => originalObject.Process, filterProvider);
        }

        private static void ReadRead(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ReadAccess>(carbonObject, "Read", () => originalObject.Read, filterProvider);
        }

        private static void ReadReadDefinition(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ReadDefinitionAccess>(carbonObject, "ReadDefinition", () => originalObject.ReadDefinition, filterProvider);
        }

        private static void ReadRole(DatabasePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadRoleID(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "RoleID", () => originalObject.RoleID, filterProvider);
        }

        private static void ReadSiteID(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }

        private static void ReadWrite(DatabasePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.WriteAccess>(carbonObject, "Write", () => originalObject.Write, filterProvider);
        }

        /// <summary>
        /// Reads the dynamic nodes.
        /// </summary>
        /// <param name="originalObject">The property holder.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">Excluded type names used to filter out types that should not be displayed.</param>
        /// <returns>Enumerable of dynamic child nodes</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DatabasePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DatabasePermission", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseAnnotations(DatabasePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, (o, p, e) => AmoAnnotationCollection.ReadDynamicNodes(o, p, e));
        }

    }   // End Class
}       // End Namespace
