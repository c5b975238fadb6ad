using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	///<summary>
	///This class was the contractItem
	///</summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoMiningModelPermissionCollection: AmoExtractBase
	{
		/// <summary>
		/// Reads the component information into the object tree
		/// </summary>
		/// <param name="originalObject">The object being read from</param>
		/// <param name="carbonObject">The tree being read in to</param>
		/// <param name="filterProvider">The current filter entity provider</param>
		/// <param name="reporter">The progress reporter</param>
		/// <param name="referenceResolver">The current reference resolver</param>
		/// <param name="itemIndex">The index within the snapshot</param>
		/// <param name="itemsCount">The total count of all items in the snapshot</param>
		public static ICarbonObject Read(
			MiningModelPermissionCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
			int itemsCount)
		{
			if(carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			ProviderExtractBase.Logger.Info
				(
				string.Format
				(
				CultureInfo.CurrentCulture,
				"Began Processing Object {0}.{1} : MiningModelPermissionCollection",
				carbonObject.Parent == null
				? string.Empty
				: carbonObject.Parent.ObjectName,
				carbonObject.ObjectName
				)
				);
			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			ProviderExtractBase.Logger.Info
				(
				string.Format
				(
				CultureInfo.CurrentCulture,
				"Finished Processing Object {0}",
				carbonObject.ObjectName)
				);
			return carbonObject;
		}

		/// <summary>
		/// Reads the Count value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadCount(
			MiningModelPermissionCollection originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<int>
				(
				carbonObject,
				"Count",
				() => originalObject.Count,
				filterProvider
				);
		}

		/// <summary>
		/// Reads the IsFixedSize value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadIsFixedSize(
			MiningModelPermissionCollection originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<bool>
				(
				carbonObject,
				"IsFixedSize",
				() => originalObject.IsFixedSize,
				filterProvider
				);
		}

		/// <summary>
		/// Reads the IsReadOnly value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadIsReadOnly(
			MiningModelPermissionCollection originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<bool>
				(
				carbonObject,
				"IsReadOnly",
				() => originalObject.IsReadOnly,
				filterProvider
				);
		}

		/// <summary>
		/// Reads the IsSynchronized value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadIsSynchronized(
			MiningModelPermissionCollection originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<bool>
				(
				carbonObject,
				"IsSynchronized",
				() => originalObject.IsSynchronized,
				filterProvider
				);
		}

		/// <summary>
		/// Reads the Item value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		/// <param name="reporter">The current progress reporter</param>
		/// <param name="referenceResolver">The current reference resolver</param>
		private static void ReadItem(
			MiningModelPermissionCollection originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver)
		{
			CreateCollection<MiningModelPermission>
				(
				originalObject,
				carbonObject,
				AmoMiningModelPermission.Read,
				item => item.Name,
				filterProvider,
				reporter,
				referenceResolver
				);
		}

		/// <summary>
		/// Reads the dynamic object nodes for the dynamic object tree
		/// </summary>
		/// <param name="originalObject">The object being read from</param>
		/// <param name="parent">The dynamic parent being read in to</param>
		/// <param name="excludedTypeNames">The names of types to be excluded</param>
		/// <returns>A collection of dynamic carbon object nodes to be added as children of the parent dynamic object node</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes
			(
			MiningModelPermissionCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames)
		{
			const bool CollectionEnabled = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info
				(
				string.Format
				(
				CultureInfo.CurrentCulture,
				"Began reading dynamic children for object {0} : MiningModelPermissionCollection",
				parent.ObjectName
				)
				);
			if(!CollectionEnabled)
			{
				return nodes;
			}

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			ProviderExtractBase.Logger.Info
				(
				string.Format
				(
				CultureInfo.CurrentCulture,
				"Finished loading from dynamic object {0}",
				parent.ObjectName
				)
				);

			return nodes;
		}

		/// <summary>
		/// Reads the Item value of dynamic object type
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="parent">The dynamic carbon parent being constructed</param>
		/// <param name="excludedTypeNames">The names of types on the tree to be excluded</param>
		/// <param name="nodes">The dynamic nodes that have been built thus far</param>
		private static void BrowseItem(
			MiningModelPermissionCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes<MiningModelPermission>
				(
				originalObject,
				parent,
				nodes,
				item => item.Name,
				excludedTypeNames,
				AmoMiningModelPermission.ReadDynamicNodes
				);
		}
	}
}
