#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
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
    public class AmoTraceCollection:AmoExtractBase {
        //+ <Read Method>
        #region Read Method

        public static ICarbonObject Read(DCON.TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TraceCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        static void ReadCount(DCON.TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        static void ReadIsFixedSize(DCON.TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
        static void ReadIsReadOnly(DCON.TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        static void ReadIsSynchronized(DCON.TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
        static void ReadItem(DCON.TraceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            CreateCollection<DCON.Trace>(originalObject, carbonObject, AmoTrace.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }
        #endregion
        //+ </Read Method>

        //+ <Dynamic Read Method>
        #region Dynamic Read Method

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DDDTO.TraceCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            bool continueExecution = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TraceCollection", parent.ObjectName));

            if (!continueExecution) return nodes;
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        static void BrowseItem(DDDTO.TraceCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicCollectionNodes<global::Microsoft.AnalysisServices.Trace>(
                originalObject, 
                parent, 
                nodes, 
                k => k.Name, 
                excludedTypeNames,
                AmoTrace.ReadDynamicNodes);
        }
        #endregion
        //+ </Dynamic Read Method>
    }
}
