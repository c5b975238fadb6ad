using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
  [System.CodeDom.Compiler.GeneratedCode( "GarbeNix.CodeGen", "1.0.0.0" )]
  public class AmoAggregationAttribute : AmoExtractBase
  {
    
    public static ICarbonObject Read( AggregationAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
    {
      if( carbonObject == null )
        throw new ArgumentNullException( "carbonObject" );
      
      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AggregationAttribute", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName ) );
      Extract(() => ReadAnnotations(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
      Extract(() => ReadAttribute(originalObject,carbonObject,referenceResolver));
      Extract(() => ReadAttributeID(originalObject,carbonObject,filterProvider));
      Extract(() => ReadCubeAttribute(originalObject,carbonObject,filterProvider,reporter,referenceResolver));
      Extract(() => ReadParentAggregation(originalObject,carbonObject,referenceResolver));
      Extract(() => ReadParentAggregationDesign(originalObject,carbonObject,referenceResolver));
      Extract(() => ReadParentCube(originalObject,carbonObject,referenceResolver));
      Extract(() => ReadParentDatabase(originalObject,carbonObject,referenceResolver));
      Extract(() => ReadParentMeasureGroup(originalObject,carbonObject,referenceResolver));
      Extract(() => ReadParentServer(originalObject,carbonObject,referenceResolver));
      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName ) );
      return carbonObject;
    }
    
    private static void ReadAnnotations( AggregationAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
    {
      CreateObject( carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver );
    }
    private static void ReadAttribute( AggregationAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
    {
      CreateDeferredReference( () => originalObject.Attribute, "Attribute", "Direct", carbonObject, referenceResolver );
    }
    private static void ReadAttributeID( AggregationAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
    {
      CreateProperty( carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider );
    }
    private static void ReadCubeAttribute( AggregationAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
    {
      CreateObject( carbonObject, "CubeAttribute", () => originalObject.CubeAttribute, AmoCubeAttribute.Read, filterProvider, reporter, referenceResolver );
    }
    private static void ReadParentAggregation( AggregationAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
    {
      CreateDeferredReference( () => originalObject.ParentAggregation, "ParentAggregation", "Direct", carbonObject, referenceResolver );
    }
    private static void ReadParentAggregationDesign( AggregationAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
    {
      CreateDeferredReference( () => originalObject.ParentAggregationDesign, "ParentAggregationDesign", "Direct", carbonObject, referenceResolver );
    }
    private static void ReadParentCube( AggregationAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
    {
      CreateDeferredReference( () => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver );
    }
    private static void ReadParentDatabase( AggregationAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
    {
      CreateDeferredReference( () => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver );
    }
    private static void ReadParentMeasureGroup( AggregationAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
    {
      CreateDeferredReference( () => originalObject.ParentMeasureGroup, "ParentMeasureGroup", "Direct", carbonObject, referenceResolver );
    }
    private static void ReadParentServer( AggregationAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
    {
      CreateDeferredReference( () => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver );
    }
    
    public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes( AggregationAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames )
    {
     
      		bool hasCycle = true;
      		var nodes = new List<DynamicCarbonObjectNode>();
      		Logger.Info( String.Format( CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationAttribute", parent.ObjectName ) );

			if( !hasCycle )
			{
				return nodes;	
			}
      
      Extract(() => BrowseCubeAttribute(originalObject,parent,excludedTypeNames, nodes));
      Extract(() => BrowseAnnotations(originalObject,parent,excludedTypeNames, nodes));
      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName ) );
      return nodes;
    }
    private static void BrowseCubeAttribute( AggregationAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
    {
      AddDynamicNode(parent, nodes, "CubeAttribute", () => originalObject.CubeAttribute, excludedTypeNames, AmoCubeAttribute.ReadDynamicNodes);
    }
    private static void BrowseAnnotations( AggregationAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
    {
      AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
    }
  }
}
