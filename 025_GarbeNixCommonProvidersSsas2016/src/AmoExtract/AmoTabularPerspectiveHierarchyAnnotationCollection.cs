using System;
using System.Collections.Generic;
using System.Globalization;
using System.ComponentModel.Composition;
using System.Data.SqlClient;
using Microsoft.AnalysisServices.Tabular;

using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularPerspectiveHierarchyAnnotationCollection : AmoExtractBase
	{
		public static ICarbonObject Read(PerspectiveHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveHierarchyAnnotationCollection", (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));


			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}


		private static void ReadCount(PerspectiveHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}


		private static void ReadIsReadOnly(PerspectiveHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}


		private static void ReadItem(PerspectiveHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateCollection<Annotation>(originalObject, carbonObject, AmoTabularAnnotation.Read, (item) => item.Name, filterProvider, reporter, referenceResolver);
		}


		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveHierarchyAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool returnResults = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveHierarchyAnnotationCollection", parent.ObjectName));
			if (!returnResults)
			{
				return nodes;
			}

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseItem(PerspectiveHierarchyAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicCollectionNodes<Annotation>(originalObject, parent, nodes, (item) => item.Name, excludedTypeNames, AmoTabularAnnotation.ReadDynamicNodes);
		}

	}
}
