#pragma warning disable
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using Microsoft.AnalysisServices.Tabular;
	using GarbeNix.Common.Providers.Ssas.Properties;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using GarbeNix.Common.Messages;
	using GarbeNix.UI.Activities;

	[System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularModel : AmoExtractBase {
		private static void ReadDatabaseProperties(Model originalObject, CarbonObject carbonObject, IFilterProvider filterProvider) {

			//  Collation
			CreateProperty(carbonObject, "Collation", () => originalObject.Database.Collation, filterProvider);

			//  CompatibilityLevel
			CreateProperty(carbonObject, "CompatibilityLevel", () => originalObject.Database.CompatibilityLevel, filterProvider);

			//  CreatedTimestamp
			CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.Database.CreatedTimestamp, filterProvider);

			//  DbStorageLocation
			CreateProperty(carbonObject, "DbStorageLocation", () => originalObject.Database.DbStorageLocation, filterProvider);

			//  Description
			CreateProperty(carbonObject, "Description", () => originalObject.Database.Description, filterProvider);

			//  EstimatedSize
			CreateProperty(carbonObject, "EstimatedSize", () => originalObject.Database.EstimatedSize, filterProvider);

			//  ID
			CreateProperty(carbonObject, "ID", () => originalObject.Database.ID, filterProvider);

			//  ImagePath
			CreateProperty(carbonObject, "ImagePath", () => originalObject.Database.ImagePath, filterProvider);

			//  ImageUniqueID
			CreateProperty(carbonObject, "ImageUniqueID", () => originalObject.Database.ImageUniqueID, filterProvider);

			//  ImageUrl
			CreateProperty(carbonObject, "ImageUrl", () => originalObject.Database.ImageUrl, filterProvider);

			//  ImageVersion
			CreateProperty(carbonObject, "ImageVersion", () => originalObject.Database.ImageVersion, filterProvider);

			//  IsLoaded
			CreateProperty(carbonObject, "IsLoaded", () => originalObject.Database.IsLoaded, filterProvider);

			//  Language
			CreateProperty(carbonObject, "Language", () => originalObject.Database.Language, filterProvider);

			//  LastProcessed
			CreateProperty(carbonObject, "LastProcessed", () => originalObject.Database.LastProcessed, filterProvider);

			//  LastSchemaUpdate
			CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.Database.LastSchemaUpdate, filterProvider);

			//  LastUpdate
			CreateProperty(carbonObject, "LastUpdate", () => originalObject.Database.LastUpdate, filterProvider);

			//  ModelType
			CreateProperty(carbonObject, "ModelType", () => originalObject.Database.ModelType, filterProvider);

			//  Name
			CreateProperty(carbonObject, "Name", () => originalObject.Database.Name, filterProvider);

			//  ReadWriteMode
			CreateProperty(carbonObject, "ReadWriteMode", () => originalObject.Database.ReadWriteMode, filterProvider);

			//  SiteID
			CreateProperty(carbonObject, "SiteID", () => originalObject.Database.SiteID, filterProvider);

			//  State
			CreateProperty(carbonObject, "State", () => originalObject.Database.State, filterProvider);

			//  StorageEngineUsed
			CreateProperty(carbonObject, "StorageEngineUsed", () => originalObject.Database.StorageEngineUsed, filterProvider);

			//  Version
			CreateProperty(carbonObject, "Version", () => originalObject.Database.Version, filterProvider);

			//  Visible
			CreateProperty(carbonObject, "Visible", () => originalObject.Database.Visible, filterProvider);
		}

		private static void PreProcessCarbonObject(ref Model originalObject, ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount,
			ref bool cancel) {
			ActivityMessageNode ParentUINode = reporter.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Resources.AmoDatabase_Reading_database___0_____, originalObject.Database.Name), StatusMessageType.Information);
			reporter = new ProgressReporterProxy(reporter, ParentUINode);

			CarbonObject DatabaseSection = new CarbonObject("DatabaseProperties", "Carbon.Virtual.Microsoft.AnalysisServices.Tabular.DatabaseProperties");
			carbonObject.Add(DatabaseSection);
			ReadDatabaseProperties(originalObject, DatabaseSection, filterProvider);
		}

		private static void PostProcessCarbonObject(ref Model originalObject, ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
			reporter.RootMessageNode.Add(Resources.AmoDatabase_Complete_, StatusMessageType.Success);
		}

		public static ICarbonObject Read(Model originalObject, ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {

			if (carbonObject == null) {
				throw new ArgumentNullException("carbonObject");
			}

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularModel", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			bool cancel = false;
			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
			if (cancel) {
				ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
				return carbonObject;
			}

			//  Annotations
			Extract(() => ReadAnnotations(originalObject, carbonObject, referenceResolver));

			//  Collation
			Extract(() => ReadCollation(originalObject, carbonObject, filterProvider));

			//  Culture
			Extract(() => ReadCulture(originalObject, carbonObject, filterProvider));

			//  Cultures
			Extract(() => ReadCultures(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			//  DataSources
			Extract(() => ReadDataSources(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			//  DefaultDataView
			Extract(() => ReadDefaultDataView(originalObject, carbonObject, filterProvider));

			//  DefaultMode
			Extract(() => ReadDefaultMode(originalObject, carbonObject, filterProvider));

			//  Description
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));

			//  HasLocalChanges
			Extract(() => ReadHasLocalChanges(originalObject, carbonObject, filterProvider));

			//  IsRemoved
			Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));

			//  ModifiedTime
			Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));

			//  Name
			Extract(() => ReadName(originalObject, carbonObject, filterProvider));

			//  ObjectType
			Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));

			//  Perspectives
			Extract(() => ReadPerspectives(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			//  Relationships
			Extract(() => ReadRelationships(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			//  Roles
			Extract(() => ReadRoles(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			//  StorageLocation
			Extract(() => ReadStorageLocation(originalObject, carbonObject, filterProvider));

			//  StructureModifiedTime
			Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));

			//  Tables
			Extract(() => ReadTables(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		private static void ReadAnnotations(Model originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) {
			CreateDeferredReference(() => originalObject.Annotations, "Annotations", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadCollation(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "Collation", () => originalObject.Collation, filterProvider);
		}

		private static void ReadCulture(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "Culture", () => originalObject.Culture, filterProvider);
		}

		private static void ReadCultures(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter progressReporter, IReferenceResolver referenceResolver) {
			CreateObject(carbonObject, "Cultures", () => originalObject.Cultures, new CarbonConverter<CultureCollection>(AmoTabularCultureCollection.Read), filterProvider, progressReporter, referenceResolver);
		}

		private static void ReadDataSources(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter progressReporter, IReferenceResolver referenceResolver) {
			CreateObject(carbonObject, "DataSources", () => originalObject.DataSources, new CarbonConverter<DataSourceCollection>(AmoTabularDataSourceCollection.Read), filterProvider, progressReporter, referenceResolver);
		}

		private static void ReadDefaultDataView(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "DefaultDataView", () => originalObject.DefaultDataView, filterProvider);
		}

		private static void ReadDefaultMode(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "DefaultMode", () => originalObject.DefaultMode, filterProvider);
		}

		private static void ReadDescription(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
		}

		private static void ReadHasLocalChanges(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "HasLocalChanges", () => originalObject.HasLocalChanges, filterProvider);
		}

		private static void ReadIsRemoved(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
		}

		private static void ReadModifiedTime(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
		}

		private static void ReadName(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
		}

		private static void ReadObjectType(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
		}

		private static void ReadPerspectives(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter progressReporter, IReferenceResolver referenceResolver) {
			CreateObject(carbonObject, "Perspectives", () => originalObject.Perspectives, new CarbonConverter<PerspectiveCollection>(AmoTabularPerspectiveCollection.Read), filterProvider, progressReporter, referenceResolver);
		}

		private static void ReadRelationships(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter progressReporter, IReferenceResolver referenceResolver) {
			CreateObject(carbonObject, "Relationships", () => originalObject.Relationships, new CarbonConverter<RelationshipCollection>(AmoTabularRelationshipCollection.Read), filterProvider, progressReporter, referenceResolver);
		}

		private static void ReadRoles(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter progressReporter, IReferenceResolver referenceResolver) {
			CreateObject(carbonObject, "Roles", () => originalObject.Roles, new CarbonConverter<ModelRoleCollection>(AmoTabularModelRoleCollection.Read), filterProvider, progressReporter, referenceResolver);
		}

		private static void ReadStorageLocation(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "StorageLocation", () => originalObject.StorageLocation, filterProvider);
		}

		private static void ReadStructureModifiedTime(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			CreateProperty(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
		}

		private static void ReadTables(Model originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter progressReporter, IReferenceResolver referenceResolver) {
			CreateObject(carbonObject, "Tables", () => originalObject.Tables, new CarbonConverter<TableCollection>(AmoTabularTableCollection.Read), filterProvider, progressReporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Model originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
			bool cancel = false;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularModel", parent.ObjectName));

			if (cancel) {
				return nodes;
			}

			Extract(() => BrowseTables(originalObject, parent, excludedTypeNames, nodes));

			Extract(() => BrowseRelationships(originalObject, parent, excludedTypeNames, nodes));

			Extract(() => BrowseDataSources(originalObject, parent, excludedTypeNames, nodes));

			Extract(() => BrowsePerspectives(originalObject, parent, excludedTypeNames, nodes));

			Extract(() => BrowseCultures(originalObject, parent, excludedTypeNames, nodes));

			Extract(() => BrowseRoles(originalObject, parent, excludedTypeNames, nodes));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseTables(Model originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			AddDynamicNode(parent, nodes, "Tables", () => originalObject.Tables, excludedTypeNames, new DynamicObjectReader<TableCollection>(AmoTabularTableCollection.ReadDynamicNodes));
		}

		private static void BrowseRelationships(Model originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			AddDynamicNode(parent, nodes, "Relationships", () => originalObject.Relationships, excludedTypeNames, new DynamicObjectReader<RelationshipCollection>(AmoTabularRelationshipCollection.ReadDynamicNodes));
		}

		private static void BrowseDataSources(Model originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			AddDynamicNode(parent, nodes, "DataSources", () => originalObject.DataSources, excludedTypeNames, new DynamicObjectReader<DataSourceCollection>(AmoTabularDataSourceCollection.ReadDynamicNodes));
		}

		private static void BrowsePerspectives(Model originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			AddDynamicNode(parent, nodes, "Perspectives", () => originalObject.Perspectives, excludedTypeNames, new DynamicObjectReader<PerspectiveCollection>(AmoTabularPerspectiveCollection.ReadDynamicNodes));
		}

		private static void BrowseCultures(Model originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			AddDynamicNode(parent, nodes, "Cultures", () => originalObject.Cultures, excludedTypeNames, new DynamicObjectReader<CultureCollection>(AmoTabularCultureCollection.ReadDynamicNodes));
		}

		private static void BrowseRoles(Model originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			AddDynamicNode(parent, nodes, "Roles", () => originalObject.Roles, excludedTypeNames, new DynamicObjectReader<ModelRoleCollection>(AmoTabularModelRoleCollection.ReadDynamicNodes));
		}
	}
}
