using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Data;

using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

using log4net;
using ExtendedProperties = System.Data.PropertyCollection;
using Locale = System.Globalization.CultureInfo;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDataSet : AmoExtractBase
	{
		public static ICarbonObject Read(DataSet originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");
			ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : {2}",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,carbonObject.ObjectName,"DataSet"));
			var @cancel = false;
			PreProcessCarbonObject(ref originalObject,carbonObject,filterProvider,ref reporter,referenceResolver,itemIndex,itemsCount,ref @cancel);
			if (cancel)
			{
				ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
				return carbonObject;
			}
			Extract(()=>ReadCaseSensitive(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadDataSetName(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadDefaultViewManager(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
			Extract(()=>ReadDesignMode(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadEnforceConstraints(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadExtendedProperties(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
			Extract(()=>ReadHasErrors(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadIsInitialized(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadLocale(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
			Extract(()=>ReadNamespace(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadPrefix(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadRelations(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
			Extract(()=>ReadRemotingFormat(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadSchemaSerializationMode(originalObject,carbonObject,filterProvider));
			Extract(()=>ReadTables(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
			ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
			return carbonObject;
		}

		private static void PreProcessCarbonObject(ref DataSet originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
		{
            var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.RemotingFormat),
                    () => Dataset.RemotingFormat,
                    filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.SchemaSerializationMode),
                    () => Dataset.SchemaSerializationMode,
                    filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.CaseSensitive),
                    () => Dataset.CaseSensitive,
                    filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.EnforceConstraints),
                    () => Dataset.EnforceConstraints,
                    filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.DataSetName),
                    () => Dataset.DataSetName,
                    filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.Namespace),
                    () => Dataset.Namespace,
                    filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.Prefix),
                    () => Dataset.Prefix,
                    filterProvider);
            ProviderExtractBase.CreateObject(carbonObject,
            nameof(DataSet.ExtendedProperties),
            () => Dataset.ExtendedProperties,
            new CarbonConverter<ExtendedProperties>(AmoPropertyCollection.Read),
            filterProvider,
            reporter,
            referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.HasErrors),
                    () => Dataset.HasErrors,
                    filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.IsInitialized),
                    () => Dataset.IsInitialized,
                    filterProvider);
            ProviderExtractBase.CreateObject(carbonObject,
            nameof(DataSet.Relations),
            () => Dataset.Relations,
            new CarbonConverter<DataRelationCollection>(AmoDataRelationCollection.Read),
            filterProvider,
            reporter,
            referenceResolver);
            ProviderExtractBase.CreateObject(carbonObject,
            nameof(DataSet.Tables),
            () => Dataset.Tables,
            new CarbonConverter<DataTableCollection>(AmoDataTableCollection.Read),
            filterProvider,
            reporter,
            referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.DesignMode),
                    () => Dataset.DesignMode,
                    filterProvider);
            cancel = true;
		}
		
		private static void ReadCaseSensitive(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.CaseSensitive),
                    () => Dataset.CaseSensitive,
                    filterProvider);
		}
		private static void ReadDataSetName(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.DataSetName),
                    () => Dataset.DataSetName,
                    filterProvider);
		}
		private static void ReadDefaultViewManager(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			var Dataset = originalObject;
			ProviderExtractBase.CreateObject(carbonObject,
				nameof(DataSet.DefaultViewManager),
				() => Dataset.DefaultViewManager,
				new CarbonConverter<DataViewManager>(AmoDataViewManager.Read),
				filterProvider,
				reporter,
				referenceResolver);
		}
		private static void ReadDesignMode(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.DesignMode),
                    () => Dataset.DesignMode,
                    filterProvider);
		}
		private static void ReadEnforceConstraints(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.EnforceConstraints),
                    () => Dataset.EnforceConstraints,
                    filterProvider);
		}
		private static void ReadExtendedProperties(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			var Dataset = originalObject;
			ProviderExtractBase.CreateObject(carbonObject,
				nameof(DataSet.ExtendedProperties),
				() => Dataset.ExtendedProperties,
				new CarbonConverter<ExtendedProperties>(AmoPropertyCollection.Read),
				filterProvider,
				reporter,
				referenceResolver);
		}
		private static void ReadHasErrors(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.HasErrors),
                    () => Dataset.HasErrors,
                    filterProvider);
		}
		private static void ReadIsInitialized(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.IsInitialized),
                    () => Dataset.IsInitialized,
                    filterProvider);
		}
		private static void ReadLocale(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			var Dataset = originalObject;
			ProviderExtractBase.CreateObject(carbonObject,
				nameof(DataSet.Locale),
				() => Dataset.Locale,
				new CarbonConverter<Locale>(AmoCultureInfo.Read),
				filterProvider,
				reporter,
				referenceResolver);
		}
		private static void ReadNamespace(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.Namespace),
                    () => Dataset.Namespace,
                    filterProvider);
		}
		private static void ReadPrefix(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.Prefix),
                    () => Dataset.Prefix,
                    filterProvider);
		}
		private static void ReadRelations(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			var Dataset = originalObject;
			ProviderExtractBase.CreateObject(carbonObject,
				nameof(DataSet.Relations),
				() => Dataset.Relations,
				new CarbonConverter<DataRelationCollection>(AmoDataRelationCollection.Read),
				filterProvider,
				reporter,
				referenceResolver);
		}
		private static void ReadRemotingFormat(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.RemotingFormat),
                    () => Dataset.RemotingFormat,
                    filterProvider);
		}
		private static void ReadSchemaSerializationMode(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			var Dataset = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject,
                    nameof(DataSet.SchemaSerializationMode),
                    () => Dataset.SchemaSerializationMode,
                    filterProvider);
		}
		private static void ReadTables(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			var Dataset = originalObject;
			ProviderExtractBase.CreateObject(carbonObject,
				nameof(DataSet.Tables),
				() => Dataset.Tables,
				new CarbonConverter<DataTableCollection>(AmoDataTableCollection.Read),
				filterProvider,
				reporter,
				referenceResolver);
		}
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataSet originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
            bool loadedFromFilters = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture,"Began reading dynamic children for object {0} : {1}",parent.ObjectName,"DataSet"));
			if (!loadedFromFilters)
				return nodes;
			Extract(()=>BrowseDefaultViewManager(originalObject,parent,excludedTypeNames,nodes));
			Extract(()=>BrowseExtendedProperties(originalObject,parent,excludedTypeNames,nodes));
			Extract(()=>BrowseLocale(originalObject,parent,excludedTypeNames,nodes));
			Extract(()=>BrowseRelations(originalObject,parent,excludedTypeNames,nodes));
			Extract(()=>BrowseTables(originalObject,parent,excludedTypeNames,nodes));
			ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture,"Finished loading from dynamic object {0}",parent.ObjectName));
			return nodes;
		}
		private static void BrowseDefaultViewManager(DataSet originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			var Dataset = originalObject;
			ProviderExtractBase.AddDynamicNode(parent,nodes,"DefaultViewManager",() => Dataset.DefaultViewManager,excludedTypeNames,new DynamicObjectReader<DataViewManager>(AmoDataViewManager.ReadDynamicNodes));
		}
		private static void BrowseExtendedProperties(DataSet originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			var Dataset = originalObject;
			ProviderExtractBase.AddDynamicNode(parent,nodes,"ExtendedProperties",() => Dataset.ExtendedProperties,excludedTypeNames,new DynamicObjectReader<ExtendedProperties>(AmoPropertyCollection.ReadDynamicNodes));
		}
		private static void BrowseLocale(DataSet originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			var Dataset = originalObject;
			ProviderExtractBase.AddDynamicNode(parent,nodes,"Locale",() => Dataset.Locale,excludedTypeNames,new DynamicObjectReader<Locale>(AmoCultureInfo.ReadDynamicNodes));
		}
		private static void BrowseRelations(DataSet originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			var Dataset = originalObject;
			ProviderExtractBase.AddDynamicNode(parent,nodes,"Relations",() => Dataset.Relations,excludedTypeNames,new DynamicObjectReader<DataRelationCollection>(AmoDataRelationCollection.ReadDynamicNodes));
		}
		private static void BrowseTables(DataSet originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			var Dataset = originalObject;
			ProviderExtractBase.AddDynamicNode(parent,nodes,"Tables",() => Dataset.Tables,excludedTypeNames,new DynamicObjectReader<DataTableCollection>(AmoDataTableCollection.ReadDynamicNodes));
		}
	}
}
