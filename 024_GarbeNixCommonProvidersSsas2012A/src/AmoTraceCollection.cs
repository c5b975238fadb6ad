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
	public class AmoTraceCollection : AmoExtractBase
	{
		public static ICarbonObject Read(TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TraceCollection", new object[2]
			{
        carbonObject.Parent == null ? (object) string.Empty : (object) carbonObject.Parent.ObjectName,
        (object) carbonObject.ObjectName
			}));
			Extract((System.Action)(() => ReadCount(originalObject, carbonObject, filterProvider)));
			Extract((System.Action)(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider)));
			Extract((System.Action)(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider)));
			Extract((System.Action)(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider)));
			Extract((System.Action)(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver)));
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Finished Processing Object {0}", new object[1]
			{
        (object) carbonObject.ObjectName
			}));
			return carbonObject;
		}

		private static void ReadCount(TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", (Func<int>)(() => originalObject.Count), filterProvider);
		}

		private static void ReadIsFixedSize(TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsFixedSize", (Func<bool>)(() => originalObject.IsFixedSize), filterProvider);
		}

		private static void ReadIsReadOnly(TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", (Func<bool>)(() => originalObject.IsReadOnly), filterProvider);
		}

		private static void ReadIsSynchronized(TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsSynchronized", (Func<bool>)(() => originalObject.IsSynchronized), filterProvider);
		}

		private static void ReadItem(TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateCollection<Trace>((System.Collections.ICollection)originalObject, carbonObject, (CarbonConverter<Trace>)((originalItem, parent, itemProvider, itemReporter, resolver, index, count) => AmoTrace.Read(originalItem, parent, itemProvider, itemReporter, resolver, index, count)), (Func<Trace, string>)(item => item.Name), filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TraceCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool readChildren = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TraceCollection", new object[1]
			{
        (object) parent.ObjectName
			}));
			if (!readChildren)
				return (IEnumerable<DynamicCarbonObjectNode>)nodes;
			Extract((System.Action)(() => BrowseItem(originalObject, parent, excludedTypeNames, (IList<DynamicCarbonObjectNode>)nodes)));
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", new object[1]
			{
        (object) parent.ObjectName
			}));
			return (IEnumerable<DynamicCarbonObjectNode>)nodes;
		}

		private static void BrowseItem(TraceCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicCollectionNodes<Trace>((System.Collections.ICollection)originalObject, parent, nodes, (Func<Trace, string>)(item => item.Name), excludedTypeNames, (DynamicObjectReader<Trace>)AmoTrace.ReadDynamicNodes);
		}
	}
}
