namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	
	/// <summary>
	/// This class provides the methods to read from an instance of <see cref="Microsoft.AnalysisServices.DataItemCollection" />.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDataItemCollection : AmoExtractBase
	{		
		/// <summary>
		/// Reads the information from <see cref="Microsoft.AnalysisServices.DataItemCollection" />.
		/// </summary>
		/// <param name="originalObject">The original object to read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		/// <param name="reporter">An optional progress reporter.</param>
		/// <param name="referenceResolver">An optional reference resolver.</param>
		/// <param name="itemIndex">The 1-based index number of the item being extracted from a collection.</param>
		/// <param name="itemsCount">The total number of items in the collection being extracted.</param>
		/// <returns>The carbon object recieved as a parameter.</returns>
		public static ICarbonObject Read(Microsoft.AnalysisServices.DataItemCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataItemCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));			
			
			Extract(() => { ReadCount(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });

			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			
			return carbonObject;
		}

		/// <summary>
		/// Read the value of the Count property of a <see cref="Microsoft.AnalysisServices.DataItemCollection" />, create a carbon property with the same name and data type, assign it the same value as the amo object's property and add it to the carbon parent. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		private static void ReadCount(Microsoft.AnalysisServices.DataItemCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{			
			CreateProperty<Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		/// <summary>
		/// Read the value of the Item property of a <see cref="Microsoft.AnalysisServices.DataItemCollection" />, create a carbon collection with the same name and load it with the carbon objects corresponding to the amo items. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		/// <param name="reporter">An optional progress reporter.</param>
		/// <param name="referenceResolver">An optional reference resolver.</param>
		private static void ReadItem(Microsoft.AnalysisServices.DataItemCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			var ItemIndex = 0;
			
			CreateCollection<Microsoft.AnalysisServices.DataItem>(originalObject, carbonObject, AmoDataItem.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
		}
		
		
		/// <summary>
		/// Read the dynamic information from an instance of <see cref="Microsoft.AnalysisServices.DataItemCollection" />.
		/// </summary>
		/// <param name="originalObject">The original object to read.</param>
		/// <param name="parent">The dynamic node being built upon.</param>
		/// <param name="excludedTypeNames">The names of the types to exclude from collecting child nodes.</param>
		/// <returns>The dynamic collection being built.</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.DataItemCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			var extractAllProperties = true;			
			var nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataItemCollection", parent.ObjectName));
			
			if (!extractAllProperties) { return nodes; }

			Extract(() => { BrowseItem(originalObject, parent, excludedTypeNames, nodes); });
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}
		
		/// <summary>
		/// Assign the value of <see cref="Microsoft.AnalysisServices.DataItemCollection.Item" /> to a <see cref="DynamicCarbonObjectNode" />.
		/// </summary>
		/// <param name="originalObject">The original object from which to copy the value.</param>
		/// <param name="parent">The dynamic node being built upon.</param>
		/// <param name="excludedTypeNames">The names of the types to exclude from collecting child nodes.</param>
		/// <param name="nodes">The collection being populated to which the new node is added.</param>
		private static void BrowseItem(Microsoft.AnalysisServices.DataItemCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			var ItemIndex = 0;

			AddDynamicCollectionNodes<global::Microsoft.AnalysisServices.DataItem>(originalObject, parent, nodes, item => CreateLabel ("Item", ref ItemIndex), excludedTypeNames, AmoDataItem.ReadDynamicNodes);
		}
		
	}
}
