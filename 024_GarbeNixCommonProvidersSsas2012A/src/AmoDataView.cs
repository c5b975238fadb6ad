namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;

    using GarbeNix.CarbonFramework.Providers;

    using GarbeNix.CarbonFramework;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataView : AmoExtractBase
    {

        public static ICarbonObject Read(System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataView", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadAllowDelete (originalObject, carbonObject, filterProvider));
			Extract(() => ReadAllowEdit (originalObject, carbonObject, filterProvider));
			Extract(() => ReadAllowNew (originalObject, carbonObject, filterProvider));
			Extract(() => ReadApplyDefaultSort (originalObject, carbonObject, filterProvider));
			Extract(() => ReadCount (originalObject, carbonObject, filterProvider));
			Extract(() => ReadDataViewManager (originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadDesignMode (originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsInitialized (originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem (originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadRowFilter (originalObject, carbonObject, filterProvider));
			Extract(() => ReadRowStateFilter (originalObject, carbonObject, filterProvider));
			Extract(() => ReadSort (originalObject, carbonObject, filterProvider));
			Extract(() => ReadTable (originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

		private static void ReadAllowDelete (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "AllowDelete", () => originalObject.AllowDelete, filterProvider);
		}
		
		private static void ReadAllowEdit (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "AllowEdit", () => originalObject.AllowEdit, filterProvider);
		}
		
		private static void ReadAllowNew (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "AllowNew", () => originalObject.AllowNew, filterProvider);
		}
		
		private static void ReadApplyDefaultSort (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "ApplyDefaultSort", () => originalObject.ApplyDefaultSort, filterProvider);
		}
		
		private static void ReadCount (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "Count", () => originalObject.Count, filterProvider);
		}
		
		private static void ReadDataViewManager (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject (carbonObject, "DataViewManager", () => originalObject.DataViewManager, AmoDataViewManager.Read, filterProvider, reporter, 
				referenceResolver);
		}
		
		private static void ReadDesignMode (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "DesignMode", () => originalObject.DesignMode, filterProvider);
		}
		
		private static void ReadIsInitialized (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "IsInitialized", () => originalObject.IsInitialized, filterProvider);
		}
		
		private static void ReadItem (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			int ItemIndex = 0;
			CreateCollection<System.Data.DataRowView> (originalObject, carbonObject, AmoDataRowView.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, 
				referenceResolver);
		}
		
		private static void ReadRowFilter (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "RowFilter", () => originalObject.RowFilter, filterProvider);
		}
		
		private static void ReadRowStateFilter (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "RowStateFilter", () => originalObject.RowStateFilter, filterProvider);
		}
		
		private static void ReadSort (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "Sort", () => originalObject.Sort, filterProvider);
		}
		
		private static void ReadTable (System.Data.DataView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject (carbonObject, "Table", () => originalObject.Table, AmoDataTable.Read, filterProvider, reporter, 
				referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(System.Data.DataView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool DoExtract = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataView", parent.ObjectName));

			if (!DoExtract)
			{
				return nodes;
			}
			
			Extract(() => BrowseDataViewManager (originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseTable (originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseItem (originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			
			return nodes;
		}
		
		private static void BrowseDataViewManager (System.Data.DataView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode (parent, nodes, "DataViewManager", () => originalObject.DataViewManager, excludedTypeNames, AmoDataViewManager.ReadDynamicNodes);
		}
		
		private static void BrowseTable (System.Data.DataView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode (parent, nodes, "Table", () => originalObject.Table, excludedTypeNames, AmoDataTable.ReadDynamicNodes);
		}
		
		private static void BrowseItem (System.Data.DataView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			int ItemIndex = 0;
			AddDynamicCollectionNodes<System.Data.DataRowView> (originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoDataRowView.ReadDynamicNodes);
		}
	}
}
