using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas2012.AmoExtract;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoCalculationProperty:AmoExtractBase {

		public static ICarbonObject Read(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null) {
				throw new System.ArgumentNullException("carbonObject");
			}
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CalculationProperty", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadAssociatedMeasureGroupID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadBackColor(originalObject, carbonObject, filterProvider));
			Extract(() => ReadCalculationReference(originalObject, carbonObject, filterProvider));
			Extract(() => ReadCalculationType(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDisplayFolder(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFontFlags(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFontName(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFontSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadForeColor(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFormatString(originalObject, carbonObject, filterProvider));
			Extract(() => ReadLanguage(originalObject, carbonObject, filterProvider));
			Extract(() => ReadNonEmptyBehavior(originalObject, carbonObject, filterProvider));
			Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadSolveOrder(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadVisible(originalObject, carbonObject, filterProvider));
			Extract(() => ReadVisualizationProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		private static void ReadAnnotations(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver){
			CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations , AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}
		private static void ReadAssociatedMeasureGroupID(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "AssociatedMeasureGroupID", () => originalObject.AssociatedMeasureGroupID , filterProvider);
		}
		private static void ReadBackColor(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "BackColor", () => originalObject.BackColor , filterProvider);
		}
		private static void ReadCalculationReference(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "CalculationReference", () => originalObject.CalculationReference , filterProvider);
		}
		private static void ReadCalculationType(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "CalculationType", () => originalObject.CalculationType , filterProvider);
		}
		private static void ReadDescription(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "Description", () => originalObject.Description , filterProvider);
		}
		private static void ReadDisplayFolder(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "DisplayFolder", () => originalObject.DisplayFolder , filterProvider);
		}
		private static void ReadFontFlags(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "FontFlags", () => originalObject.FontFlags , filterProvider);
		}
		private static void ReadFontName(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "FontName", () => originalObject.FontName , filterProvider);
		}
		private static void ReadFontSize(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "FontSize", () => originalObject.FontSize , filterProvider);
		}
		private static void ReadForeColor(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "ForeColor", () => originalObject.ForeColor , filterProvider);
		}
		private static void ReadFormatString(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "FormatString", () => originalObject.FormatString , filterProvider);
		}
		private static void ReadLanguage(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "Language", () => originalObject.Language , filterProvider);
		}
		private static void ReadNonEmptyBehavior(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "NonEmptyBehavior", () => originalObject.NonEmptyBehavior , filterProvider);
		}
		private static void ReadParentCube(CalculationProperty originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver){
			CreateDeferredReference(() => originalObject.ParentCube , "ParentCube", "Direct", carbonObject, referenceResolver);
		}
		private static void ReadParentDatabase(CalculationProperty originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver){
			CreateDeferredReference(() => originalObject.ParentDatabase , "ParentDatabase", "Direct", carbonObject, referenceResolver);
		}
		private static void ReadParentServer(CalculationProperty originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver){
			CreateDeferredReference(() => originalObject.ParentServer , "ParentServer", "Direct", carbonObject, referenceResolver);
		}
		private static void ReadSolveOrder(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "SolveOrder", () => originalObject.SolveOrder , filterProvider);
		}
		private static void ReadTranslations(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver){
			CreateObject<TranslationCollection>(carbonObject, "Translations", () => originalObject.Translations , AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
		}
		private static void ReadVisible(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "Visible", () => originalObject.Visible , filterProvider);
		}
		private static void ReadVisualizationProperties(CalculationProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver){
			CreateObject<CalculationPropertyVisualizationProperties>(carbonObject, "VisualizationProperties", () => originalObject.VisualizationProperties , AmoCalculationPropertyVisualizationProperties.Read, filterProvider, reporter, referenceResolver);
		}
		public static System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CalculationProperty originalObject, DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames)
		{
			var nodes = new System.Collections.Generic.List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CalculationProperty", parent.ObjectName));
			Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseVisualizationProperties(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		private static void BrowseTranslations(CalculationProperty originalObject, DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<TranslationCollection>(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
		}
		private static void BrowseVisualizationProperties(CalculationProperty originalObject, DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<CalculationPropertyVisualizationProperties>(parent, nodes, "VisualizationProperties", () => originalObject.VisualizationProperties, excludedTypeNames, AmoCalculationPropertyVisualizationProperties.ReadDynamicNodes);
		}
		private static void BrowseAnnotations(CalculationProperty originalObject, DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
		}
	}
}
