using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoMeasureGroupBinding : AmoExtractBase
	{
		public static ICarbonObject Read( 
			MeasureGroupBinding originalObject,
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

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MeasureGroupBinding", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadCubeID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDataSourceID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFilter(originalObject, carbonObject, filterProvider));
			Extract(() => ReadMeasureGroupID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadPersistence(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRefreshInterval(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRefreshPolicy(originalObject, carbonObject, filterProvider));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadCubeID(
			MeasureGroupBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "CubeID", () => originalObject.CubeID, filterProvider);
		}

		private static void ReadDataSourceID(
			MeasureGroupBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "DataSourceID", () => originalObject.DataSourceID, filterProvider);
		}

		private static void ReadFilter(
			MeasureGroupBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "Filter", () => originalObject.Filter, filterProvider);
		}

		private static void ReadMeasureGroupID(
			MeasureGroupBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "MeasureGroupID", () => originalObject.MeasureGroupID, filterProvider);
		}

		private static void ReadPersistence(
			MeasureGroupBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<PersistenceType>(carbonObject, "Persistence", () => originalObject.Persistence, filterProvider);
		}

		private static void ReadRefreshInterval(
			MeasureGroupBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<System.TimeSpan>(carbonObject, "RefreshInterval", () => originalObject.RefreshInterval, filterProvider);
		}

		private static void ReadRefreshPolicy(
			MeasureGroupBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<RefreshPolicy>(carbonObject, "RefreshPolicy", () => originalObject.RefreshPolicy, filterProvider);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			MeasureGroupBinding originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames
		)
		{
			bool shouldRead = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MeasureGroupBinding", parent.ObjectName));

			if (!shouldRead) return nodes;
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
