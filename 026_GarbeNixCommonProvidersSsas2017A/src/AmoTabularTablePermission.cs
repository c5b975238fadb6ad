using Microsoft.AnalysisServices.Tabular;

using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;

using static GarbeNix.CarbonFramework.Providers.ProviderExtractBase;
using ObjectType = Microsoft.AnalysisServices.Tabular.ObjectType;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularTablePermission
        : AmoExtractBase
    {

        public static ICarbonObject Read(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException(nameof(carbonObject));
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularTablePermission", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadColumnPermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadErrorMessage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFilterExpression(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMetadataPermission(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTable(originalObject, carbonObject, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }


        private static void ReadColumnPermissions(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ColumnPermissions", () => originalObject.ColumnPermissions, AmoTabularColumnPermissionCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadErrorMessage(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ErrorMessage", () => originalObject.ErrorMessage, filterProvider);
        }

        private static void ReadFilterExpression(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "FilterExpression", () => originalObject.FilterExpression, filterProvider);
        }

        private static void ReadIsRemoved(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadMetadataPermission(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "MetadataPermission", () => originalObject.MetadataPermission, filterProvider);
        }

        private static void ReadModifiedTime(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        private static void ReadName(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadObjectType(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        private static void ReadRole(TablePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadState(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "State", () => originalObject.State, filterProvider);
        }

        private static void ReadTable(TablePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TablePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool readChildren = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularTablePermission", parent.ObjectName));

            if (!readChildren)
            {
                return nodes;
            }

            Extract(() => BrowseColumnPermissions(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseColumnPermissions(TablePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ColumnPermissions", () => originalObject.ColumnPermissions, excludedTypeNames, AmoTabularColumnPermissionCollection.ReadDynamicNodes);
        }
    }
}
