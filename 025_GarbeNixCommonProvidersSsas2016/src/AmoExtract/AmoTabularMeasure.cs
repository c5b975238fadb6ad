using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Security;
using Microsoft.AnalysisServices.Core;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas;
using GarbeNix.Common.Sql;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	
	public class AmoTabularMeasure: AmoExtractBase {
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
			if(carbonObject == null) {
				throw new ArgumentNullException("carbonObject");
			}
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularMeasure", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			Extract(()=>ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(()=>ReadDataType(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadDescription(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadErrorMessage(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadExpression(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadFormatString(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadIsHidden(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadIsRemoved(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadIsSimpleMeasure(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadKPI(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(()=>ReadModifiedTime(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadName(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadObjectType(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadState(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadTable(originalObject, carbonObject, referenceResolver));
			
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
			ProviderExtractBase.CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularMeasureAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadDataType(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "DataType", () => originalObject.DataType, filterProvider);
		}

		private static void ReadDescription(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
		}

		private static void ReadErrorMessage(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "ErrorMessage", () => originalObject.ErrorMessage, filterProvider);
		}

		private static void ReadExpression(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "Expression", () => originalObject.Expression, filterProvider);
		}

		private static void ReadFormatString(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "FormatString", () => originalObject.FormatString, filterProvider);
		}

		private static void ReadIsHidden(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "IsHidden", () => originalObject.IsHidden, filterProvider);
		}

		private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
		}

		private static void ReadIsSimpleMeasure(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "IsSimpleMeasure", () => originalObject.IsSimpleMeasure, filterProvider);
		}

		private static void ReadKPI(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
			ProviderExtractBase.CreateObject(carbonObject, "KPI", () => originalObject.KPI, AmoTabularKPI.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
		}

		private static void ReadName(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
		}

		private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
		}

		private static void ReadState(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "State", () => originalObject.State, filterProvider);
		}

		private static void ReadStructureModifiedTime(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
		}

		private static void ReadTable(Microsoft.AnalysisServices.Tabular.Measure originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) {
			ProviderExtractBase.CreateDeferredReference(()=>originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Measure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
			bool skip_all_the_methods = false;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularMeasure", parent.ObjectName));
			if (skip_all_the_methods) {
				return nodes;
			}
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseKPI(originalObject, parent, excludedTypeNames, nodes));
			
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		
		private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Measure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularMeasureAnnotationCollection.ReadDynamicNodes);
		}

		private static void BrowseKPI(Microsoft.AnalysisServices.Tabular.Measure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			ProviderExtractBase.AddDynamicNode(parent, nodes, "KPI", () => originalObject.KPI, excludedTypeNames, AmoTabularKPI.ReadDynamicNodes);
		}
	}
}
