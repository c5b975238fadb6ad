using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDimensionBinding : AmoExtractBase
	{
		public static ICarbonObject Read( 
			DimensionBinding originalObject,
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

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DimensionBinding", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadDataSourceID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDimensionID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadPersistence(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRefreshInterval(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRefreshPolicy(originalObject, carbonObject, filterProvider));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadDataSourceID(
			DimensionBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "DataSourceID", () => originalObject.DataSourceID, filterProvider);
		}

		private static void ReadDimensionID(
			DimensionBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "DimensionID", () => originalObject.DimensionID, filterProvider);
		}

		private static void ReadPersistence(
			DimensionBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<PersistenceType>(carbonObject, "Persistence", () => originalObject.Persistence, filterProvider);
		}

		private static void ReadRefreshInterval(
			DimensionBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<System.TimeSpan>(carbonObject, "RefreshInterval", () => originalObject.RefreshInterval, filterProvider);
		}

		private static void ReadRefreshPolicy(
			DimensionBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<RefreshPolicy>(carbonObject, "RefreshPolicy", () => originalObject.RefreshPolicy, filterProvider);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			DimensionBinding originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames
		)
		{
			bool shouldRead = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DimensionBinding", parent.ObjectName));

			if (!shouldRead) return nodes;
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
