namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Globalization;
	using Microsoft.AnalysisServices;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoCubePermissionCollection : AmoExtractBase
	{
		public static ICarbonObject Read(
			CubePermissionCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
			int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");

			Logger.Info(string.Format(CultureInfo.CurrentCulture,
				"Began Processing Object {0}.{1} : CubePermissionCollection",
				carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
				carbonObject.ObjectName));

			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			Logger.Info(string.Format(CultureInfo.CurrentCulture,
				"Finished Processing Object {0}",
				carbonObject.ObjectName));

			return carbonObject;
		}

		private static void ReadCount(
			CubePermissionCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<int>(carbonObject, "Count",
				() => originalObject.Count, filterProvider);
		}

		private static void ReadIsFixedSize(
			CubePermissionCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "IsFixedSize",
				() => originalObject.IsFixedSize, filterProvider);
		}

		private static void ReadIsReadOnly(
			CubePermissionCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "IsReadOnly",
				() => originalObject.IsReadOnly, filterProvider);
		}

		private static void ReadIsSynchronized(
			CubePermissionCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "IsSynchronized",
				() => originalObject.IsSynchronized, filterProvider);
		}

		private static void ReadItem(
			CubePermissionCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver)
		{
			CreateCollection<CubePermission>(originalObject, carbonObject, AmoCubePermission.Read,
				item => item.Name, filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			CubePermissionCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames)
		{
			var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture,
				"Began reading dynamic children for object {0} : CubePermissionCollection",
				parent.ObjectName));

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(string.Format(CultureInfo.CurrentCulture,
				"Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

		private static void BrowseItem(
			CubePermissionCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes<CubePermission>(originalObject, parent, nodes,
				item => item.Name, excludedTypeNames,
				AmoCubePermission.ReadDynamicNodes);
		}
	}
}
