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
    public class AmoAttributeTranslation : AmoExtractBase
	  {
        

				public static ICarbonObject Read(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		    {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AttributeTranslation", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAnnotations( originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCaption( originalObject, carbonObject, filterProvider));
            Extract(() => ReadCaptionColumn( originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCollectionCaption( originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription( originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayFolder( originalObject, carbonObject, filterProvider));
            Extract(() => ReadLanguage( originalObject, carbonObject, filterProvider));
            Extract(() => ReadMembersWithDataCaption( originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase( originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDimension( originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSourceDescription( originalObject, carbonObject, filterProvider));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));			

			      return carbonObject;
		    }

		
		private static void ReadAnnotations(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
			  {
                ProviderExtractBase.CreateObject(carbonObject, "Annotations", () => 
                  originalObject.Annotations, 
                  AmoAnnotationCollection.Read, 

                  filterProvider, 
                  reporter, 
                  referenceResolver);

			  }

		private static void ReadCaption(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "Caption", () => 
                  originalObject.Caption, filterProvider);

			  }

		private static void ReadCaptionColumn(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
			  {
                ProviderExtractBase.CreateObject(carbonObject, "CaptionColumn", () => 
                  originalObject.CaptionColumn, 
                  AmoDataItem.Read, 

                  filterProvider, 
                  reporter, 
                  referenceResolver);

			  }

		private static void ReadCollectionCaption(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "CollectionCaption", () => 
                  originalObject.CollectionCaption, filterProvider);

			  }

		private static void ReadDescription(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "Description", () => 
                  originalObject.Description, filterProvider);

			  }

		private static void ReadDisplayFolder(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "DisplayFolder", () => 
                  originalObject.DisplayFolder, filterProvider);

			  }

		private static void ReadLanguage(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "Language", () => 
                  originalObject.Language, filterProvider);

			  }

		private static void ReadMembersWithDataCaption(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "MembersWithDataCaption", () => 
                  originalObject.MembersWithDataCaption, filterProvider);

			  }

		private static void ReadParentDatabase(AttributeTranslation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
			  {
                ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Database>(() => originalObject.ParentDatabase, 
                  "ParentDatabase", 
                  "Direct", 
                  carbonObject, 
                  referenceResolver);

			  }

		private static void ReadParentDimension(AttributeTranslation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
			  {
                ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Dimension>(() => originalObject.ParentDimension, 
                  "ParentDimension", 
                  "Direct", 
                  carbonObject, 
                  referenceResolver);

			  }

		private static void ReadSourceDescription(AttributeTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
			  {
                ProviderExtractBase.CreateProperty(carbonObject, "SourceDescription", () => 
                  originalObject.SourceDescription, filterProvider);

			  }



        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AttributeTranslation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AttributeTranslation", parent.ObjectName));

            Extract(() => BrowseCaptionColumn(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));  

            return nodes;
        }


        

        private static void BrowseCaptionColumn(AttributeTranslation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {          
                ProviderExtractBase.AddDynamicNode(parent, 
                    nodes, 
                    "CaptionColumn", 
                    () => originalObject.CaptionColumn, 
                    excludedTypeNames, 
                    AmoDataItem.ReadDynamicNodes);
        }


        private static void BrowseAnnotations(AttributeTranslation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {          
                ProviderExtractBase.AddDynamicNode(parent, 
                    nodes, 
                    "Annotations", 
                    () => originalObject.Annotations, 
                    excludedTypeNames, 
                    AmoAnnotationCollection.ReadDynamicNodes);
        }


	  }
}
