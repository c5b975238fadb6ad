namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

	/// <summary>
	/// Represents a wrapper class to a DimensionCollection object.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public  class AmoDimensionCollection : AmoExtractBase
	{
		/// <summary>
		/// Reads the specified original object.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">Index of the item.</param>
		/// <param name="itemsCount">The items count.</param>
		/// <returns>ICarbonObject.</returns>
		public static ICarbonObject Read(Microsoft.AnalysisServices.DimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if(carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DimensionCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		/// <summary>
		/// Reads the count.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadCount(Microsoft.AnalysisServices.DimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			#pragma warning disable 612
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
			#pragma warning restore 612
		}

		/// <summary>
		/// Reads the is fixed size.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadIsFixedSize(Microsoft.AnalysisServices.DimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
		}

		/// <summary>
		/// Reads the is read only.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadIsReadOnly(Microsoft.AnalysisServices.DimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}

		/// <summary>
		/// Reads the is synchronized.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadIsSynchronized(Microsoft.AnalysisServices.DimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}

		/// <summary>
		/// Reads the item.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadItem(Microsoft.AnalysisServices.DimensionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateCollection<Microsoft.AnalysisServices.Dimension >(originalObject, carbonObject, AmoDimension.Read, item => item.Name, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
		/// Reads the dynamic nodes.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>The list of reader nodes.</returns>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.DimensionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool isValid = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DimensionCollection", parent.ObjectName));

			if (!isValid)
			{
				return nodes;
			}

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		/// <summary>
		/// Browses the item.
		/// </summary>
		/// <param name="original">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <param name="nodes">The nodes.</param>
		/// <exception cref="System.ArgumentNullException">original</exception>
		private static void BrowseItem(Microsoft.AnalysisServices.DimensionCollection original, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicCollectionNodes<global::Microsoft.AnalysisServices.Dimension>(
                original,
                parent,
                nodes,
                item => item.Name,
                excludedTypeNames,
                AmoDimension.ReadDynamicNodes);
		}
	}
}
