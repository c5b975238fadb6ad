using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.CodeDom.Compiler;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularColumnPermissionCollection : AmoExtractBase
    {

        public static ICarbonObject Read(ColumnPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularColumnPermissionCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        #region READ ATTRIBUTES

        private static void ReadCount(ColumnPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        private static void ReadIsReadOnly(ColumnPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        #endregion READ ATTRIBUTES

        #region READ COLLECTIONS

        private static void ReadItem(ColumnPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;
            CreateCollection(originalObject, carbonObject, AmoTabularColumnPermission.Read, (item) => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }

        #endregion READ COLLECTIONS

        #region READ DYNAMIC NODES

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ColumnPermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool IncludeDynamicExtract = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularColumnPermissionCollection", parent.ObjectName));
			if(IncludeDynamicExtract == false)
                return nodes;

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(ColumnPermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            int ItemIndex = 0;
            AddDynamicCollectionNodes(originalObject, parent, nodes, (item) => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoTabularColumnPermission.ReadDynamicNodes);
        }

        #endregion READ DYNAMIC NODES
    }
}
