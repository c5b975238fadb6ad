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
	public class AmoAssemblyCollection : AmoExtractBase
	{
		public static ICarbonObject Read(AssemblyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AssemblyCollection", new object[2]
			{
        carbonObject.Parent == null ? (object) string.Empty : (object) carbonObject.Parent.ObjectName,
        (object) carbonObject.ObjectName
			}));
			Extract((System.Action)(() => ReadCount(originalObject, carbonObject, filterProvider)));
			Extract((System.Action)(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider)));
			Extract((System.Action)(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider)));
			Extract((System.Action)(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider)));
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Finished Processing Object {0}", new object[1]
			{
        (object) carbonObject.ObjectName
			}));
			return carbonObject;
		}

		private static void ReadCount(AssemblyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", (Func<int>)(() => originalObject.Count), filterProvider);
		}

		private static void ReadIsFixedSize(AssemblyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsFixedSize", (Func<bool>)(() => originalObject.IsFixedSize), filterProvider);
		}

		private static void ReadIsReadOnly(AssemblyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", (Func<bool>)(() => originalObject.IsReadOnly), filterProvider);
		}

		private static void ReadIsSynchronized(AssemblyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsSynchronized", (Func<bool>)(() => originalObject.IsSynchronized), filterProvider);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AssemblyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool flag = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AssemblyCollection", new object[1]
			{
        (object) parent.ObjectName
			}));
			if (!flag)
				return (IEnumerable<DynamicCarbonObjectNode>)nodes;
			Logger.Info((object)string.Format((IFormatProvider)CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", new object[1]
			{
        (object) parent.ObjectName
			}));
			return (IEnumerable<DynamicCarbonObjectNode>)nodes;
		}

	}
}
