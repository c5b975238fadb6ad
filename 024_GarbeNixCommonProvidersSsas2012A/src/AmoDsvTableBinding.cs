namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	using GarbeNix.CarbonFramework;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel.Composition;
	using System.Linq;
	using System.Globalization;
	using GarbeNix.CarbonFramework.Providers;
	
	/// <summary>
	/// AmoExtract for Analysis Services Object Model Microsoft.AnalysisServices.DsvTableBinding
	/// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDsvTableBinding : AmoExtractBase
	{
	    /// <summary>
		/// Processes an AMO object and generates CarbonObjectProperties based on the object's properties
		/// and a Carbon ObjectSchema.
		/// </summary>
		/// <param name="originalObject">An AMO object</param>
		/// <param name="carbonObject">A Carbon object</param>
		/// <param name="filterProvider">Filter Provider used for filtering properties</param>
		/// <param name="reporter">The IProgressReporter.</param>
		/// <param name="referenceResolver">The IReferenceResolver.</param>
		/// <returns>The given Carbon object with its properties filled in</returns>
		public static ICarbonObject Read(
			Microsoft.AnalysisServices.DsvTableBinding originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
			int itemsCount)
		{			
		    if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Began Processing Object {0}.{1} : DsvTableBinding", 
				 carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
            AmoExtractBase.Extract(() => ReadDataEmbeddingStyle(originalObject, carbonObject, filterProvider)); // original:DataEmbeddingStyle; target:DataEmbeddingStyle
            AmoExtractBase.Extract(() => ReadDataSourceViewID(originalObject, carbonObject, filterProvider)); // original:DataSourceViewID; target:DataSourceViewID
            AmoExtractBase.Extract(() => ReadTableID(originalObject, carbonObject, filterProvider)); // original:TableID; target:TableID
			
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
		    return carbonObject;
		}
		
		private static void ReadDataEmbeddingStyle(
			Microsoft.AnalysisServices.DsvTableBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<Microsoft.AnalysisServices.DataEmbeddingStyle>(carbonObject, 
				"DataEmbeddingStyle",
				() => originalObject.DataEmbeddingStyle, 
				filterProvider);
		}
		
		private static void ReadDataSourceViewID(
			Microsoft.AnalysisServices.DsvTableBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, 
				"DataSourceViewID",
				() => originalObject.DataSourceViewID, 
				filterProvider);
		}
		
		private static void ReadTableID(
			Microsoft.AnalysisServices.DsvTableBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, 
				"TableID",
				() => originalObject.TableID, 
				filterProvider);
		}
		
	    /// <summary>
		/// Looks at the dynamic properties of the given parent for children nodes.
		/// This allows for custom handling of adding dynamic children into the source tree.
		/// </summary>
		/// <param name="originalObject">An AMO object</param>
		/// <param name="parent">The parent DynamicCarbonObjectNode</param>
		/// <param name="excludedTypeNames">Types that should be filtered or excluded from the returned collection</param>
		/// <returns>An IEnumerable of DynamicCarbonObjectNodes to insert into the tree</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
		    Microsoft.AnalysisServices.DsvTableBinding originalObject,
		    DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames)
		{
		    bool ssasExtractDsvTableBinding = true;
		    List<DynamicCarbonObjectNode> dynamicNodes = new List<DynamicCarbonObjectNode>();
		    
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Began reading dynamic children for object {0} : DsvTableBinding", parent.ObjectName));		    
		    
		    if (!ssasExtractDsvTableBinding) {
                return dynamicNodes;
            }
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Finished loading from dynamic object {0}", parent.ObjectName));

		    return dynamicNodes;
		}
	}
}
