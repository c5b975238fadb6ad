namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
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
    public class AmoMiningModelColumn : AmoExtractBase {
        
        public static ICarbonObject Read(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }
             Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MiningModelColumn", (carbonObject.Parent == null ? (String.Empty) : ((ICarbonObjectNameTree)(carbonObject.Parent)).ObjectName), ((ICarbonObjectNameTree)(carbonObject)).ObjectName)); 
            
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            
            Extract(() => ReadColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadFilter(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadModelingFlags(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            
            Extract(() => ReadParentMiningModel(originalObject, carbonObject, referenceResolver));
            
            Extract(() => ReadParentMiningStructure(originalObject, carbonObject, referenceResolver));
            
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));

            Extract(() => ReadSourceColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadSourceColumnID(originalObject, carbonObject, filterProvider));
            
            Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadUsage(originalObject, carbonObject, filterProvider));
            
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)(carbonObject)).ObjectName));
            
            return carbonObject;
        }
        
        private static void ReadAnnotations(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            
            CreateObject(carbonObject, "Annotations", () => ((ModelComponent)(originalObject)).Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadColumns(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            
            CreateObject(carbonObject, "Columns", () => originalObject.Columns, AmoMiningModelColumnCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadDescription(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "Description", () => ((NamedComponent)(originalObject)).Description, filterProvider);
        }
        
        private static void ReadFilter(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "Filter", () => originalObject.Filter, filterProvider);
        }
        
        private static void ReadID(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "ID", () => ((NamedComponent)(originalObject)).ID, filterProvider);
        }
        
        private static void ReadModelingFlags(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            
            CreateObject(carbonObject, "ModelingFlags", () => originalObject.ModelingFlags, AmoStringCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadName(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "Name", () => ((NamedComponent)(originalObject)).Name, filterProvider);
        }
        
        private static void ReadParentDatabase(MiningModelColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) {
            
            CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadParentMiningModel(MiningModelColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) {
            
            CreateDeferredReference(() => originalObject.ParentMiningModel, "ParentMiningModel", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadParentMiningStructure(MiningModelColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) {
            
            CreateDeferredReference(() => originalObject.ParentMiningStructure, "ParentMiningStructure", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadParentServer(MiningModelColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) {
            
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadSiteID(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "SiteID", () => ((NamedComponent)(originalObject)).SiteID, filterProvider);
        }
        
        private static void ReadSourceColumn(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            
            CreateObject(carbonObject, "SourceColumn", () => originalObject.SourceColumn, AmoMiningStructureColumn.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadSourceColumnID(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "SourceColumnID", () => originalObject.SourceColumnID, filterProvider);
        }
        
        private static void ReadTranslations(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            
            CreateObject(carbonObject, "Translations", () => originalObject.Translations, AmoTranslationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadUsage(MiningModelColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            
            CreateProperty(carbonObject, "Usage", () => originalObject.Usage, filterProvider);
        }
        
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(MiningModelColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            var isIncluded = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MiningModelColumn", parent.ObjectName));
            if (!isIncluded) {
                return nodes;
            }
            
            Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseColumns(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseModelingFlags(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseSourceColumn(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowseTranslations(MiningModelColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode(parent, nodes, "Translations", () => originalObject.Translations, excludedTypeNames, AmoTranslationCollection.ReadDynamicNodes);
        }

        private static void BrowseColumns(MiningModelColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode(parent, nodes, "Columns", () => originalObject.Columns, excludedTypeNames, AmoMiningModelColumnCollection.ReadDynamicNodes);
        }

        private static void BrowseModelingFlags(MiningModelColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode(parent, nodes, "ModelingFlags", () => originalObject.ModelingFlags, excludedTypeNames, AmoStringCollection.ReadDynamicNodes);
        }

        private static void BrowseSourceColumn(MiningModelColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode(parent, nodes, "SourceColumn", () => originalObject.SourceColumn, excludedTypeNames, AmoMiningStructureColumn.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(MiningModelColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode(parent, nodes, "Annotations", () => ((ModelComponent)(originalObject)).Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }

    }
}
