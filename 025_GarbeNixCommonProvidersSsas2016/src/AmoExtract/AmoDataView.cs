using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataView : AmoExtractBase
    {
        public static ICarbonObject Read(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            Logger.Info(
                (string.Format(CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : DataView",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName)));

            Extract(() =>
            {
                ReadAllowDelete(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadAllowEdit(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadAllowNew(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadApplyDefaultSort(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadCount(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadDataViewManager(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });

            Extract(() =>
            {
                ReadDesignMode(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadIsInitialized(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });

            Extract(() =>
            {
                ReadRowFilter(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadRowStateFilter(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadSort(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadTable(originalObject, carbonObject, referenceResolver);
            });
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAllowDelete(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "AllowDelete",
                () => originalObject.AllowDelete,
                filterProvider);
        }

        private static void ReadAllowEdit(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "AllowEdit",
                () => originalObject.AllowEdit,
                filterProvider);
        }

        private static void ReadAllowNew(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "AllowNew",
                () => originalObject.AllowNew,
                filterProvider);
        }

        private static void ReadApplyDefaultSort(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "ApplyDefaultSort",
                () => originalObject.ApplyDefaultSort,
                filterProvider);
        }

        private static void ReadCount(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Count",
                () => originalObject.Count,
                filterProvider);
        }

        private static void ReadDataViewManager(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "DataViewManager",
                () => originalObject.DataViewManager,
                AmoDataViewManager.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadDesignMode(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "DesignMode",
                () => originalObject.DesignMode,
                filterProvider);
        }

        private static void ReadIsInitialized(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "IsInitialized",
                () => originalObject.IsInitialized,
                filterProvider);
        }

        private static void ReadItem(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            var ItemIndex = 0;
            CreateCollection<DataRowView>(
                originalObject,
                carbonObject,
                AmoDataRowView.Read,
                (item) => CreateLabel("Item", ref ItemIndex),
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadRowFilter(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "RowFilter",
                () => originalObject.RowFilter,
                filterProvider);
        }

        private static void ReadRowStateFilter(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "RowStateFilter",
                () => originalObject.RowStateFilter,
                filterProvider);
        }

        private static void ReadSort(DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Sort",
                () => originalObject.Sort,
                filterProvider);
        }

        private static void ReadTable(DataView originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<DataTable>(
                () => originalObject.Table,
                "Table",
                "Direct",
                carbonObject,
                referenceResolver);
        }
 
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataView", parent.ObjectName));

            Extract(() =>
            {
                BrowseDataViewManager(originalObject, parent, excludedTypeNames, nodes);
            });

            Extract(() =>
            {
                BrowseItem(originalObject, parent, excludedTypeNames, nodes);
            });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseDataViewManager(DataView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "DataViewManager",
                () => originalObject.DataViewManager,
                excludedTypeNames,
                AmoDataViewManager.ReadDynamicNodes
            );
        }

        private static void BrowseItem(DataView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            var ItemIndex = 0;
            AddDynamicCollectionNodes<DataRowView>(
                originalObject,
                parent,
                nodes,
                (item) => CreateLabel("Item", ref ItemIndex),
                excludedTypeNames,
                AmoDataRowView.ReadDynamicNodes
            );
        }
    }
}
