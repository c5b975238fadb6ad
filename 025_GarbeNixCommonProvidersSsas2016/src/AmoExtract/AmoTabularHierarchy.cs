using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularHierarchy : AmoExtractBase
	{
		
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularHierarchy", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			Extract( () => ReadAnnotations(originalObject, carbonObject, filterProvider,  reporter, referenceResolver) );
			
			Extract( () => ReadDescription(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadIsHidden(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadIsRemoved(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadLevels(originalObject, carbonObject, filterProvider,  reporter, referenceResolver) );
			
			Extract( () => ReadModifiedTime(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadName(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadObjectType(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadRefreshedTime(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadState(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadTable(originalObject, carbonObject, referenceResolver) );
			
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<Microsoft.AnalysisServices.Tabular.HierarchyAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularHierarchyAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}
		
		private static void ReadDescription(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
		}
		
		private static void ReadIsHidden(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "IsHidden", () => originalObject.IsHidden, filterProvider);
		}
		
		private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
		}
		
		private static void ReadLevels(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<Microsoft.AnalysisServices.Tabular.LevelCollection>(carbonObject, "Levels", () => originalObject.Levels, AmoTabularLevelCollection.Read, filterProvider, reporter, referenceResolver);
		}
		
		private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
		}
		
		private static void ReadName(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
		}
		
		private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
		}
		
		private static void ReadRefreshedTime(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<System.DateTime>(carbonObject, "RefreshedTime", () => originalObject.RefreshedTime, filterProvider);
		}
		
		private static void ReadState(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectState>(carbonObject, "State", () => originalObject.State, filterProvider);
		}
		
		private static void ReadStructureModifiedTime(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<System.DateTime>(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
		}
		
		private static void ReadTable(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Table>(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
		}
		
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
		    bool recusive = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularHierarchy", parent.ObjectName));
			
			if (!recusive)
			{
				return nodes;
			}
			
			Extract( () => BrowseLevels(originalObject, parent, excludedTypeNames, nodes) );
			
			Extract( () => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes) );
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		
		private static void BrowseLevels(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Levels", () => originalObject.Levels, excludedTypeNames, AmoTabularLevelCollection.ReadDynamicNodes);
		}
		
		private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.Hierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularHierarchyAnnotationCollection.ReadDynamicNodes);
		}
		
	}
}
