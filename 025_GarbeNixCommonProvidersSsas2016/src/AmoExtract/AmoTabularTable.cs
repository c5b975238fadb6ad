namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using GarbeNix.Common.Messages;
	using GarbeNix.Common.Providers.Ssas.Properties;
	using System;
	using System.Collections.Generic;
	using System.CodeDom.Compiler;
	using System.Globalization;
	using Microsoft.AnalysisServices;
	using Microsoft.AnalysisServices.Tabular;

	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularTable : AmoExtractBase
	{
	    private static void PreProcessCarbonObject(ref Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
			reporter.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Resources.AmoTabularTable_Reading_table___0_____1__of__2_____, ((Microsoft.AnalysisServices.Tabular.NamedMetadataObject)originalObject).Name, itemIndex + 1, itemsCount), StatusMessageType.Information);
		}

		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularTable", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

			bool cancel = false;
			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
			if (cancel)
			{
				Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
				return carbonObject;
			}
			#region AmoTabularTable

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDataCategory(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadHierarchies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadIsHidden(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMeasures(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadPartitions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));

			#endregion
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
		}
#region AmoTabularTable Methods

		private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.TableAnnotationCollection>(carbonObject, "Annotations", 
				() => originalObject.Annotations,
				AmoTabularTableAnnotationCollection.Read,
				filterProvider, reporter, referenceResolver);
		}

		private static void ReadColumns(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.ColumnCollection>(carbonObject, "Columns", 
				() => originalObject.Columns,
				AmoTabularColumnCollection.Read,
				filterProvider, reporter, referenceResolver);
		}

		private static void ReadDataCategory(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "DataCategory", 
				() => originalObject.DataCategory, 
				filterProvider);
		}

		private static void ReadDescription(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "Description", 
				() => originalObject.Description, 
				filterProvider);
		}

		private static void ReadHierarchies(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.HierarchyCollection>(carbonObject, "Hierarchies", 
				() => originalObject.Hierarchies,
				AmoTabularHierarchyCollection.Read,
				filterProvider, reporter, referenceResolver);
		}

		private static void ReadIsHidden(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "IsHidden", 
				() => originalObject.IsHidden, 
				filterProvider);
		}

		private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "IsRemoved", 
				() => originalObject.IsRemoved, 
				filterProvider);
		}

		private static void ReadMeasures(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.MeasureCollection>(carbonObject, "Measures", 
				() => originalObject.Measures,
				AmoTabularMeasureCollection.Read,
				filterProvider, reporter, referenceResolver);
		}

		private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "ModifiedTime", 
				() => originalObject.ModifiedTime, 
				filterProvider);
		}

		private static void ReadName(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "Name", 
				() => ((Microsoft.AnalysisServices.Tabular.NamedMetadataObject)(originalObject)).Name, 
				filterProvider);
		}

		private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "ObjectType", 
				() => ((Microsoft.AnalysisServices.Tabular.MetadataObject)(originalObject)).ObjectType, 
				filterProvider);
		}

		private static void ReadPartitions(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.PartitionCollection>(carbonObject, "Partitions", 
				() => originalObject.Partitions,
				AmoTabularPartitionCollection.Read,
				filterProvider, reporter, referenceResolver);
		}

		private static void ReadStructureModifiedTime(Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(carbonObject, "StructureModifiedTime", 
				() => originalObject.StructureModifiedTime, 
				filterProvider);
		}
#endregion
#region AmoTabularTable Dynamic

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool processing = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularTable", parent.ObjectName));

			if (!processing)
			{
				return nodes;
			}
			#region AmoTabularTableDynamic

            Extract(() => BrowseColumns(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowsePartitions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseMeasures(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseHierarchies(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            #endregion
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
		}

		private static void BrowseColumns(Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Columns",
                () => originalObject.Columns,
                excludedTypeNames,
                AmoTabularColumnCollection.ReadDynamicNodes);
        }
		private static void BrowsePartitions(Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Partitions",
                () => originalObject.Partitions,
                excludedTypeNames,
                AmoTabularPartitionCollection.ReadDynamicNodes);
        }
		private static void BrowseMeasures(Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Measures",
                () => originalObject.Measures,
                excludedTypeNames,
                AmoTabularMeasureCollection.ReadDynamicNodes);
        }
		private static void BrowseHierarchies(Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Hierarchies",
                () => originalObject.Hierarchies,
                excludedTypeNames,
                AmoTabularHierarchyCollection.ReadDynamicNodes);
        }
		private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations",
                () => originalObject.Annotations,
                excludedTypeNames,
                AmoTabularTableAnnotationCollection.ReadDynamicNodes);
        }
#endregion
	}
}
