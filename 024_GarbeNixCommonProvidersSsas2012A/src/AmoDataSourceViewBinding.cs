using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDataSourceViewBinding : AmoExtractBase
	{
		public static ICarbonObject Read( 
			DataSourceViewBinding originalObject,
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
			int itemsCount
		)
		{
			if (carbonObject == null)
			{
				throw new System.ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSourceViewBinding", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadDataSourceViewID(originalObject, carbonObject, filterProvider));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadDataSourceViewID(
			DataSourceViewBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "DataSourceViewID", () => originalObject.DataSourceViewID, filterProvider);
		}
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			DataSourceViewBinding originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames
		)
		{
			bool shouldRead = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataSourceViewBinding", parent.ObjectName));

			if (!shouldRead) return nodes;
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
