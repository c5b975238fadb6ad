namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    using Microsoft.AnalysisServices;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssas2012;
    using GarbeNix.Common.Providers.Ssas2012.Helpers;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]

    /// <summary>
    /// Extract a DimensionAttribute using AMO objects and properties.
    /// </summary>
    ///
    public class AmoDimensionAttribute : AmoExtractBase
    {
        #region Carbon Extract Methods
        private static void PostProcessCarbonObject(ref DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            XmlAnnotationExtractor.Extract(originalObject, carbonObject, "Format");
        }
        
        /// <summary>
        /// Reads a Microsoft.AnalysisServices.DimensionAttribute object and populates the properties of a carbon object.
        /// </summary>
        /// <param name="originalObject"> The source Microsoft.AnalysisServices.DimensionAttribute object.</param>
        /// <param name="carbonObject">The target carbon object.</param>
        /// <param name="filterProvider">The filter provider to be used to decide which properties to load.</param>
        /// <param name="reporter">Reporter to show progress to the user.</param>
        /// <param name="referenceResolver"> Reference resolver containing a table of object reference to be resolved later. </param>
        /// <param name="itemIndex">Index (zero-based) of this object being read among the total items being read.</param>
        /// <param name="itemsCount">Number of items being read.</param>
        /// <returns>Returns the same carbon object passed as argument, whose properties were populated.</returns>
        /// 
        public static ICarbonObject Read(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, @"Began Processing Object {0}.{1} : {2}", (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, @"DimensionAttribute"));

            #region Loading Section
            AmoExtractBase.Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadAttributeHierarchyDisplayFolder(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadAttributeHierarchyEnabled(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadAttributeHierarchyOptimizedState(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadAttributeHierarchyOrdered(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadAttributeHierarchyProcessingState(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadAttributeHierarchyVisible(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadAttributeRelationships(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadCustomRollupColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadCustomRollupPropertiesColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadDefaultMember(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadDiscretizationBucketCount(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadDiscretizationMethod(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadEstimatedCount(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadExtendedType(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadFormatString(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadGroupingBehavior(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadInstanceSelection(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadIsAggregatable(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadKeyColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadKeyUniquenessGuarantee(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadMemberNamesUnique(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadMembersWithData(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadMembersWithDataCaption(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadNameColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadNamingTemplate(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadNamingTemplateTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadOrderBy(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadOrderByAttribute(originalObject, carbonObject, referenceResolver));
            AmoExtractBase.Extract(() => ReadOrderByAttributeID(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            AmoExtractBase.Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            AmoExtractBase.Extract(() => ReadProcessingState(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadRootMemberIf(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadSkippedLevelsColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadType(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadUnaryOperatorColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadUsage(originalObject, carbonObject, filterProvider));
            AmoExtractBase.Extract(() => ReadValueColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadVisualizationProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            #endregion

            PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, @"Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAnnotations(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "Annotations",
                () => originalObject.Annotations,
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadAttributeHierarchyDisplayFolder(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "AttributeHierarchyDisplayFolder",
                () => originalObject.AttributeHierarchyDisplayFolder,
                filterProvider);
        }

        private static void ReadAttributeHierarchyEnabled(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "AttributeHierarchyEnabled",
                () => originalObject.AttributeHierarchyEnabled,
                filterProvider);
        }

        private static void ReadAttributeHierarchyOptimizedState(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "AttributeHierarchyOptimizedState",
                () => originalObject.AttributeHierarchyOptimizedState,
                filterProvider);
        }

        private static void ReadAttributeHierarchyOrdered(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "AttributeHierarchyOrdered",
                () => originalObject.AttributeHierarchyOrdered,
                filterProvider);
        }

        private static void ReadAttributeHierarchyProcessingState(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "AttributeHierarchyProcessingState",
                () => originalObject.AttributeHierarchyProcessingState,
                filterProvider);
        }

        private static void ReadAttributeHierarchyVisible(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "AttributeHierarchyVisible",
                () => originalObject.AttributeHierarchyVisible,
                filterProvider);
        }

        private static void ReadAttributeRelationships(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "AttributeRelationships",
                () => originalObject.AttributeRelationships,
                AmoAttributeRelationshipCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadCustomRollupColumn(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "CustomRollupColumn",
                () => originalObject.CustomRollupColumn,
                AmoDataItem.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadCustomRollupPropertiesColumn(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "CustomRollupPropertiesColumn",
                () => originalObject.CustomRollupPropertiesColumn,
                AmoDataItem.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadDefaultMember(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "DefaultMember",
                () => originalObject.DefaultMember,
                filterProvider);
        }

        private static void ReadDescription(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "Description",
                () => originalObject.Description,
                filterProvider);
        }

        private static void ReadDiscretizationBucketCount(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "DiscretizationBucketCount",
                () => originalObject.DiscretizationBucketCount,
                filterProvider);
        }

        private static void ReadDiscretizationMethod(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "DiscretizationMethod",
                () => originalObject.DiscretizationMethod,
                filterProvider);
        }

        private static void ReadEstimatedCount(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "EstimatedCount",
                () => originalObject.EstimatedCount,
                filterProvider);
        }

        private static void ReadExtendedType(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "ExtendedType",
                () => originalObject.ExtendedType,
                filterProvider);
        }

        private static void ReadFormatString(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "FormatString",
                () => originalObject.FormatString,
                filterProvider);
        }

        private static void ReadGroupingBehavior(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "GroupingBehavior",
                () => originalObject.GroupingBehavior,
                filterProvider);
        }

        private static void ReadID(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "ID",
                () => originalObject.ID,
                filterProvider);
        }

        private static void ReadInstanceSelection(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "InstanceSelection",
                () => originalObject.InstanceSelection,
                filterProvider);
        }

        private static void ReadIsAggregatable(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "IsAggregatable",
                () => originalObject.IsAggregatable,
                filterProvider);
        }

        private static void ReadKeyColumns(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "KeyColumns",
                () => originalObject.KeyColumns,
                AmoDataItemCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadKeyUniquenessGuarantee(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "KeyUniquenessGuarantee",
                () => originalObject.KeyUniquenessGuarantee,
                filterProvider);
        }

        private static void ReadMemberNamesUnique(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "MemberNamesUnique",
                () => originalObject.MemberNamesUnique,
                filterProvider);
        }

        private static void ReadMembersWithData(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "MembersWithData",
                () => originalObject.MembersWithData,
                filterProvider);
        }

        private static void ReadMembersWithDataCaption(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "MembersWithDataCaption",
                () => originalObject.MembersWithDataCaption,
                filterProvider);
        }

        private static void ReadName(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "Name",
                () => originalObject.Name,
                filterProvider);
        }

        private static void ReadNameColumn(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "NameColumn",
                () => originalObject.NameColumn,
                AmoDataItem.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadNamingTemplate(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "NamingTemplate",
                () => originalObject.NamingTemplate,
                filterProvider);
        }

        private static void ReadNamingTemplateTranslations(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "NamingTemplateTranslations",
                () => originalObject.NamingTemplateTranslations,
                AmoTranslationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadOrderBy(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "OrderBy",
                () => originalObject.OrderBy,
                filterProvider);
        }

        private static void ReadOrderByAttribute(DimensionAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference(() => originalObject.OrderByAttribute,
                "OrderByAttribute",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadOrderByAttributeID(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "OrderByAttributeID",
                () => originalObject.OrderByAttributeID,
                filterProvider);
        }

        private static void ReadParentDatabase(DimensionAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference(() => originalObject.ParentDatabase,
                "ParentDatabase",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadParentServer(DimensionAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference(() => originalObject.ParentServer,
                "ParentServer",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        private static void ReadProcessingState(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "ProcessingState",
                () => originalObject.ProcessingState,
                filterProvider);
        }

        private static void ReadRootMemberIf(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "RootMemberIf",
                () => originalObject.RootMemberIf,
                filterProvider);
        }

        private static void ReadSiteID(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "SiteID",
                () => originalObject.SiteID,
                filterProvider);
        }

        private static void ReadSkippedLevelsColumn(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "SkippedLevelsColumn",
                () => originalObject.SkippedLevelsColumn,
                AmoDataItem.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadSource(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "Source",
                () => originalObject.Source,
                AmoBinding.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadTranslations(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "Translations",
                () => originalObject.Translations,
                AmoAttributeTranslationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadType(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "Type",
                () => originalObject.Type,
                filterProvider);
        }

        private static void ReadUnaryOperatorColumn(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "UnaryOperatorColumn",
                () => originalObject.UnaryOperatorColumn,
                AmoDataItem.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadUsage(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject,
                "Usage",
                () => originalObject.Usage,
                filterProvider);
        }

        private static void ReadValueColumn(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "ValueColumn",
                () => originalObject.ValueColumn,
                AmoDataItem.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }

        private static void ReadVisualizationProperties(DimensionAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject,
                "VisualizationProperties",
                () => originalObject.VisualizationProperties,
                AmoDimensionAttributeVisualizationProperties.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        #endregion

        #region Dynamic Tree View Methods
        /// <summary>
        /// Reads the dynamic nodes from Microsoft.AnalysisServices.DimensionAttribute object to be shown in the Database Explorer.
        /// </summary>
        /// <param name="originalObject">An instance an Microsoft.AnalysisServices.DimensionAttribute object to have its child nodes added to TreeView.</param>
        /// <param name="parent">The parent object node to whom the children dynamic nodes should be added.</param>
        /// <param name="excludedTypeNames">Set of the types that shouldn't be evaluated as dynamic root nodes. Matches are case-insensitive.</param>
        /// <returns>Returns a collection with the dynamic nodes added to this object.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool evaluateChildren = true;

            // Actual Dynamic Children
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            #region DynamicCarbonObjectNode Section

            Logger.Info(string.Format(CultureInfo.CurrentCulture, @"Began reading dynamic children for object {0} : {1}", parent.ObjectName, @"DimensionAttribute"));

            if (!evaluateChildren)
            {
                return nodes;
            }

            AmoExtractBase.Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseKeyColumns(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseNameColumn(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseAttributeRelationships(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseSkippedLevelsColumn(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseNamingTemplateTranslations(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseCustomRollupColumn(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseCustomRollupPropertiesColumn(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseUnaryOperatorColumn(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseValueColumn(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseVisualizationProperties(originalObject, parent, excludedTypeNames, nodes));
            AmoExtractBase.Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            #endregion
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, @"Finished loading from dynamic object {0}", parent.ObjectName));
            
            return nodes;
        }

        private static void BrowseSource(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "Source",
                () => originalObject.Source,
                excludedTypeNames,
                AmoBinding.ReadDynamicNodes);
        }

        private static void BrowseKeyColumns(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "KeyColumns",
                () => originalObject.KeyColumns,
                excludedTypeNames,
                AmoDataItemCollection.ReadDynamicNodes);
        }

        private static void BrowseNameColumn(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "NameColumn",
                () => originalObject.NameColumn,
                excludedTypeNames,
                AmoDataItem.ReadDynamicNodes);
        }

        private static void BrowseTranslations(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "Translations",
                () => originalObject.Translations,
                excludedTypeNames,
                AmoAttributeTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseAttributeRelationships(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "AttributeRelationships",
                () => originalObject.AttributeRelationships,
                excludedTypeNames,
                AmoAttributeRelationshipCollection.ReadDynamicNodes);
        }

        private static void BrowseSkippedLevelsColumn(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "SkippedLevelsColumn",
                () => originalObject.SkippedLevelsColumn,
                excludedTypeNames,
                AmoDataItem.ReadDynamicNodes);
        }

        private static void BrowseNamingTemplateTranslations(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "NamingTemplateTranslations",
                () => originalObject.NamingTemplateTranslations,
                excludedTypeNames,
                AmoTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseCustomRollupColumn(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "CustomRollupColumn",
                () => originalObject.CustomRollupColumn,
                excludedTypeNames,
                AmoDataItem.ReadDynamicNodes);
        }

        private static void BrowseCustomRollupPropertiesColumn(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "CustomRollupPropertiesColumn",
                () => originalObject.CustomRollupPropertiesColumn,
                excludedTypeNames,
                AmoDataItem.ReadDynamicNodes);
        }

        private static void BrowseUnaryOperatorColumn(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "UnaryOperatorColumn",
                () => originalObject.UnaryOperatorColumn,
                excludedTypeNames,
                AmoDataItem.ReadDynamicNodes);
        }

        private static void BrowseValueColumn(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "ValueColumn",
                () => originalObject.ValueColumn,
                excludedTypeNames,
                AmoDataItem.ReadDynamicNodes);
        }

        private static void BrowseVisualizationProperties(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "VisualizationProperties",
                () => originalObject.VisualizationProperties,
                excludedTypeNames,
                AmoDimensionAttributeVisualizationProperties.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(DimensionAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "Annotations",
                () => originalObject.Annotations,
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }
        #endregion
    }
}
