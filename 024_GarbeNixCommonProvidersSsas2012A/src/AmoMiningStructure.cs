using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Properties = GarbeNix.Common.Providers.Ssas.Properties;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssas;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMiningStructure : AmoExtractBase
    {
        #region PreProcess
        private static void PreProcessCarbonObject(ref MiningStructure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            reporter.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Properties.Resources.AmoMiningStructure_Reading_mining_structure___0_____1__of__2_____, originalObject.Name, itemIndex + 1, itemsCount), StatusMessageType.Information);
        }
        #endregion PreProcess
        
        #region Read
        public static ICarbonObject Read(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MiningStructure", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));
            var cancel = false;
            PreProcessCarbonObject(ref originalObject,carbonObject,filterProvider,ref reporter,referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }
            Extract(() => ReadAnnotations(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
            Extract(() => ReadCacheMode(originalObject,carbonObject,filterProvider));
            Extract(() => ReadCaseTableName(originalObject,carbonObject,filterProvider));
            Extract(() => ReadCollation(originalObject,carbonObject,filterProvider));
            Extract(() => ReadColumns(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject,carbonObject,filterProvider));
            Extract(() => ReadDataSource(originalObject,carbonObject,referenceResolver));
            Extract(() => ReadDataSourceView(originalObject,carbonObject,referenceResolver));
            Extract(() => ReadDescription(originalObject,carbonObject,filterProvider));
            Extract(() => ReadErrorConfiguration(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
            Extract(() => ReadFilterComponent(originalObject,carbonObject,filterProvider));
            Extract(() => ReadHoldoutActualSize(originalObject,carbonObject,filterProvider));
            Extract(() => ReadHoldoutMaxCases(originalObject,carbonObject,filterProvider));
            Extract(() => ReadHoldoutMaxPercent(originalObject,carbonObject,filterProvider));
            Extract(() => ReadHoldoutSeed(originalObject,carbonObject,filterProvider));
            Extract(() => ReadID(originalObject,carbonObject,filterProvider));
            Extract(() => ReadIsLoaded(originalObject,carbonObject,filterProvider));
            Extract(() => ReadLanguage(originalObject,carbonObject,filterProvider));
            Extract(() => ReadLastProcessed(originalObject,carbonObject,filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject,carbonObject,filterProvider));
            Extract(() => ReadMiningModels(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
            Extract(() => ReadMiningStructurePermissions(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
            Extract(() => ReadName(originalObject,carbonObject,filterProvider));
            Extract(() => ReadParentServer(originalObject,carbonObject,referenceResolver));
            Extract(() => ReadSiteID(originalObject,carbonObject,filterProvider));
            Extract(() => ReadSource(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
            Extract(() => ReadState(originalObject,carbonObject,filterProvider));
            Extract(() => ReadTranslations(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadCacheMode(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CacheMode", () => originalObject.CacheMode, filterProvider);
        }
        private static void ReadCaseTableName(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CaseTableName", () => originalObject.CaseTableName, filterProvider);
        }
        private static void ReadCollation(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Collation", () => originalObject.Collation, filterProvider);
        }
        private static void ReadColumns(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Columns", () => originalObject.Columns, AmoMiningStructureColumnCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadCreatedTimestamp(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }
        private static void ReadDataSource(MiningStructure originalObject,ICarbonObject carbonObject,IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.DataSource, "DataSource", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadDataSourceView(MiningStructure originalObject,ICarbonObject carbonObject,IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.DataSourceView, "DataSourceView", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadDescription(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        private static void ReadErrorConfiguration(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ErrorConfiguration", () => originalObject.ErrorConfiguration, AmoErrorConfiguration.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadFilterComponent(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "FilterComponent", () => originalObject.FilterComponent, filterProvider);
        }
        private static void ReadHoldoutActualSize(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "HoldoutActualSize", () => originalObject.HoldoutActualSize, filterProvider);
        }
        private static void ReadHoldoutMaxCases(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "HoldoutMaxCases", () => originalObject.HoldoutMaxCases, filterProvider);
        }
        private static void ReadHoldoutMaxPercent(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "HoldoutMaxPercent", () => originalObject.HoldoutMaxPercent, filterProvider);
        }
        private static void ReadHoldoutSeed(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "HoldoutSeed", () => originalObject.HoldoutSeed, filterProvider);
        }
        private static void ReadID(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }
        private static void ReadIsLoaded(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }
        private static void ReadLanguage(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Language", () => originalObject.Language, filterProvider);
        }
        private static void ReadLastProcessed(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastProcessed", () => originalObject.LastProcessed, filterProvider);
        }
        private static void ReadLastSchemaUpdate(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }
        private static void ReadMiningModels(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "MiningModels", () => originalObject.MiningModels, AmoMiningModelCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadMiningStructurePermissions(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "MiningStructurePermissions", () => originalObject.MiningStructurePermissions, AmoMiningStructurePermissionCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadName(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadParentServer(MiningStructure originalObject,ICarbonObject carbonObject,IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }
        private static void ReadSiteID(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }
        private static void ReadSource(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Source", () => originalObject.Source, AmoBinding.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadState(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "State", () => originalObject.State, filterProvider);
        }
        private static void ReadTranslations(MiningStructure originalObject,ICarbonObject carbonObject,IFilterProvider filterProvider,IProgressReporter reporter,IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        #endregion Read
        
        #region ReadDynamicNodes
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames)
        {
            var cancel = false;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MiningStructure", parent.ObjectName));
            if (cancel) return nodes;
            Extract(() => BrowseSource(originalObject,parent,excludedTypeNames,nodes));
            Extract(() => BrowseTranslations(originalObject,parent,excludedTypeNames,nodes));
            Extract(() => BrowseColumns(originalObject,parent,excludedTypeNames,nodes));
            Extract(() => BrowseMiningModels(originalObject,parent,excludedTypeNames,nodes));
            Extract(() => BrowseMiningStructurePermissions(originalObject,parent,excludedTypeNames,nodes));
            Extract(() => BrowseErrorConfiguration(originalObject,parent,excludedTypeNames,nodes));
            Extract(() => BrowseAnnotations(originalObject,parent,excludedTypeNames,nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        private static void BrowseSource(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames,IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Source", () => originalObject.Source, excludedTypeNames, AmoBinding.ReadDynamicNodes);
        }
        private static void BrowseTranslations(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames,IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }
        private static void BrowseColumns(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames,IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Columns", () => originalObject.Columns, excludedTypeNames, AmoMiningStructureColumnCollection.ReadDynamicNodes);
        }
        private static void BrowseMiningModels(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames,IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "MiningModels", () => originalObject.MiningModels, excludedTypeNames, AmoMiningModelCollection.ReadDynamicNodes);
        }
        private static void BrowseMiningStructurePermissions(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames,IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "MiningStructurePermissions", () => originalObject.MiningStructurePermissions, excludedTypeNames, AmoMiningStructurePermissionCollection.ReadDynamicNodes);
        }
        private static void BrowseErrorConfiguration(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames,IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ErrorConfiguration", () => originalObject.ErrorConfiguration, excludedTypeNames, AmoErrorConfiguration.ReadDynamicNodes);
        }
        private static void BrowseAnnotations(MiningStructure originalObject,DynamicCarbonObjectNode parent,ISet<string> excludedTypeNames,IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
        #endregion ReadDynamicNodes
    }
}
