using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
  [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
  public class AmoAggregationInstanceAttribute : AmoExtractBase
  {
    
    public static ICarbonObject Read( AggregationInstanceAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
    {
      if( carbonObject == null )
        throw new ArgumentNullException( "carbonObject" );
      
      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AggregationInstanceAttribute", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName ) );
      Extract(() => ReadAnnotations(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
      Extract(() => ReadAttributeID(originalObject,carbonObject,filterProvider));
      Extract(() => ReadKeyColumns(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName ) );
      return carbonObject;
    }
    
    private static void ReadAnnotations( AggregationInstanceAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
    {
      CreateObject( carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver );
    }
    private static void ReadAttributeID( AggregationInstanceAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
    {
      CreateProperty( carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider );
    }
    private static void ReadKeyColumns( AggregationInstanceAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
    {
      CreateObject( carbonObject, "KeyColumns", () => originalObject.KeyColumns, AmoDataItemCollection.Read, filterProvider, reporter, referenceResolver );
    }
    
    public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes( AggregationInstanceAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames )
    {
     
      		bool hasCycle = true;
      		var nodes = new List<DynamicCarbonObjectNode>();
      		Logger.Info( String.Format( CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationInstanceAttribute", parent.ObjectName ) );

			if( !hasCycle )
			{
				return nodes;	
			}
      
      Extract(() => BrowseKeyColumns(originalObject,parent,excludedTypeNames, nodes));
      Extract(() => BrowseAnnotations(originalObject,parent,excludedTypeNames, nodes));
      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName ) );
      return nodes;
    }
    private static void BrowseKeyColumns( AggregationInstanceAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
    {
      AddDynamicNode(parent, nodes, "KeyColumns", () => originalObject.KeyColumns, excludedTypeNames, AmoDataItemCollection.ReadDynamicNodes);
    }
    private static void BrowseAnnotations( AggregationInstanceAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
    {
      AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
    }
  }
}
