namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using GarbeNix.Common.Messages;
	using GarbeNix.Common.Providers.Ssas.Properties;
	using System;
	using System.Collections.Generic;
	using System.CodeDom.Compiler;
	using System.Globalization;
	using Microsoft.AnalysisServices;
	using Microsoft.AnalysisServices.Tabular;

	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularColumnAnnotationCollection : AmoExtractBase
	{
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularColumnAnnotationCollection", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

			#region AmoTabularColumnAnnotationCollection

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            #endregion
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
		}
#region AmoTabularColumnAnnotationCollection Methods

		private static void ReadCount(Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "Count", 
				() => originalObject.Count, 
				filterProvider);
		}

		private static void ReadIsReadOnly(Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", 
				() => originalObject.IsReadOnly, 
				filterProvider);
		}

		private static void ReadItem(Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateCollection<Microsoft.AnalysisServices.Tabular.Annotation>(originalObject,
				carbonObject,
				AmoTabularAnnotation.Read,
				item => ((Microsoft.AnalysisServices.Tabular.NamedMetadataObject)(item)).Name,
				filterProvider, reporter, referenceResolver);
		}
#endregion
#region AmoTabularColumnAnnotationCollection Dynamic

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool processing = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularColumnAnnotationCollection", parent.ObjectName));

			if (!processing)
			{
				return nodes;
			}
			#region AmoTabularColumnAnnotationCollectionDynamic

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            #endregion
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
		}

		private static void BrowseItem(Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicCollectionNodes(originalObject, parent, nodes,
				item => ((Microsoft.AnalysisServices.Tabular.NamedMetadataObject)(item)).Name,
				excludedTypeNames,
				AmoTabularAnnotation.ReadDynamicNodes);
        }
#endregion
	}
}
