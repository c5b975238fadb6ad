namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using Microsoft.AnalysisServices;

	/// <summary>
	/// Extract MeasureGroups.Partition.Aggregations.Aggregation.Instances.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoAggregationInstanceDimension : AmoExtractBase
	{
		/// <summary>
		/// Method to Read the values of the Amo System Object to a Carbon System Object.
		/// </summary>
		/// <param name="originalObject">Instance of the Amo System Object.</param>
		/// <param name="carbonObject">Instance of the Carbon System Object.</param>
		/// <param name="filterProvider">The provider that decides whether any given node should be filtered out.</param>
		/// <param name="reporter">The provider that will write to the results window.</param>
		/// <param name="referenceResolver">The provider that will hold all System Objects and be able to return any System Object.</param>
		/// <param name="itemIndex">The current index of the object in a list.</param>
		/// <param name="itemsCount">The count of all items in a list.</param>
		/// <returns>Carbon System Object that was passed into the method.</returns>
		public static ICarbonObject Read(
			AggregationInstanceDimension originalObject,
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
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(String.Format(
				CultureInfo.CurrentCulture,
				"Began Processing Object {0}.{1} : {2}",
				carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName,
				carbonObject.ObjectName,
				"AggregationInstanceDimension"));

			Extract(() =>
			{
				ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(() =>
			{
				ReadAttributes(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(() =>
			{
				ReadCubeDimensionID(originalObject, carbonObject, filterProvider);
			});

			Logger.Info(String.Format(
				CultureInfo.CurrentCulture,
				"Finished Processing Object {0}",
				carbonObject.ObjectName));

			return carbonObject;
		}

		private static void ReadAnnotations(
			AggregationInstanceDimension originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver
		)
		{
			CreateObject(
				carbonObject,
				"Annotations",
				() => originalObject.Annotations,
				AmoAnnotationCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		private static void ReadAttributes(
			AggregationInstanceDimension originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver
		)
		{
			CreateObject(
				carbonObject,
				"Attributes",
				() => originalObject.Attributes,
				AmoAggregationInstanceAttributeCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		private static void ReadCubeDimensionID(
			AggregationInstanceDimension originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider
		)
		{
			CreateProperty(
				carbonObject,
				"CubeDimensionID",
				() => originalObject.CubeDimensionID,
				filterProvider);
		}

		/// <summary>
		/// Recursively reads an instance of the object into new dynamic nodes.
		/// </summary>
		/// <param name="originalObject">Instance of the Amo System Object.</param>
		/// <param name="parent">The dynamic node that should be the parent of whatever is being read here.</param>
		/// <param name="excludedTypeNames">Any object types being excluded from the process.</param>
		/// <returns>A resulting enumerable group of dynamic children within the originalObject instance where the dynamic child nodes are direct descendents of the given parent.</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationInstanceDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			var section = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(String.Format(
				CultureInfo.CurrentCulture,
				"Began reading dynamic children for object {0} : AggregationInstanceDimension",
				parent.ObjectName));

			if (!section)
			{
				return nodes;
			}

			Extract(() =>
			{
				BrowseAttributes(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes);
			});

			Logger.Info(String.Format(
				CultureInfo.CurrentCulture,
				"Finished loading from dynamic object {0}",
				parent.ObjectName));

			return nodes;
		}

		private static void BrowseAttributes(AggregationInstanceDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(
				parent,
				nodes,
				"Attributes",
				() => originalObject.Attributes,
				excludedTypeNames,
				AmoAggregationInstanceAttributeCollection.ReadDynamicNodes);
		}

		private static void BrowseAnnotations(AggregationInstanceDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(
				parent,
				nodes,
				"Annotations",
				() => originalObject.Annotations,
				excludedTypeNames,
				AmoAnnotationCollection.ReadDynamicNodes);
		}
	}
}
