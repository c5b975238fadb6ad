namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Data;
	using System.Globalization;

	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDataRelation : AmoExtractBase
	{
		private static void PreProcessCarbonObject(
			ref System.Data.DataRelation originalObject, 
			GarbeNix.CarbonFramework.ICarbonObject carbonObject, 
			GarbeNix.CarbonFramework.IFilterProvider filterProvider, 
			ref GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, 
			GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, 
			int itemIndex,
			int itemsCount,
			ref bool cancel)
		{
			var localObject = originalObject;
			ProviderExtractBase.CreateDeferredReference( 
				delegate()
				{
					return localObject.ChildTable;
				}, 
				"ChildTable", 
				"Direct", 
				carbonObject, 
				referenceResolver );
				
			ProviderExtractBase.CreateDeferredReference( 
				delegate()
				{
					return localObject.DataSet;
				}, 
				"DataSet", 
				"Direct", 
				carbonObject, 
				referenceResolver );
				
			ProviderExtractBase.CreateDeferredReference( 
				delegate()
				{
					return localObject.ParentTable;
				}, 
				"ParentTable", 
				"Direct", 
				carbonObject, 
				referenceResolver );
				
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"RelationName", 
				delegate() { return localObject.RelationName; }, 
				filterProvider);
				
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"Nested", 
				delegate() { return localObject.Nested; }, 
				filterProvider);
				
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ParentKeyConstraint", 
				delegate() { return localObject.ParentKeyConstraint; }, 
				AmoUniqueConstraint.Read, 
				filterProvider,
				reporter,
				referenceResolver);
				
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ChildKeyConstraint", 
				delegate() { return localObject.ChildKeyConstraint; }, 
				AmoForeignKeyConstraint.Read, 
				filterProvider,
				reporter,
				referenceResolver);
				
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ExtendedProperties", 
				delegate() { return localObject.ExtendedProperties; }, 
				AmoPropertyCollection.Read, 
				filterProvider,
				reporter,
				referenceResolver);

			var columnsProperty = new CarbonObject("Columns", "Carbon.Virtual.System.Data.DataColumnPairCollection");
			carbonObject.Add(columnsProperty);
			var columnCount = Math.Max(originalObject.ChildColumns.Length, originalObject.ParentColumns.Length);
			for (var ii = 0; ii < columnCount; ii++)
			{
				var aoChildColumn = originalObject.ChildColumns.Length > ii ? originalObject.ChildColumns[ii] : null;
				var aoParentColumn = originalObject.ParentColumns.Length > ii ? originalObject.ParentColumns[ii] : null;

				var childColumnName = aoChildColumn != null ? aoChildColumn.ColumnName : string.Empty;
				var parentColumnName = aoParentColumn != null ? aoParentColumn.ColumnName : string.Empty;
				
				var carbonColumnPair = new CarbonObject("Column Pair " + ii, "Carbon.Virtual.System.Data.DataColumnPair");
				carbonColumnPair.Properties.Set("Index", ii);
				carbonColumnPair.Properties.Set("ChildColumnName", childColumnName);
				carbonColumnPair.Properties.Set("ParentColumnName", parentColumnName);
				columnsProperty.Add(carbonColumnPair);
			}
			cancel = true; 
		}
		
		public static GarbeNix.CarbonFramework.ICarbonObject Read(
			System.Data.DataRelation originalObject, 
			GarbeNix.CarbonFramework.ICarbonObject carbonObject, 
			GarbeNix.CarbonFramework.IFilterProvider filterProvider, 
			GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, 
			GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, 
			int itemIndex, 
			int itemsCount)
		{
			if (carbonObject == null) 
				throw new ArgumentNullException("carbonObject");
				
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataRelation", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			var cancel = false;
			PreProcessCarbonObject(
				ref originalObject, 
				carbonObject, 
				filterProvider, 
				ref reporter,
				referenceResolver,
				itemIndex,
				itemsCount,
				ref cancel);
			if (cancel)
			{
				ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
				return carbonObject; 
			}
			
			// Initialize Carbon relation properties from original Datarelation properties
			Extract(delegate()
			{
				ReadChildKeyConstraint(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(delegate()
			{
				ReadChildTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(delegate()
			{
				ReadDataSet(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(delegate()
			{
				ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(delegate()
			{
				ReadNested(originalObject, carbonObject, filterProvider);
			});
			Extract(delegate()
			{
				ReadParentKeyConstraint(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(delegate()
			{
				ReadParentTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});
			Extract(delegate()
			{
				ReadRelationName(originalObject, carbonObject, filterProvider);
			});
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject; 
		}
		
		private static void ReadChildKeyConstraint(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ChildKeyConstraint", 
				delegate() { return originalObject.ChildKeyConstraint; }, 
				AmoForeignKeyConstraint.Read, 
				filterProvider,
				reporter,
				referenceResolver);
		}
		
		private static void ReadChildTable(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ChildTable", 
				delegate() { return originalObject.ChildTable; }, 
				AmoDataTable.Read, 
				filterProvider,
				reporter,
				referenceResolver);
		}
		
		private static void ReadDataSet(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"DataSet", 
				delegate() { return originalObject.DataSet; }, 
				AmoDataSet.Read, 
				filterProvider,
				reporter,
				referenceResolver);
		}
		
		private static void ReadExtendedProperties(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ExtendedProperties", 
				delegate() { return originalObject.ExtendedProperties; }, 
				AmoPropertyCollection.Read, 
				filterProvider,
				reporter,
				referenceResolver);
		}
		
		private static void ReadNested(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"Nested", 
				delegate() { return originalObject.Nested; }, 
				filterProvider);
		}
		
		private static void ReadParentKeyConstraint(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ParentKeyConstraint", 
				delegate() { return originalObject.ParentKeyConstraint; }, 
				AmoUniqueConstraint.Read, 
				filterProvider,
				reporter,
				referenceResolver);
		}
		
		private static void ReadParentTable(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateObject(
				carbonObject, 
				"ParentTable", 
				delegate() { return originalObject.ParentTable; }, 
				AmoDataTable.Read, 
				filterProvider,
				reporter,
				referenceResolver);
		}
		
		private static void ReadRelationName(System.Data.DataRelation originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"RelationName", 
				delegate() { return originalObject.RelationName; }, 
				filterProvider);
		}
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			System.Data.DataRelation originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames)
		{
			var nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataRelation", parent.ObjectName));
			Extract(delegate() { BrowseChildTable(originalObject, parent, excludedTypeNames, nodes); });
			Extract(delegate() { BrowseDataSet(originalObject, parent, excludedTypeNames, nodes); });
			Extract(delegate() { BrowseParentTable(originalObject, parent, excludedTypeNames, nodes); });
			Extract(delegate() { BrowseParentKeyConstraint(originalObject, parent, excludedTypeNames, nodes); });
			Extract(delegate() { BrowseChildKeyConstraint(originalObject, parent, excludedTypeNames, nodes); });
			Extract(delegate() { BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes); });
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		
		private static void BrowseChildTable(
			System.Data.DataRelation originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent, 
				nodes, 
				"ChildTable", 
				delegate { return originalObject.ChildTable; }, 
				excludedTypeNames,
				AmoDataTable.ReadDynamicNodes);
		}
		
		private static void BrowseDataSet(
			System.Data.DataRelation originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent, 
				nodes, 
				"DataSet", 
				delegate { return originalObject.DataSet; }, 
				excludedTypeNames,
				AmoDataSet.ReadDynamicNodes);
		}
		
		private static void BrowseParentTable(
			System.Data.DataRelation originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent, 
				nodes, 
				"ParentTable", 
				delegate { return originalObject.ParentTable; }, 
				excludedTypeNames,
				AmoDataTable.ReadDynamicNodes);
		}
		
		private static void BrowseParentKeyConstraint(
			System.Data.DataRelation originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent, 
				nodes, 
				"ParentKeyConstraint", 
				delegate { return originalObject.ParentKeyConstraint; }, 
				excludedTypeNames,
				AmoUniqueConstraint.ReadDynamicNodes);
		}
		
		private static void BrowseChildKeyConstraint(
			System.Data.DataRelation originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent, 
				nodes, 
				"ChildKeyConstraint", 
				delegate { return originalObject.ChildKeyConstraint; }, 
				excludedTypeNames,
				AmoForeignKeyConstraint.ReadDynamicNodes);
		}
		
		private static void BrowseExtendedProperties(
			System.Data.DataRelation originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			ProviderExtractBase.AddDynamicNode(
				parent, 
				nodes, 
				"ExtendedProperties", 
				delegate { return originalObject.ExtendedProperties; }, 
				excludedTypeNames,
				AmoPropertyCollection.ReadDynamicNodes);
		}
		
	}
}
