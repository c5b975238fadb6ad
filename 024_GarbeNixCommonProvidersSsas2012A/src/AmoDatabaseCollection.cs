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
	public class AmoDatabaseCollection : AmoExtractBase
	{
		public static ICarbonObject Read(DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DatabaseCollection", new object[2]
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

		private static void ReadCount(DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		private static void ReadIsFixedSize(DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
		}

		private static void ReadIsReadOnly(DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}

		private static void ReadIsSynchronized(DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}

		private static void ReadItem(DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateCollection<Database>((System.Collections.ICollection)originalObject, carbonObject, (CarbonConverter<Database>)((originalItem, parent, itemProvider, itemReporter, resolver, index, count) => AmoDatabase.Read(originalItem, parent, itemProvider, itemReporter, resolver, index, count)), (Func<Database, string>)(item => item.Name), filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DatabaseCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool readChildren = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DatabaseCollection", new object[1]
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

		private static void BrowseItem(DatabaseCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicCollectionNodes<Database>((System.Collections.ICollection)originalObject, parent, nodes, (Func<Database, string>)(item => item.Name), excludedTypeNames, (DynamicObjectReader<Database>)AmoDatabase.ReadDynamicNodes);
		}
	}
}
