#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers;
using GarbeNix.Common.Providers.Ssas2016.AmoExtract;
using DCON = Microsoft.AnalysisServices;
using DDDTO = Microsoft.AnalysisServices;
using DSDTI = Microsoft.AnalysisServices;

#endregion

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
    //+ Generated code. Do not change!
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoQueryNotificationCollection:AmoExtractBase {
        //+ <Read Method>
        #region Read Method

        public static ICarbonObject Read(DCON.QueryNotificationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : QueryNotificationCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        static void ReadCount(DCON.QueryNotificationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        static void ReadItem(DCON.QueryNotificationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            int ItemIndex = 0;
            CreateCollection<DCON.QueryNotification>(originalObject, carbonObject, AmoQueryNotification.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }
        #endregion
        //+ </Read Method>

        //+ <Dynamic Read Method>
        #region Dynamic Read Method

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DDDTO.QueryNotificationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            bool continueExecution = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : QueryNotificationCollection", parent.ObjectName));

            if (!continueExecution) return nodes;
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        static void BrowseItem(DDDTO.QueryNotificationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            int ItemIndex = 0;
            AddDynamicCollectionNodes<global::Microsoft.AnalysisServices.QueryNotification>(
                originalObject, 
                parent, 
                nodes, 
                item => CreateLabel("Item", ref ItemIndex), 
                excludedTypeNames,
                AmoQueryNotification.ReadDynamicNodes);
        }
        #endregion
        //+ </Dynamic Read Method>
    }
}
