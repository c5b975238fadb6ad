namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	#region Using Directives

	using Microsoft.AnalysisServices;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections;
	using System.Collections.Generic;
	using System.Globalization;

	#endregion

	/// <summary>
	/// Manages extraction of an algorithm parameter collection object.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoAlgorithmParameterCollection : AmoExtractBase
	{
		#region Methods

		/// <summary>
		/// Reads the specified algorithm parameter collection extract settings.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">Current item index during item reading.</param>
		/// <param name="itemsCount">The number of items for item reading.</param>
		/// <returns>
		/// A carbon object instance loaded from the source algorithm parameter collection object.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">carbonObject</exception>
		public static ICarbonObject Read(AlgorithmParameterCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AlgorithmParameterCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		/// <summary>
		/// Reads the algorithm parameter collection count value and attach it to the carbon object model.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		private static void ReadCount(AlgorithmParameterCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		/// <summary>
		/// Reads the algorithm parameter collection items and attach them to the carbon object.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		private static void ReadItem(AlgorithmParameterCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateCollection<AlgorithmParameter>((ICollection)originalObject, carbonObject, AmoAlgorithmParameter.Read, (item) => item.Name, filterProvider, reporter, referenceResolver);
		}

		#endregion Methods

		#region Dynamic Methods

		/// <summary>
		/// Reads the dynamic properties of the specified algorithm parameter collection.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The dynamic parent node.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>
		/// An enumeration of the dynamic algorithm parameter collection child nodes.
		/// </returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AlgorithmParameterCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool shouldAnalyze = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AlgorithmParameterCollection", parent.ObjectName));
			if (!shouldAnalyze)
				return nodes;

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		/// <summary>
		/// Browses the item.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <param name="nodes">The nodes.</param>
		private static void BrowseItem(AlgorithmParameterCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes<AlgorithmParameter>((ICollection)originalObject, parent, nodes, (item) => item.Name, excludedTypeNames, AmoAlgorithmParameter.ReadDynamicNodes);
		}

		#endregion
	}
}
