namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using CarbonFramework;
    using Messages;
    using Microsoft.AnalysisServices;
    using CarbonFramework.Providers;
    using Providers.Ssas.Properties;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDimension : AmoExtractBase
    {
        private static void PreProcessCarbonObject(ref Dimension originalObject, ICarbonObject carbonObject,
            IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver,
            int itemIndex, int itemsCount, ref bool cancel)
        {
            reporter.RootMessageNode.Add(
                string.Format(CultureInfo.CurrentCulture, Resources.AmoDimension_Reading_dimension___0_____1__of__2_____,
                    originalObject.Name, itemIndex + 1, itemsCount), StatusMessageType.Information);
        }

        public static ICarbonObject Read(Dimension originalObject, ICarbonObject carbonObject,
            IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver,
            int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");
            Logger.Info(
                string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Dimension",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName));
            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver,
                itemIndex, itemsCount, ref cancel);
            if (cancel) 
            { 
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAttributeAllMemberName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAttributeAllMemberTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAttributes(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCollation(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCurrentStorageMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCurrentStringStoresCompatibilityLevel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataSource(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDataSourceView(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDependsOnDimension(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDependsOnDimensionID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDimensionPermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadErrorConfiguration(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadHierarchies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLinked(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsParentChild(originalObject, carbonObject, filterProvider));
            Extract(() => ReadKeyAttribute(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadLanguage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastProcessed(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMdxMissingMemberMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMiningModel(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadMiningModelID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadProactiveCaching(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadProcessingGroup(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProcessingMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProcessingPriority(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProcessingRecommendation(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProcessingState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRelationships(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStorageMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStringStoresCompatibilityLevel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadUnknownMember(originalObject, carbonObject, filterProvider));
            Extract(() => ReadUnknownMemberName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadUnknownMemberTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadWriteEnabled(originalObject, carbonObject, filterProvider));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAttributeAllMemberName(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "AttributeAllMemberName", () => originalObject.AttributeAllMemberName, filterProvider);
        }

        private static void ReadAttributeAllMemberTranslations(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "AttributeAllMemberTranslations", () => originalObject.AttributeAllMemberTranslations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAttributes(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Attributes", () => originalObject.Attributes, AmoDimensionAttributeCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCollation(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Collation", () => originalObject.Collation, filterProvider);
        }

        private static void ReadCreatedTimestamp(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }

        private static void ReadCurrentStorageMode(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.DimensionStorageMode>(carbonObject, "CurrentStorageMode", () => originalObject.CurrentStorageMode, filterProvider);
        }

        private static void ReadCurrentStringStoresCompatibilityLevel(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Int32>(carbonObject, "CurrentStringStoresCompatibilityLevel", () => originalObject.CurrentStringStoresCompatibilityLevel, filterProvider);
        }

        private static void ReadDataSource(Dimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.DataSource, "DataSource", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadDataSourceView(Dimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.DataSourceView, "DataSourceView", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadDependsOnDimension(Dimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.DependsOnDimension, "DependsOnDimension", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadDependsOnDimensionID(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "DependsOnDimensionID", () => originalObject.DependsOnDimensionID, filterProvider);
        }

        private static void ReadDescription(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadDimensionPermissions(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "DimensionPermissions", () => originalObject.DimensionPermissions, AmoDimensionPermissionCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadErrorConfiguration(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ErrorConfiguration", () => originalObject.ErrorConfiguration, AmoErrorConfiguration.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadHierarchies(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Hierarchies", () => originalObject.Hierarchies, AmoHierarchyCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadID(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        private static void ReadIsLinked(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject, "IsLinked", () => originalObject.IsLinked, filterProvider);
        }

        private static void ReadIsLoaded(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }

        private static void ReadIsParentChild(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject, "IsParentChild", () => originalObject.IsParentChild, filterProvider);
        }

        private static void ReadKeyAttribute(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "KeyAttribute", () => originalObject.KeyAttribute, AmoDimensionAttribute.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadLanguage(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Int32>(carbonObject, "Language", () => originalObject.Language, filterProvider);
        }

        private static void ReadLastProcessed(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "LastProcessed", () => originalObject.LastProcessed, filterProvider);
        }

        private static void ReadLastSchemaUpdate(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }

        private static void ReadMdxMissingMemberMode(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.MdxMissingMemberMode>(carbonObject, "MdxMissingMemberMode", () => originalObject.MdxMissingMemberMode, filterProvider);
        }

        private static void ReadMiningModel(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "MiningModel", () => originalObject.MiningModel, AmoMiningModel.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadMiningModelID(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "MiningModelID", () => originalObject.MiningModelID, filterProvider);
        }

        private static void ReadName(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadParentServer(Dimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadProactiveCaching(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ProactiveCaching", () => originalObject.ProactiveCaching, AmoProactiveCaching.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadProcessingGroup(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ProcessingGroup>(carbonObject, "ProcessingGroup", () => originalObject.ProcessingGroup, filterProvider);
        }

        private static void ReadProcessingMode(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ProcessingMode>(carbonObject, "ProcessingMode", () => originalObject.ProcessingMode, filterProvider);
        }

        private static void ReadProcessingPriority(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Int32>(carbonObject, "ProcessingPriority", () => originalObject.ProcessingPriority, filterProvider);
        }

        private static void ReadProcessingRecommendation(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ProcessingRecommendation>(carbonObject, "ProcessingRecommendation", () => originalObject.ProcessingRecommendation, filterProvider);
        }

        private static void ReadProcessingState(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ProcessingState>(carbonObject, "ProcessingState", () => originalObject.ProcessingState, filterProvider);
        }

        private static void ReadRelationships(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Relationships", () => originalObject.Relationships, AmoRelationshipCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadSiteID(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }

        private static void ReadSource(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Source", () => originalObject.Source, AmoBinding.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadState(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.AnalysisState>(carbonObject, "State", () => originalObject.State, filterProvider);
        }

        private static void ReadStorageMode(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.DimensionStorageMode>(carbonObject, "StorageMode", () => originalObject.StorageMode, filterProvider);
        }

        private static void ReadStringStoresCompatibilityLevel(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Int32>(carbonObject, "StringStoresCompatibilityLevel", () => originalObject.StringStoresCompatibilityLevel, filterProvider);
        }

        private static void ReadTranslations(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadType(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.DimensionType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

        private static void ReadUnknownMember(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.UnknownMemberBehavior>(carbonObject, "UnknownMember", () => originalObject.UnknownMember, filterProvider);
        }

        private static void ReadUnknownMemberName(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "UnknownMemberName", () => originalObject.UnknownMemberName, filterProvider);
        }

        private static void ReadUnknownMemberTranslations(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "UnknownMemberTranslations", () => originalObject.UnknownMemberTranslations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadWriteEnabled(Dimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject, "WriteEnabled", () => originalObject.WriteEnabled, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Dimension originalObject,
            DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var notTesting = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Dimension", parent.ObjectName));
            if (!notTesting) return nodes;

            Extract(() => BrowseKeyAttribute(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseErrorConfiguration(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDimensionPermissions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseUnknownMemberTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAttributes(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAttributeAllMemberTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseHierarchies(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseProactiveCaching(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseRelationships(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseMiningModel(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseKeyAttribute(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<DimensionAttribute>(parent, nodes, "KeyAttribute", () => originalObject.KeyAttribute, excludedTypeNames, AmoDimensionAttribute.ReadDynamicNodes);
        }

        private static void BrowseSource(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Binding>(parent, nodes, "Source", () => originalObject.Source, excludedTypeNames, AmoBinding.ReadDynamicNodes);
        }

        private static void BrowseErrorConfiguration(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<ErrorConfiguration>(parent, nodes, "ErrorConfiguration", () => originalObject.ErrorConfiguration, excludedTypeNames, AmoErrorConfiguration.ReadDynamicNodes);
        }

        private static void BrowseDimensionPermissions(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<DimensionPermissionCollection>(parent, nodes, "DimensionPermissions", () => originalObject.DimensionPermissions, excludedTypeNames, AmoDimensionPermissionCollection.ReadDynamicNodes);
        }

        private static void BrowseUnknownMemberTranslations(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<TranslationCollection>(parent, nodes, "UnknownMemberTranslations", () => originalObject.UnknownMemberTranslations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseTranslations(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<TranslationCollection>(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseAttributes(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<DimensionAttributeCollection>(parent, nodes, "Attributes", () => originalObject.Attributes, excludedTypeNames, AmoDimensionAttributeCollection.ReadDynamicNodes);
        }

        private static void BrowseAttributeAllMemberTranslations(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<TranslationCollection>(parent, nodes, "AttributeAllMemberTranslations", () => originalObject.AttributeAllMemberTranslations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseHierarchies(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<HierarchyCollection>(parent, nodes, "Hierarchies", () => originalObject.Hierarchies, excludedTypeNames, AmoHierarchyCollection.ReadDynamicNodes);
        }

        private static void BrowseProactiveCaching(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<ProactiveCaching>(parent, nodes, "ProactiveCaching", () => originalObject.ProactiveCaching, excludedTypeNames, AmoProactiveCaching.ReadDynamicNodes);
        }

        private static void BrowseRelationships(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<RelationshipCollection>(parent, nodes, "Relationships", () => originalObject.Relationships, excludedTypeNames, AmoRelationshipCollection.ReadDynamicNodes);
        }

        private static void BrowseMiningModel(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<MiningModel>(parent, nodes, "MiningModel", () => originalObject.MiningModel, excludedTypeNames, AmoMiningModel.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(Dimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
