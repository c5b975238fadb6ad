using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
	/// <summary>
	/// Extracts the annotations of a Tabular Variation (AmoTabularVariation reads its Annotations through this class).
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularVariationAnnotationCollection : AmoExtractBase
	{
		public static ICarbonObject Read(VariationAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularVariationAnnotationCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			Extract(() => CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider));
			Extract(() => CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider));
			Extract(() => CreateCollection<Annotation>(originalObject, carbonObject, AmoTabularAnnotation.Read, item => item.Name, filterProvider, reporter, referenceResolver));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(VariationAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularVariationAnnotationCollection", parent.ObjectName));
			Extract(() => AddDynamicCollectionNodes<Annotation>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularAnnotation.ReadDynamicNodes));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
