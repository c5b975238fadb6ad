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
	/// Provides methods for loading a <see cref="ICarbonObject" /> instance from a <see cref="CalculationPropertyCollection" /> object. See Microsoft documentation for more information.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCalculationPropertyCollection : AmoExtractBase
    {
		/// <summary>
		/// Reads the defined <see cref="CalculationPropertyCollection"/> into the defined <see cref="CarbonCalculationPropertyCollection"/>.
		/// </summary>
		/// <param name="originalObject">The <see cref="CalculationPropertyCollection"/> to read the value from.</param>
		/// <param name="carbonObject">The <see cref="CarbonCalculationPropertyCollection"/> to persist the value on. If null, an exception will be thrown.</param>
		/// <param name="filterProvider">The filter engine which should be used. If null, all object will be returned.</param>
		/// <param name="reporter">The progress reporting engine to use.</param>
		/// <param name="referenceResolver">The reference resolver to use.</param>
		/// <param name="itemIndex">The current item's index.</param>
		/// <param name="itemsCount">Total items count.</param>
		/// <returns>
		/// The original <see cref="CarbonCalculationPropertyCollection"/> that was extracted for the <see cref="CalculationPropertyCollection"/>. In most cases, this will be the carbonObject passed to it.
		/// </returns>
		/// <exception cref="ArgumentNullException"><paramref name="carbonObject"/> is null.</exception>
		public static ICarbonObject Read(CalculationPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
		if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
			
		 ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CalculationPropertyCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
		
			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));	
			
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));	
			
		
		ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
		
            return carbonObject;
		}
		
	    private static void ReadCount(CalculationPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
		
	    private static void ReadIsFixedSize(CalculationPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
		
	    private static void ReadIsReadOnly(CalculationPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
		
	    private static void ReadIsSynchronized(CalculationPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
		
	    private static void ReadItem(CalculationPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			int ItemIndex = 0;			
			ProviderExtractBase.CreateCollection<CalculationProperty>(originalObject, carbonObject, AmoCalculationProperty.Read, item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }
		
		/// <summary>
		/// Reads the children of the defined <see cref="CarbonCalculationPropertyCollection" /> into a set of <see cref="DynamicCarbonObjectNode" /> instances.
		/// </summary>
		/// <param name="originalObject">The <see cref="CalculationPropertyCollection"/> to read the value from.</param>
		/// <param name="parent">The <see cref="DynamicCarbonObjectNode"/> of the parent item.</param>
		/// <param name="excludedTypeNames">The collection of possibly excluded typenames.</param>
		/// <returns>
		/// A collection of <see cref="DynamicCarbonObjectNode" /> containing defining all children of the specified <see cref="CarbonCalculationPropertyCollection"/>.
		/// </returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CalculationPropertyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CalculationPropertyCollection", parent.ObjectName));
			
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		
		private static void BrowseItem(CalculationPropertyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
			int ItemIndex = 0;
			ProviderExtractBase.AddDynamicCollectionNodes<CalculationProperty>(originalObject, parent, nodes, item => ProviderExtractBase.CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoCalculationProperty.ReadDynamicNodes);	}
        
	}
}
