using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common;
using GarbeNix.Common.Providers.Ssas;
using Microsoft.AnalysisServices;


namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
	public class AmoMeasureGroup : AmoExtractBase
	{
		public static ICarbonObject Read(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if(carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MeasureGroup", carbonObject.Parent == null ? string.Empty : (carbonObject.Parent as ICarbonObjectNameTree).ObjectName, (carbonObject as ICarbonObjectNameTree).ObjectName));

			Extract(() => ReadAggregationDesigns(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadAggregationPrefix(originalObject, carbonObject, filterProvider));
			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDataAggregation(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDimensions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadErrorConfiguration(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadEstimatedRows(originalObject, carbonObject, filterProvider));
			Extract(() => ReadEstimatedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIgnoreUnrelatedDimensions(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsLinked(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
			Extract(() => ReadLastProcessed(originalObject, carbonObject, filterProvider));
			Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
			Extract(() => ReadMeasures(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadName(originalObject, carbonObject, filterProvider));
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadPartitions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadProactiveCaching(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadProcessingMode(originalObject, carbonObject, filterProvider));
			Extract(() => ReadProcessingPriority(originalObject, carbonObject, filterProvider));
			Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadState(originalObject, carbonObject, filterProvider));
			Extract(() => ReadStorageLocation(originalObject, carbonObject, filterProvider));
			Extract(() => ReadStorageMode(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadType(originalObject, carbonObject, filterProvider));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", (carbonObject as ICarbonObjectNameTree).ObjectName));

			return carbonObject;
		}

		static void ReadAggregationDesigns(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<AggregationDesignCollection>(carbonObject, "AggregationDesigns", () => originalObject.AggregationDesigns, AmoAggregationDesignCollection.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadAggregationPrefix(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<string>(carbonObject, "AggregationPrefix", () => originalObject.AggregationPrefix, filterProvider);
			}
		}

		static void ReadAnnotations(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadCreatedTimestamp(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<DateTime>(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
			}
		}

		static void ReadDataAggregation(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<DataAggregationMode>(carbonObject, "DataAggregation", () => originalObject.DataAggregation, filterProvider);
			}
		}

		static void ReadDescription(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
			}
		}

		static void ReadDimensions(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<MeasureGroupDimensionCollection>(carbonObject, "Dimensions", () => originalObject.Dimensions, AmoMeasureGroupDimensionCollection.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadErrorConfiguration(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<ErrorConfiguration>(carbonObject, "ErrorConfiguration", () => originalObject.ErrorConfiguration, AmoErrorConfiguration.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadEstimatedRows(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<Int64>(carbonObject, "EstimatedRows", () => originalObject.EstimatedRows, filterProvider);
			}
		}

		static void ReadEstimatedSize(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<Int64>(carbonObject, "EstimatedSize", () => originalObject.EstimatedSize, filterProvider);
			}
		}

		static void ReadID(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<string>(carbonObject, "ID", () => originalObject.ID, filterProvider);
			}
		}

		static void ReadIgnoreUnrelatedDimensions(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<System.Boolean>(carbonObject, "IgnoreUnrelatedDimensions", () => originalObject.IgnoreUnrelatedDimensions, filterProvider);
			}
		}

		static void ReadIsLinked(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<System.Boolean>(carbonObject, "IsLinked", () => originalObject.IsLinked, filterProvider);
			}
		}

		static void ReadIsLoaded(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<System.Boolean>(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
			}
		}

		static void ReadLastProcessed(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<DateTime>(carbonObject, "LastProcessed", () => originalObject.LastProcessed, filterProvider);
			}
		}

		static void ReadLastSchemaUpdate(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<DateTime>(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
			}
		}

		static void ReadMeasures(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<MeasureCollection>(carbonObject, "Measures", () => originalObject.Measures, AmoMeasureCollection.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadName(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
			}
		}

		static void ReadParentDatabase(MeasureGroup originalObject, ICarbonObject carbonObject, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
			}
		}

		static void ReadParentServer(MeasureGroup originalObject, ICarbonObject carbonObject, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
			}
		}

		static void ReadPartitions(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<PartitionCollection>(carbonObject, "Partitions", () => originalObject.Partitions, AmoPartitionCollection.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadProactiveCaching(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<ProactiveCaching>(carbonObject, "ProactiveCaching", () => originalObject.ProactiveCaching, AmoProactiveCaching.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadProcessingMode(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<ProcessingMode>(carbonObject, "ProcessingMode", () => originalObject.ProcessingMode, filterProvider);
			}
		}

		static void ReadProcessingPriority(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<Int32>(carbonObject, "ProcessingPriority", () => originalObject.ProcessingPriority, filterProvider);
			}
		}

		static void ReadSiteID(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<string>(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
			}
		}

		static void ReadSource(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<MeasureGroupBinding>(carbonObject, "Source", () => originalObject.Source, AmoMeasureGroupBinding.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadState(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<AnalysisState>(carbonObject, "State", () => originalObject.State, filterProvider);
			}
		}

		static void ReadStorageLocation(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<string>(carbonObject, "StorageLocation", () => originalObject.StorageLocation, filterProvider);
			}
		}

		static void ReadStorageMode(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<StorageMode>(carbonObject, "StorageMode", () => originalObject.StorageMode, filterProvider);
			}
		}

		static void ReadTranslations(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			{
				CreateObject<TranslationCollection>(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
			}
		}

		static void ReadType(MeasureGroup originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			{
				CreateProperty<MeasureGroupType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
			}
		}
		public static IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			var nodes = new List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MeasureGroup", parent.ObjectName));

			Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseMeasures(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseErrorConfiguration(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseDimensions(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowsePartitions(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAggregationDesigns(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseProactiveCaching(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

		Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		static void BrowseTranslations(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<TranslationCollection>(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
		}
		
		static void BrowseMeasures(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<MeasureCollection>(parent, nodes, "Measures", () => originalObject.Measures, excludedTypeNames, AmoMeasureCollection.ReadDynamicNodes);
		}
		
		static void BrowseSource(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<MeasureGroupBinding>(parent, nodes, "Source", () => originalObject.Source, excludedTypeNames, AmoMeasureGroupBinding.ReadDynamicNodes);
		}
		
		static void BrowseErrorConfiguration(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<ErrorConfiguration>(parent, nodes, "ErrorConfiguration", () => originalObject.ErrorConfiguration, excludedTypeNames, AmoErrorConfiguration.ReadDynamicNodes);
		}
		
		static void BrowseDimensions(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<MeasureGroupDimensionCollection>(parent, nodes, "Dimensions", () => originalObject.Dimensions, excludedTypeNames, AmoMeasureGroupDimensionCollection.ReadDynamicNodes);
		}
		
		static void BrowsePartitions(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<PartitionCollection>(parent, nodes, "Partitions", () => originalObject.Partitions, excludedTypeNames, AmoPartitionCollection.ReadDynamicNodes);
		}
		
		static void BrowseAggregationDesigns(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<AggregationDesignCollection>(parent, nodes, "AggregationDesigns", () => originalObject.AggregationDesigns, excludedTypeNames, AmoAggregationDesignCollection.ReadDynamicNodes);
		}
		
		static void BrowseProactiveCaching(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<ProactiveCaching>(parent, nodes, "ProactiveCaching", () => originalObject.ProactiveCaching, excludedTypeNames, AmoProactiveCaching.ReadDynamicNodes);
		}
		
		static void BrowseAnnotations(MeasureGroup originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
		}
	}
}
