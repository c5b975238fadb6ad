using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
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
	public class AmoFoldingParameters: AmoExtractBase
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
			FoldingParameters originalObject,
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
				"Began Processing Object {0}.{1} : FoldingParameters",
				carbonObject.Parent == null
				? string.Empty
				: carbonObject.Parent.ObjectName,
				carbonObject.ObjectName
				)
				);
			Extract(() => ReadFoldCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFoldIndex(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFoldMaxCases(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFoldTargetAttribute(originalObject, carbonObject, filterProvider));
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
		/// Reads the FoldCount value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadFoldCount(
			FoldingParameters originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<int>
				(
				carbonObject,
				"FoldCount",
				() => originalObject.FoldCount,
				filterProvider
				);
		}

		/// <summary>
		/// Reads the FoldIndex value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadFoldIndex(
			FoldingParameters originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<int>
				(
				carbonObject,
				"FoldIndex",
				() => originalObject.FoldIndex,
				filterProvider
				);
		}

		/// <summary>
		/// Reads the FoldMaxCases value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadFoldMaxCases(
			FoldingParameters originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<long>
				(
				carbonObject,
				"FoldMaxCases",
				() => originalObject.FoldMaxCases,
				filterProvider
				);
		}

		/// <summary>
		/// Reads the FoldTargetAttribute value
		/// </summary>
		/// <param name="originalObject">The original SSAS Object</param>
		/// <param name="carbonObject">The carbon object being populated</param>
		/// <param name="filterProvider">The current filter provider</param>
		private static void ReadFoldTargetAttribute(
			FoldingParameters originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<string>
				(
				carbonObject,
				"FoldTargetAttribute",
				() => originalObject.FoldTargetAttribute,
				filterProvider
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
			FoldingParameters originalObject,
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
				"Began reading dynamic children for object {0} : FoldingParameters",
				parent.ObjectName
				)
				);
			if(!CollectionEnabled)
			{
				return nodes;
			}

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
	}
}
