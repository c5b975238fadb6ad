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
using System.Linq;

#endregion

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
    //+ Generated code. Do not change!
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDatabaseCollection:AmoExtractBase {

        //+ <Modify Helper Methods>
        #region Modify Helper Methods

        static void ReadItem(DCON.DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            foreach (DCON.Database item in originalObject) {
                switch (item.ModelType) {
                    case DCON.ModelType.Tabular:
                        if (item.CompatibilityLevel < 1200) {
                            CreateObject(carbonObject, item.Name, () => item, AmoDatabase.Read, filterProvider,reporter, referenceResolver);
                        } else {
                            CreateObject(carbonObject, item.Name, () => item.Model, AmoTabularModel.Read, filterProvider,reporter, referenceResolver);
                        }
                        break;
                    case DDDTO.ModelType.Multidimensional:
                    default:
                        CreateObject(carbonObject, item.Name, () => item, AmoDatabase.Read, filterProvider, reporter, referenceResolver);
                        break;
                }
            }
        }
        
        static void BrowseDatabase(DDDTO.Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode(
                parent, 
                nodes, 
                originalObject.Name, 
                () => originalObject, 
                excludedTypeNames,
                AmoDatabase.ReadDynamicNodes);
        }
        
        static void BrowseModel(DDDTO.Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode(
                parent, 
                nodes, 
                originalObject.Name, 
                () => originalObject.Model, 
                excludedTypeNames,
                AmoTabularModel.ReadDynamicNodes);
        }
        #endregion
        //+ </Modify Helper Methods>

        //+ <Modified Procedures>
        #region Modified Procedures
        
        static void PreProcessCarbonObject(ref DCON.DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel) {
            ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
        }
        
        #endregion
        //+ </Modified Procedures>

        //+ <Read Method>
        #region Read Method

        public static ICarbonObject Read(DCON.DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DatabaseCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if(cancel) {
                Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }
            
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        static void ReadCount(DCON.DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        static void ReadIsFixedSize(DCON.DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
        static void ReadIsReadOnly(DCON.DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        static void ReadIsSynchronized(DCON.DatabaseCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
        #endregion
        //+ </Read Method>

        //+ <PreProcess>
        #region Dynamic PreProcess

        //This function allows processing to be modified before the default dynamic read function is run.
        //To shortcut runtime processing set shouldProcess to false.
        static void PreProcessDynamicNodeList(ref DCON.DatabaseCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, List<DynamicCarbonObjectNode> carbonObject, ref bool shouldProcess) {
            foreach (DDDTO.Database item in originalObject) {
                switch (item.ModelType) {
                    case DDDTO.ModelType.Tabular:
                        if (item.CompatibilityLevel < 1200) {
                            BrowseDatabase(item, parent, excludedTypeNames, carbonObject);
                        } else {
                            BrowseModel(item, parent, excludedTypeNames, carbonObject);
                        }
                        break;
                    case DDDTO.ModelType.Multidimensional:
                    default:
                        BrowseDatabase(item, parent, excludedTypeNames, carbonObject);
                        break;
                }
            }
        }

        #endregion
        //+ </PreProcess>

        //+ <Dynamic Read Method>
        #region Dynamic Read Method

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DDDTO.DatabaseCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            bool continueExecution = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DatabaseCollection", parent.ObjectName));

            PreProcessDynamicNodeList(ref originalObject, parent, excludedTypeNames, nodes, ref continueExecution);
            if (!continueExecution) return nodes;
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        #endregion
        //+ </Dynamic Read Method>
    }
}
