using Microsoft.AnalysisServices;

using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoHierarchy: AmoExtractBase
	{
		public static ICarbonObject Read(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null) throw new ArgumentNullException("carbonObject");
			
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Hierarchy", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadAllMemberName(originalObject, carbonObject, filterProvider));
			Extract(() => ReadAllMemberTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadAllowDuplicateNames(originalObject, carbonObject, filterProvider));
			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDisplayFolder(originalObject, carbonObject, filterProvider));
			Extract(() => ReadID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadLevels(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadMemberKeysUnique(originalObject, carbonObject, filterProvider));
			Extract(() => ReadMemberNamesUnique(originalObject, carbonObject, filterProvider));
			Extract(() => ReadName(originalObject, carbonObject, filterProvider));
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadProcessingState(originalObject, carbonObject, filterProvider));
			Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadStructureType(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadVisualizationProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}

		private static void ReadAllMemberName(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "AllMemberName", () => originalObject.AllMemberName, filterProvider);
		}

		private static void ReadAllMemberTranslations(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "AllMemberTranslations", () => originalObject.AllMemberTranslations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadAllowDuplicateNames(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "AllowDuplicateNames", () => originalObject.AllowDuplicateNames, filterProvider);
		}

		private static void ReadAnnotations(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadDescription(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
		}

		private static void ReadDisplayFolder(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "DisplayFolder", () => originalObject.DisplayFolder, filterProvider);
		}

		private static void ReadID(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
		}

		private static void ReadLevels(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "Levels", () => originalObject.Levels, AmoLevelCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadMemberKeysUnique(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "MemberKeysUnique", () => originalObject.MemberKeysUnique, filterProvider);
		}

		private static void ReadMemberNamesUnique(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "MemberNamesUnique", () => originalObject.MemberNamesUnique, filterProvider);
		}

		private static void ReadName(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
		}

		private static void ReadParentDatabase(Hierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadParentServer(Hierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadProcessingState(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "ProcessingState", () => originalObject.ProcessingState, filterProvider);
		}

		private static void ReadSiteID(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
		}

		private static void ReadStructureType(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "StructureType", () => originalObject.StructureType, filterProvider);
		}

		private static void ReadTranslations(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadVisualizationProperties(Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "VisualizationProperties", () => originalObject.VisualizationProperties, AmoHierarchyVisualizationProperties.Read, filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			const bool enableDynamicNodes = true;

			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Hierarchy", parent.ObjectName));

			if (!enableDynamicNodes) return nodes;

			Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAllMemberTranslations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseLevels(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseVisualizationProperties(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

		private static void BrowseTranslations(Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
		}

		private static void BrowseAllMemberTranslations(Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "AllMemberTranslations", () => originalObject.AllMemberTranslations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
		}

		private static void BrowseLevels(Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Levels", () => originalObject.Levels, excludedTypeNames, AmoLevelCollection.ReadDynamicNodes);
		}

		private static void BrowseVisualizationProperties(Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "VisualizationProperties", () => originalObject.VisualizationProperties, excludedTypeNames, AmoHierarchyVisualizationProperties.ReadDynamicNodes);
		}

		private static void BrowseAnnotations(Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
		}
	}
}
