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
	public class AmoRoleCollection : AmoExtractBase
	{
		public static ICarbonObject Read(RoleCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RoleCollection", new object[2]
			{
        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
        carbonObject.ObjectName
			}));
			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", new object[1]
			{
        carbonObject.ObjectName
			}));
			return carbonObject;
		}

		private static void ReadCount(RoleCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		private static void ReadIsFixedSize(RoleCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
		}

		private static void ReadIsReadOnly(RoleCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}

		private static void ReadIsSynchronized(RoleCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}

		private static void ReadItem(RoleCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateCollection<Role>((System.Collections.ICollection)originalObject, carbonObject, (CarbonConverter<Role>)((originalItem, parent, itemProvider, itemReporter, resolver, index, count) => AmoRole.Read(originalItem, parent, itemProvider, itemReporter, resolver, index, count)), (Func<Role, string>)(item => item.Name), filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(RoleCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool readChildren = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : RoleCollection", new object[1]
			{
        parent.ObjectName
			}));
			if (!readChildren)
				return nodes;
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", new object[1]
			{
        parent.ObjectName
			}));
			return nodes;
		}

		private static void BrowseItem(RoleCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicCollectionNodes<Role>((System.Collections.ICollection)originalObject, parent, nodes, (Func<Role, string>)(item => item.Name), excludedTypeNames, (DynamicObjectReader<Role>)AmoRole.ReadDynamicNodes);
		}
	}
}
