#pragma warning disable 1591

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;

    using Microsoft.AnalysisServices;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDatabase : AmoExtractBase
    {
        private static void PreProcessCarbonObject(ref Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, ref GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            var _newMessageNode = reporter.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Ssas.Properties.Resources.AmoDatabase_Reading_database___0_____, originalObject.Name), GarbeNix.Common.Messages.StatusMessageType.Information);
            reporter = new GarbeNix.CarbonFramework.Providers.ProgressReporterProxy(reporter, _newMessageNode);
            
        }
        
        private static void PostProcessCarbonObject(ref Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, ref GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            reporter.RootMessageNode.Add(Ssas.Properties.Resources.AmoDatabase_Complete_, GarbeNix.Common.Messages.StatusMessageType.Success);
        }
        
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Database", ((carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

            var cancel = false;

            AmoDatabase.PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

            if(cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName ));
                return carbonObject;
            }
            
            AmoDatabase.Extract(() => AmoDatabase.ReadAccounts(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadAggregationPrefix(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadAssemblies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadCollation(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadCompatibilityLevel(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadCubes(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadDatabasePermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadDataSourceImpersonationInfo(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadDataSources(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadDataSourceViews(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadDbStorageLocation(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadDescription(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadDimensions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadDirectQueryMode(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadDismissedValidationResults(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadDismissedValidationRules(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadEstimatedSize(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadID(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadImagePath(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadImageUniqueID(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadImageUrl(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadImageVersion(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadIsInTransaction(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadIsLoaded(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadLanguage(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadLastProcessed(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadLastUpdate(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadMasterDataSourceID(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadMiningStructures(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadModelType(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadName(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadProcessingPriority(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadReadWriteMode(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadRoles(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadSiteID(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadState(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadStorageEngineUsed(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoDatabase.Extract(() => AmoDatabase.ReadVersion(originalObject, carbonObject, filterProvider));
            AmoDatabase.Extract(() => AmoDatabase.ReadVisible(originalObject, carbonObject, filterProvider));

            PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName ));
            return carbonObject;
        }
        
        private static void ReadAccounts(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.AccountCollection>(carbonObject, "Accounts", () => originalObject.Accounts, AmoAccountCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadAggregationPrefix(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "AggregationPrefix", () => originalObject.AggregationPrefix, filterProvider);
        }
        private static void ReadAnnotations(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadAssemblies(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.AssemblyCollection>(carbonObject, "Assemblies", () => originalObject.Assemblies, AmoAssemblyCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadCollation(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "Collation", () => originalObject.Collation, filterProvider);
        }
        private static void ReadCompatibilityLevel(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<int>(carbonObject, "CompatibilityLevel", () => originalObject.CompatibilityLevel, filterProvider);
        }
        private static void ReadCreatedTimestamp(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<System.DateTime>(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }
        private static void ReadCubes(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.CubeCollection>(carbonObject, "Cubes", () => originalObject.Cubes, AmoCubeCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDatabasePermissions(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.DatabasePermissionCollection>(carbonObject, "DatabasePermissions", () => originalObject.DatabasePermissions, AmoDatabasePermissionCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDataSourceImpersonationInfo(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.ImpersonationInfo>(carbonObject, "DataSourceImpersonationInfo", () => originalObject.DataSourceImpersonationInfo, AmoImpersonationInfo.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDataSources(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.DataSourceCollection>(carbonObject, "DataSources", () => originalObject.DataSources, AmoDataSourceCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDataSourceViews(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.DataSourceViewCollection>(carbonObject, "DataSourceViews", () => originalObject.DataSourceViews, AmoDataSourceViewCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDbStorageLocation(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "DbStorageLocation", () => originalObject.DbStorageLocation, filterProvider);
        }
        private static void ReadDescription(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        private static void ReadDimensions(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.DimensionCollection>(carbonObject, "Dimensions", () => originalObject.Dimensions, AmoDimensionCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDirectQueryMode(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<Microsoft.AnalysisServices.DirectQueryMode>(carbonObject, "DirectQueryMode", () => originalObject.DirectQueryMode, filterProvider);
        }
        private static void ReadDismissedValidationResults(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.DismissedValidationResultCollection>(carbonObject, "DismissedValidationResults", () => originalObject.DismissedValidationResults, AmoDismissedValidationResultCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDismissedValidationRules(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.DismissedValidationRuleCollection>(carbonObject, "DismissedValidationRules", () => originalObject.DismissedValidationRules, AmoDismissedValidationRuleCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadEstimatedSize(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<long>(carbonObject, "EstimatedSize", () => originalObject.EstimatedSize, filterProvider);
        }
        private static void ReadID(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }
        private static void ReadImagePath(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "ImagePath", () => originalObject.ImagePath, filterProvider);
        }
        private static void ReadImageUniqueID(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "ImageUniqueID", () => originalObject.ImageUniqueID, filterProvider);
        }
        private static void ReadImageUrl(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "ImageUrl", () => originalObject.ImageUrl, filterProvider);
        }
        private static void ReadImageVersion(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "ImageVersion", () => originalObject.ImageVersion, filterProvider);
        }
        private static void ReadIsInTransaction(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<bool>(carbonObject, "IsInTransaction", () => originalObject.IsInTransaction, filterProvider);
        }
        private static void ReadIsLoaded(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<bool>(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }
        private static void ReadLanguage(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<int>(carbonObject, "Language", () => originalObject.Language, filterProvider);
        }
        private static void ReadLastProcessed(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<System.DateTime>(carbonObject, "LastProcessed", () => originalObject.LastProcessed, filterProvider);
        }
        private static void ReadLastSchemaUpdate(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<System.DateTime>(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }
        private static void ReadLastUpdate(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<System.DateTime>(carbonObject, "LastUpdate", () => originalObject.LastUpdate, filterProvider);
        }
        private static void ReadMasterDataSourceID(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "MasterDataSourceID", () => originalObject.MasterDataSourceID, filterProvider);
        }
        private static void ReadMiningStructures(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.MiningStructureCollection>(carbonObject, "MiningStructures", () => originalObject.MiningStructures, AmoMiningStructureCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadModelType(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<Microsoft.AnalysisServices.ModelType>(carbonObject, "ModelType", () => originalObject.ModelType, filterProvider);
        }
        private static void ReadName(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadProcessingPriority(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<int>(carbonObject, "ProcessingPriority", () => originalObject.ProcessingPriority, filterProvider);
        }
        private static void ReadReadWriteMode(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<Microsoft.AnalysisServices.ReadWriteMode>(carbonObject, "ReadWriteMode", () => originalObject.ReadWriteMode, filterProvider);
        }
        private static void ReadRoles(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.RoleCollection>(carbonObject, "Roles", () => originalObject.Roles, AmoRoleCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadSiteID(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<string>(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }
        private static void ReadState(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<Microsoft.AnalysisServices.AnalysisState>(carbonObject, "State", () => originalObject.State, filterProvider);
        }
        private static void ReadStorageEngineUsed(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<Microsoft.AnalysisServices.StorageEngineUsed>(carbonObject, "StorageEngineUsed", () => originalObject.StorageEngineUsed, filterProvider);
        }
        private static void ReadTranslations(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            AmoDatabase.CreateObject<Microsoft.AnalysisServices.TranslationCollection>(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadVersion(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<long>(carbonObject, "Version", () => originalObject.Version, filterProvider);
        }
        private static void ReadVisible(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            AmoDatabase.CreateProperty<bool>(carbonObject, "Visible", () => originalObject.Visible, filterProvider);
        }

        public static IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Database", parent.ObjectName));

            AmoDatabase.Extract(() => AmoDatabase.BrowseDataSourceImpersonationInfo(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseDimensions(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseCubes(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseMiningStructures(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseAssemblies(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseDataSources(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseDataSourceViews(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseAccounts(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseRoles(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseDatabasePermissions(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseDismissedValidationRules(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseDismissedValidationResults(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
            AmoDatabase.Extract(() => AmoDatabase.BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));


            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseDataSourceImpersonationInfo(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.ImpersonationInfo>(parent, nodes, "DataSourceImpersonationInfo", () => originalObject.DataSourceImpersonationInfo, excludedTypeNames, AmoImpersonationInfo.ReadDynamicNodes);
        }
        private static void BrowseDimensions(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.DimensionCollection>(parent, nodes, "Dimensions", () => originalObject.Dimensions, excludedTypeNames, AmoDimensionCollection.ReadDynamicNodes);
        }
        private static void BrowseCubes(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.CubeCollection>(parent, nodes, "Cubes", () => originalObject.Cubes, excludedTypeNames, AmoCubeCollection.ReadDynamicNodes);
        }
        private static void BrowseMiningStructures(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.MiningStructureCollection>(parent, nodes, "MiningStructures", () => originalObject.MiningStructures, excludedTypeNames, AmoMiningStructureCollection.ReadDynamicNodes);
        }
        private static void BrowseAssemblies(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.AssemblyCollection>(parent, nodes, "Assemblies", () => originalObject.Assemblies, excludedTypeNames, AmoAssemblyCollection.ReadDynamicNodes);
        }
        private static void BrowseDataSources(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.DataSourceCollection>(parent, nodes, "DataSources", () => originalObject.DataSources, excludedTypeNames, AmoDataSourceCollection.ReadDynamicNodes);
        }
        private static void BrowseDataSourceViews(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.DataSourceViewCollection>(parent, nodes, "DataSourceViews", () => originalObject.DataSourceViews, excludedTypeNames, AmoDataSourceViewCollection.ReadDynamicNodes);
        }
        private static void BrowseAccounts(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.AccountCollection>(parent, nodes, "Accounts", () => originalObject.Accounts, excludedTypeNames, AmoAccountCollection.ReadDynamicNodes);
        }
        private static void BrowseRoles(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.RoleCollection>(parent, nodes, "Roles", () => originalObject.Roles, excludedTypeNames, AmoRoleCollection.ReadDynamicNodes);
        }
        private static void BrowseDatabasePermissions(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.DatabasePermissionCollection>(parent, nodes, "DatabasePermissions", () => originalObject.DatabasePermissions, excludedTypeNames, AmoDatabasePermissionCollection.ReadDynamicNodes);
        }
        private static void BrowseDismissedValidationRules(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.DismissedValidationRuleCollection>(parent, nodes, "DismissedValidationRules", () => originalObject.DismissedValidationRules, excludedTypeNames, AmoDismissedValidationRuleCollection.ReadDynamicNodes);
        }
        private static void BrowseDismissedValidationResults(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.DismissedValidationResultCollection>(parent, nodes, "DismissedValidationResults", () => originalObject.DismissedValidationResults, excludedTypeNames, AmoDismissedValidationResultCollection.ReadDynamicNodes);
        }
        private static void BrowseTranslations(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.TranslationCollection>(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }
        private static void BrowseAnnotations(Microsoft.AnalysisServices.Database originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AmoDatabase.AddDynamicNode<Microsoft.AnalysisServices.AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
