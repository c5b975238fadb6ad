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
	/// AmoExtract for Analysis Services Object Model Microsoft.AnalysisServices.TableBinding
	/// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTableBinding : AmoExtractBase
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
			Microsoft.AnalysisServices.TableBinding originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
			int itemsCount)
		{			
		    if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Began Processing Object {0}.{1} : TableBinding", 
				 carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
            AmoExtractBase.Extract(() => ReadDataSourceID(originalObject, carbonObject, filterProvider)); // original:DataSourceID; target:DataSourceID
            AmoExtractBase.Extract(() => ReadDbSchemaName(originalObject, carbonObject, filterProvider)); // original:DbSchemaName; target:DbSchemaName
            AmoExtractBase.Extract(() => ReadDbTableName(originalObject, carbonObject, filterProvider)); // original:DbTableName; target:DbTableName
			
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
		    return carbonObject;
		}
		
		private static void ReadDataSourceID(
			Microsoft.AnalysisServices.TableBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, 
				"DataSourceID",
				() => originalObject.DataSourceID, 
				filterProvider);
		}
		
		private static void ReadDbSchemaName(
			Microsoft.AnalysisServices.TableBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, 
				"DbSchemaName",
				() => originalObject.DbSchemaName, 
				filterProvider);
		}
		
		private static void ReadDbTableName(
			Microsoft.AnalysisServices.TableBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, 
				"DbTableName",
				() => originalObject.DbTableName, 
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
		    Microsoft.AnalysisServices.TableBinding originalObject,
		    DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames)
		{
		    bool ssasExtractTableBinding = true;
		    List<DynamicCarbonObjectNode> dynamicNodes = new List<DynamicCarbonObjectNode>();
		    
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Began reading dynamic children for object {0} : TableBinding", parent.ObjectName));		    
		    
		    if (!ssasExtractTableBinding) {
                return dynamicNodes;
            }
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Finished loading from dynamic object {0}", parent.ObjectName));

		    return dynamicNodes;
		}
	}
}
