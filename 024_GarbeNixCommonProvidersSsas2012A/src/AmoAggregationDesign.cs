using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using log4net;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoAggregationDesign : AmoExtractBase
	{



		#region Read
		public static ICarbonObject Read(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider
			, IProgressReporter reporter
			, IReferenceResolver referenceResolver
			, int itemIndex
			, int itemsCount)
		{
			if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }

			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture,
					"Began Processing Object {0}.{1} : AggregationDesign", 
					carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
					carbonObject.ObjectName));


			#region Read Child Properties
			#region Read 'Aggregations'
			AmoExtractBase.Extract(() => ReadAggregations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			#endregion Read 'Aggregations'

			#region Read 'Annotations'
			AmoExtractBase.Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			#endregion Read 'Annotations'

			AmoExtractBase.Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));

			#region Read 'Dimensions'
			AmoExtractBase.Extract(() => ReadDimensions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			#endregion Read 'Dimensions'

			AmoExtractBase.Extract(() => ReadEstimatedPerformanceGain(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadEstimatedRows(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadID(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadName(originalObject, carbonObject, filterProvider));

			AmoExtractBase.Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));

			AmoExtractBase.Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));

			AmoExtractBase.Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

			AmoExtractBase.Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
			#endregion Read Child Properties


			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture,
					"Finished Processing Object {0}", 
					carbonObject.ObjectName));
			return carbonObject;
		}
		
		
		private static void ReadAggregations(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider
			, IProgressReporter reporter
			, IReferenceResolver referenceResolver)
		{
			CreateObject<Microsoft.AnalysisServices.AggregationCollection>(carbonObject, "Aggregations"
				, () => originalObject.Aggregations
				, AmoAggregationCollection.Read, filterProvider, reporter, referenceResolver);
		}
		
		
		private static void ReadAnnotations(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider
			, IProgressReporter reporter
			, IReferenceResolver referenceResolver)
		{
			CreateObject<Microsoft.AnalysisServices.AnnotationCollection>(carbonObject, "Annotations"
				, () => originalObject.Annotations
				, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}
		
		
		private static void ReadCreatedTimestamp(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<System.DateTime>(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp
				, filterProvider);
		}
		
		
		private static void ReadDescription(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "Description", () => originalObject.Description
				, filterProvider);
		}
		
		
		private static void ReadDimensions(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider
			, IProgressReporter reporter
			, IReferenceResolver referenceResolver)
		{
			CreateObject<Microsoft.AnalysisServices.AggregationDesignDimensionCollection>(carbonObject, "Dimensions"
				, () => originalObject.Dimensions
				, AmoAggregationDesignDimensionCollection.Read, filterProvider, reporter, referenceResolver);
		}
		
		
		private static void ReadEstimatedPerformanceGain(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<int>(carbonObject, "EstimatedPerformanceGain", () => originalObject.EstimatedPerformanceGain
				, filterProvider);
		}
		
		
		private static void ReadEstimatedRows(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<long>(carbonObject, "EstimatedRows", () => originalObject.EstimatedRows
				, filterProvider);
		}
		
		
		private static void ReadID(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "ID", () => originalObject.ID
				, filterProvider);
		}
		
		
		private static void ReadIsLoaded(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "IsLoaded", () => originalObject.IsLoaded
				, filterProvider);
		}
		
		
		private static void ReadLastSchemaUpdate(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<System.DateTime>(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate
				, filterProvider);
		}
		
		
		private static void ReadName(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "Name", () => originalObject.Name
				, filterProvider);
		}
		
		
		private static void ReadParentCube(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference<Microsoft.AnalysisServices.Cube>(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
		}
		
		
		private static void ReadParentDatabase(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference<Microsoft.AnalysisServices.Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
		}
		
		
		private static void ReadParentServer(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference<Microsoft.AnalysisServices.Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
		}
		
		
		private static void ReadSiteID(Microsoft.AnalysisServices.AggregationDesign originalObject
			, ICarbonObject carbonObject
			, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "SiteID", () => originalObject.SiteID
				, filterProvider);
		}
		#endregion Read

		#region ReadDynamicNodes
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.AggregationDesign originalObject
			, DynamicCarbonObjectNode parent
			, ISet<String> excludedTypeNames)
		{
			const bool shouldYield = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture, 
					"Began reading dynamic children for object {0} : AggregationDesign", 
					parent.ObjectName));

			if (!shouldYield) { return nodes; }


			#region BrowseMe
			AmoExtractBase.Extract(() => BrowseDimensions(originalObject, parent, excludedTypeNames, nodes));

			AmoExtractBase.Extract(() => BrowseAggregations(originalObject, parent, excludedTypeNames, nodes));

			AmoExtractBase.Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
			#endregion BrowseMe



			Logger.Info(
				String.Format(
					CultureInfo.CurrentCulture, 
					"Finished loading from dynamic object {0}", 
					parent.ObjectName));

			return nodes;
		}


		private static void BrowseDimensions(Microsoft.AnalysisServices.AggregationDesign originalObject
			, DynamicCarbonObjectNode parent
			, ISet<String> excludedTypeNames
			, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<Microsoft.AnalysisServices.AggregationDesignDimensionCollection>(parent
				, nodes
				, "Dimensions"
				, () => originalObject.Dimensions
				, excludedTypeNames
				, AmoAggregationDesignDimensionCollection.ReadDynamicNodes);
		}
		
		
		private static void BrowseAggregations(Microsoft.AnalysisServices.AggregationDesign originalObject
			, DynamicCarbonObjectNode parent
			, ISet<String> excludedTypeNames
			, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<Microsoft.AnalysisServices.AggregationCollection>(parent
				, nodes
				, "Aggregations"
				, () => originalObject.Aggregations
				, excludedTypeNames
				, AmoAggregationCollection.ReadDynamicNodes);
		}
		
		
		private static void BrowseAnnotations(Microsoft.AnalysisServices.AggregationDesign originalObject
			, DynamicCarbonObjectNode parent
			, ISet<String> excludedTypeNames
			, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<Microsoft.AnalysisServices.AnnotationCollection>(parent
				, nodes
				, "Annotations"
				, () => originalObject.Annotations
				, excludedTypeNames
				, AmoAnnotationCollection.ReadDynamicNodes);
		}
		#endregion ReadDynamicNodes

	}
}
