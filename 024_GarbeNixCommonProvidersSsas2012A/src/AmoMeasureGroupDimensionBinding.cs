using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoMeasureGroupDimensionBinding : AmoExtractBase
	{
		public static ICarbonObject Read( 
			MeasureGroupDimensionBinding originalObject,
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

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MeasureGroupDimensionBinding", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadCubeDimensionID(originalObject, carbonObject, filterProvider));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadCubeDimensionID(
			MeasureGroupDimensionBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider
		)
		{
			CreateProperty<string>(carbonObject, "CubeDimensionID", () => originalObject.CubeDimensionID, filterProvider);
		}
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			MeasureGroupDimensionBinding originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames
		)
		{
			bool shouldRead = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MeasureGroupDimensionBinding", parent.ObjectName));

			if (!shouldRead) return nodes;
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
