#region Using directives

using System;
using System.Globalization;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;



using Microsoft.AnalysisServices.Tabular;
using Microsoft.AnalysisServices;


#endregion 

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract 
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularLinguisticMetadataAnnotationCollection : AmoExtractBase
	  {
        

				public static ICarbonObject Read(LinguisticMetadataAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		    {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularLinguisticMetadataAnnotationCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));			

			      return carbonObject;
		    }

		
		private static void ReadCount(LinguisticMetadataAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "Count", () => 
                  originalObject.Count, filterProvider);

			  }

		private static void ReadIsReadOnly(LinguisticMetadataAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => 
                  originalObject.IsReadOnly, filterProvider);

			  }

		private static void ReadItem(LinguisticMetadataAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
			  {
                ProviderExtractBase.CreateCollection(originalObject, 
                    carbonObject, 
                    AmoTabularAnnotation.Read, 
                    (item) => item.Name, 
                    filterProvider, 
                    reporter, 
                    referenceResolver);

			  }



        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(LinguisticMetadataAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularLinguisticMetadataAnnotationCollection", parent.ObjectName));

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));  

            return nodes;
        }


        

        private static void BrowseItem(LinguisticMetadataAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {          
                ProviderExtractBase.AddDynamicCollectionNodes(originalObject, 
                    parent, 
                    nodes, 
                    (item) => item.Name,
                    excludedTypeNames, 
                    AmoTabularAnnotation.ReadDynamicNodes);
        }


	  }
}
