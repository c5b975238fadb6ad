namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using CarbonFramework;
    using CarbonFramework.Providers;
    using log4net;
    using log4net.Core;
    using Microsoft.AnalysisServices;
    using AmoExtract;
    using GarbeNix.Common.Providers.Ssas2012;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAlgorithmParameter : AmoExtractBase {
        
        public static ICarbonObject Read(AlgorithmParameter originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
             Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AlgorithmParameter", (carbonObject.Parent == null ? (String.Empty) : ((ICarbonObjectNameTree)(carbonObject.Parent)).ObjectName), ((ICarbonObjectNameTree)(carbonObject)).ObjectName)); 
            
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)(carbonObject)).ObjectName));
            
            return carbonObject;
        }
        
        private static void ReadName(AlgorithmParameter originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AlgorithmParameter originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            var isIncluded = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AlgorithmParameter", parent.ObjectName));
            if (!isIncluded) {
                return nodes;
            }
            
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

    }
}
