using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using log4net;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDataViewSetting : AmoExtractBase
	{



		#region Read
		public static ICarbonObject Read(System.Data.DataViewSetting originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider
			, IProgressReporter reporter
			, IReferenceResolver referenceResolver
			, int itemIndex
			, int itemsCount)
		{
			if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }

			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture,
					"Began Processing Object {0}.{1} : DataViewSetting", 
					carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
					carbonObject.ObjectName));


			#region Read Child Properties
			AmoExtractBase.Extract(() => ReadApplyDefaultSort(originalObject, carbonObject, filterProvider));

			#region Read 'DataViewManager'
			AmoExtractBase.Extract(() => ReadDataViewManager(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			#endregion Read 'DataViewManager'

			AmoExtractBase.Extract(() => ReadRowFilter(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadRowStateFilter(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadSort(originalObject, carbonObject, filterProvider));

			#region Read 'Table'
			AmoExtractBase.Extract(() => ReadTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			#endregion Read 'Table'
			#endregion Read Child Properties


			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture,
					"Finished Processing Object {0}", 
					carbonObject.ObjectName));
			return carbonObject;
		}
		
		
		private static void ReadApplyDefaultSort(System.Data.DataViewSetting originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "ApplyDefaultSort", () => originalObject.ApplyDefaultSort
				, filterProvider);
		}
		
		
		private static void ReadDataViewManager(System.Data.DataViewSetting originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider
			, IProgressReporter reporter
			, IReferenceResolver referenceResolver)
		{
			CreateObject<System.Data.DataViewManager>(carbonObject, "DataViewManager"
				, () => originalObject.DataViewManager
				, AmoDataViewManager.Read, filterProvider, reporter, referenceResolver);
		}
		
		
		private static void ReadRowFilter(System.Data.DataViewSetting originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "RowFilter", () => originalObject.RowFilter
				, filterProvider);
		}
		
		
		private static void ReadRowStateFilter(System.Data.DataViewSetting originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<System.Data.DataViewRowState>(carbonObject, "RowStateFilter", () => originalObject.RowStateFilter
				, filterProvider);
		}
		
		
		private static void ReadSort(System.Data.DataViewSetting originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "Sort", () => originalObject.Sort
				, filterProvider);
		}
		
		
		private static void ReadTable(System.Data.DataViewSetting originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider
			, IProgressReporter reporter
			, IReferenceResolver referenceResolver)
		{
			CreateObject<System.Data.DataTable>(carbonObject, "Table"
				, () => originalObject.Table
				, AmoDataTable.Read, filterProvider, reporter, referenceResolver);
		}
		
		#endregion Read

		#region ReadDynamicNodes
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(System.Data.DataViewSetting originalObject
			, DynamicCarbonObjectNode parent
			, ISet<String> excludedTypeNames)
		{
			const bool shouldYield = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture, 
					"Began reading dynamic children for object {0} : DataViewSetting", 
					parent.ObjectName));

			if (!shouldYield) { return nodes; }


			#region BrowseMe
			AmoExtractBase.Extract(() => BrowseDataViewManager(originalObject, parent, excludedTypeNames, nodes));

			AmoExtractBase.Extract(() => BrowseTable(originalObject, parent, excludedTypeNames, nodes));
			#endregion BrowseMe



			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture, 
					"Finished loading from dynamic object {0}", 
					parent.ObjectName));

			return nodes;
		}


		private static void BrowseDataViewManager(System.Data.DataViewSetting originalObject
			, DynamicCarbonObjectNode parent
			, ISet<String> excludedTypeNames
			, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<System.Data.DataViewManager>(parent
				, nodes
				, "DataViewManager"
				, () => originalObject.DataViewManager
				, excludedTypeNames
				, AmoDataViewManager.ReadDynamicNodes);
		}
		
		
		private static void BrowseTable(System.Data.DataViewSetting originalObject
			, DynamicCarbonObjectNode parent
			, ISet<String> excludedTypeNames
			, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<System.Data.DataTable>(parent
				, nodes
				, "Table"
				, () => originalObject.Table
				, excludedTypeNames
				, AmoDataTable.ReadDynamicNodes);
		}
		#endregion ReadDynamicNodes

	}
}
