using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoCellPermissionCollection: AmoExtractBase
	{
		public static ICarbonObject Read(CellPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			if (carbonObject == null) throw new ArgumentNullException("carbonObject");
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CellPermissionCollection", carbonObject.Parent == null ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
			return carbonObject;
		}

		private static void ReadCount(CellPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		private static void ReadIsFixedSize(CellPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
		}

		private static void ReadIsReadOnly(CellPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}

		private static void ReadIsSynchronized(CellPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}

		private static void ReadItem(CellPermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			Int32 ItemIndex = 0;
			CreateCollection<CellPermission>(originalObject, carbonObject, AmoCellPermission.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CellPermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
		{
			Boolean include = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CellPermissionCollection", parent.ObjectName));
			if (! include)
			{
			    return nodes;
			}
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseItem(CellPermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			Int32 ItemIndex = 0;
			AddDynamicCollectionNodes<CellPermission>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoCellPermission.ReadDynamicNodes);
		}
	}
}
