using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	/// <summary>
	/// Extracts a <see cref="Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection" /> collection.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularAttributeHierarchyAnnotationCollection : AmoExtractBase
	{

		/// <summary>
		/// Read method for the <see cref="Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection" /> collection.
		/// </summary>
		/// <param name="originalObject">The AttributeHierarchyAnnotationCollection object.</param>
		/// <param name="carbonObject">The carbon object to populate.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The progress reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">The item index.</param>
		/// <param name="itemsCount">The number of items.</param>
		/// <returns>The populated carbon object.</returns>
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularAttributeHierarchyAnnotationCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));

			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}

		#region Collection ReadMethods
		/// <summary>
		/// Major control cell for Count element.
		/// </summary>
		/// <param name="originalObject">The AttributeHierarchyAnnotationCollection object.</param>
		/// <param name="carbonObject">The carbon object to populate.</param>
		/// <param name="filterProvider">The filter provider.</param>
		private static void ReadCount(Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		/// <summary>
		/// Major control cell for IsReadOnly element.
		/// </summary>
		/// <param name="originalObject">The AttributeHierarchyAnnotationCollection object.</param>
		/// <param name="carbonObject">The carbon object to populate.</param>
		/// <param name="filterProvider">The filter provider.</param>
		private static void ReadIsReadOnly(Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}

		/// <summary>
		/// Major control cell for Item element.
		/// </summary>
		/// <param name="originalObject">The AttributeHierarchyAnnotationCollection object.</param>
		/// <param name="carbonObject">The carbon object to populate.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The progress reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		private static void ReadItem(Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateCollection(originalObject, carbonObject, AmoTabularAnnotation.Read, item => item.Name, filterProvider, reporter, referenceResolver);
		}

		#endregion

		/// <summary>
		/// Dynamic read method for the <see cref="Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection" /> collection.
		/// </summary>
		/// <param name="originalObject">The AttributeHierarchyAnnotationCollection object.</param>
		/// <param name="parent">The parent dynamic node.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>The dynamic child nodes.</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
		    const bool isCollection = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularAttributeHierarchyAnnotationCollection", parent.ObjectName));

			if (!isCollection)
			{
				return nodes;
			}

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

		/// <summary>
		/// Major control cell for Item element.
		/// </summary>
		/// <param name="originalObject">The AttributeHierarchyAnnotationCollection object.</param>
		/// <param name="parent">The parent dynamic node.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <param name="nodes">The nodes.</param>
		private static void BrowseItem(Microsoft.AnalysisServices.Tabular.AttributeHierarchyAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularAnnotation.ReadDynamicNodes);
		}

	}

}
