using System;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Collections.Generic;
using Microsoft.AnalysisServices.Tabular;
using System.CodeDom.Compiler;
using CFP = GarbeNix.CarbonFramework.Providers;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
    public class AmoTabularMetadataObject
        : AmoExtractBase
    {
        public static ICarbonObject Read(
            Microsoft.AnalysisServices.Tabular.MetadataObject originalObject, 
            ICarbonObject carbonObject, 
            IFilterProvider filterProvider, 
            IProgressReporter reporter,
            IReferenceResolver referenceResolver, 
            Int32 itemIndex, 
            Int32 itemsCount
        )
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }


            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularMetadataObject", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        
        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.MetadataObject originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);

            
        }
        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.MetadataObject originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);

            
        }

        // Reading Dynamic Children 

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            Microsoft.AnalysisServices.Tabular.MetadataObject originalObject, 
            DynamicCarbonObjectNode parent, 
            ISet<String> excludedTypeNames
        )
        {
            
            Boolean StaticCompilation = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularMetadataObject", parent.ObjectName));
            if (StaticCompilation == false)
            {
                return nodes;
            }   

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

    }
}
