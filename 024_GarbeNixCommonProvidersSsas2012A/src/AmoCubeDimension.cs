namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
	using System.Linq;
    using System.Globalization;
    using System.CodeDom.Compiler;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using Microsoft.AnalysisServices;
	
	
	/// <summary>
	/// Provides methods for loading a <see cref="ICarbonObject" /> instance from a <see cref="CubeDimension" /> object. See Microsoft documentation for more information.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCubeDimension : AmoExtractBase
    {
		/// <summary>
		/// Reads the defined <see cref="CubeDimension"/> into the defined <see cref="CarbonCubeDimension"/>.
		/// </summary>
		/// <param name="originalObject">The <see cref="CubeDimension"/> to read the value from.</param>
		/// <param name="carbonObject">The <see cref="CarbonCubeDimension"/> to persist the value on. If null, an exception will be thrown.</param>
		/// <param name="filterProvider">The filter engine which should be used. If null, all object will be returned.</param>
		/// <param name="reporter">The progress reporting engine to use.</param>
		/// <param name="referenceResolver">The reference resolver to use.</param>
		/// <param name="itemIndex">The current item's index.</param>
		/// <param name="itemsCount">Total items count.</param>
		/// <returns>
		/// The original <see cref="CarbonCubeDimension"/> that was extracted for the <see cref="CubeDimension"/>. In most cases, this will be the carbonObject passed to it.
		/// </returns>
		/// <exception cref="ArgumentNullException"><paramref name="carbonObject"/> is null.</exception>
		public static ICarbonObject Read(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
		if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
			
		 ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CubeDimension", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
		
			Extract(() => ReadAllMemberAggregationUsage(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));	
			
			Extract(() => ReadAttributes(originalObject, carbonObject, filterProvider, reporter, referenceResolver));	
			
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadDimension(originalObject, carbonObject, referenceResolver));	
			
			Extract(() => ReadDimensionID(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadHierarchies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));	
			
			Extract(() => ReadHierarchyUniqueNameStyle(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadID(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadMemberUniqueNameStyle(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadName(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));	
			
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));	
			
			Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));	
			
			Extract(() => ReadVisible(originalObject, carbonObject, filterProvider));	
			
		
		ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
		
            return carbonObject;
		}
		
	    private static void ReadAllMemberAggregationUsage(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<AggregationUsage>(carbonObject, "AllMemberAggregationUsage", () => originalObject.AllMemberAggregationUsage, filterProvider);
        }
		
	    private static void ReadAnnotations(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
		
	    private static void ReadAttributes(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateObject<CubeAttributeCollection>(carbonObject, "Attributes", () => originalObject.Attributes, AmoCubeAttributeCollection.Read, filterProvider, reporter, referenceResolver);
        }
		
	    private static void ReadDescription(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
		
	    private static void ReadDimension(CubeDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateDeferredReference<Dimension>(() => originalObject.Dimension, "Dimension", "Direct", carbonObject, referenceResolver);
        }
		
	    private static void ReadDimensionID(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "DimensionID", () => originalObject.DimensionID, filterProvider);
        }
		
	    private static void ReadHierarchies(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateObject<CubeHierarchyCollection>(carbonObject, "Hierarchies", () => originalObject.Hierarchies, AmoCubeHierarchyCollection.Read, filterProvider, reporter, referenceResolver);
        }
		
	    private static void ReadHierarchyUniqueNameStyle(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<HierarchyUniqueNameStyle>(carbonObject, "HierarchyUniqueNameStyle", () => originalObject.HierarchyUniqueNameStyle, filterProvider);
        }
		
	    private static void ReadID(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }
		
	    private static void ReadMemberUniqueNameStyle(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<MemberUniqueNameStyle>(carbonObject, "MemberUniqueNameStyle", () => originalObject.MemberUniqueNameStyle, filterProvider);
        }
		
	    private static void ReadName(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
		
	    private static void ReadParentDatabase(CubeDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateDeferredReference<Database>(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }
		
	    private static void ReadParentServer(CubeDimension originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateDeferredReference<Server>(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }
		
	    private static void ReadSiteID(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }
		
	    private static void ReadTranslations(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateObject<TranslationCollection>(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }
		
	    private static void ReadVisible(CubeDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "Visible", () => originalObject.Visible, filterProvider);
        }
		
		/// <summary>
		/// Reads the children of the defined <see cref="CarbonCubeDimension" /> into a set of <see cref="DynamicCarbonObjectNode" /> instances.
		/// </summary>
		/// <param name="originalObject">The <see cref="CubeDimension"/> to read the value from.</param>
		/// <param name="parent">The <see cref="DynamicCarbonObjectNode"/> of the parent item.</param>
		/// <param name="excludedTypeNames">The collection of possibly excluded typenames.</param>
		/// <returns>
		/// A collection of <see cref="DynamicCarbonObjectNode" /> containing defining all children of the specified <see cref="CarbonCubeDimension"/>.
		/// </returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CubeDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CubeDimension", parent.ObjectName));
			
			Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
			
			Extract(() => BrowseAttributes(originalObject, parent, excludedTypeNames, nodes));
			
			Extract(() => BrowseHierarchies(originalObject, parent, excludedTypeNames, nodes));
			
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
			

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		
		private static void BrowseTranslations(CubeDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {

			ProviderExtractBase.AddDynamicNode(parent, nodes, "Translations", () =>
                originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);	}
        
		private static void BrowseAttributes(CubeDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {

			ProviderExtractBase.AddDynamicNode(parent, nodes, "Attributes", () =>
                originalObject.Attributes, excludedTypeNames, AmoCubeAttributeCollection.ReadDynamicNodes);	}
        
		private static void BrowseHierarchies(CubeDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {

			ProviderExtractBase.AddDynamicNode(parent, nodes, "Hierarchies", () =>
                originalObject.Hierarchies, excludedTypeNames, AmoCubeHierarchyCollection.ReadDynamicNodes);	}
        
		private static void BrowseAnnotations(CubeDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {

			ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () =>
                originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);	}
        
	}
}
