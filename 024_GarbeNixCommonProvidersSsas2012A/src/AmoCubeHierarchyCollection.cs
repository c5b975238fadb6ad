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
	public class AmoCubeHierarchyCollection: AmoExtractBase
	{
		public static ICarbonObject Read(CubeHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			if (carbonObject == null) throw new ArgumentNullException("carbonObject");
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CubeHierarchyCollection", carbonObject.Parent == null ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
			return carbonObject;
		}

		private static void ReadCount(CubeHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		private static void ReadIsFixedSize(CubeHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
		}

		private static void ReadIsReadOnly(CubeHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}

		private static void ReadIsSynchronized(CubeHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}

		private static void ReadItem(CubeHierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateCollection<CubeHierarchy>(originalObject, carbonObject, AmoCubeHierarchy.Read, item => item.HierarchyID, filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CubeHierarchyCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
		{
			Boolean include = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CubeHierarchyCollection", parent.ObjectName));
			if (! include)
			{
			    return nodes;
			}
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseItem(CubeHierarchyCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes<CubeHierarchy>(originalObject, parent, nodes, item => item.HierarchyID, excludedTypeNames, AmoCubeHierarchy.ReadDynamicNodes);
		}
	}
}
