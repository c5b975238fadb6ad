namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	using Microsoft.AnalysisServices.Tabular;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Globalization;
	
	#region Public Members
	
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularRelationshipAnnotationCollection : AmoExtractBase
	{
		public static ICarbonObject Read(
			RelationshipAnnotationCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
			int itemsCount)
		{
			if(carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularRelationshipAnnotationCollection", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));
			
			Extract(() => { ReadCount(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadIsReadOnly(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			
			return carbonObject;
		}
		
		#endregion
		
		#region Properties
		
		#region Count
		
		private static void ReadCount(
			RelationshipAnnotationCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<Int32>(
				carbonObject,
				"Count",
				delegate { return originalObject.Count; },
				filterProvider);
		}
		
		#endregion
		
		#region IsReadOnly
		
		private static void ReadIsReadOnly(
			RelationshipAnnotationCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{
			CreateProperty<Boolean>(
				carbonObject,
				"IsReadOnly",
				delegate { return originalObject.IsReadOnly; },
				filterProvider);
		}
		
		#endregion
		
		#endregion
		
		#region Collections
		
		#region Item
		
		private static void ReadItem(
			RelationshipAnnotationCollection originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver)
		{
			CreateCollection<Annotation>(
				originalObject,
				carbonObject,
				AmoTabularAnnotation.Read,
				delegate(Annotation item) { return item.Name; },
				filterProvider,
				reporter,
				referenceResolver);
		}
		
		#endregion
		
		#endregion
		
		#region Dynamic Nodes
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			RelationshipAnnotationCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames)
		{
			const bool hasChildren = true;
			
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularRelationshipAnnotationCollection", parent.ObjectName));
			if(!hasChildren)
			{
				return nodes;
			}
			
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			
			return nodes;
		}
		
		private static void BrowseItem(
			RelationshipAnnotationCollection originalObject,
			DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularAnnotation.ReadDynamicNodes);
			
		}
		
		#endregion
	}
}
