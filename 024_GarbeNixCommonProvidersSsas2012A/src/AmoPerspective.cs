namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    
    using Microsoft.AnalysisServices;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary> Reader for object Perspective </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPerspective : AmoExtractBase
    {
        /// <summary> Reads the specified original object </summary>
        public static ICarbonObject Read(
            global::Microsoft.AnalysisServices.Perspective originalObject, 
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver, 
            int itemIndex, 
            int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(
                CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : Perspective",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                carbonObject.ObjectName));            
            
            Extract(() => ReadActions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCalculations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDefaultMeasure(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDimensions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadKpis(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMeasureGroups(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            
            Logger.Info(string.Format(
                CultureInfo.CurrentCulture,
                "Finished Processing Object {0}",
                carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary> 
        /// ReadActions 
        /// The list of user defined actions in the collection. 
        /// </summary>
        private static void ReadActions(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver) 
        {
            CreateObject(
                carbonObject,
                "Actions", 
                () => originalObject.Actions, 
                AmoPerspectiveActionCollection.Read,
                filterProvider,
                reporter, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadAnnotations 
        /// Annotations for the object 
        /// </summary>
        private static void ReadAnnotations(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver) 
        {
            CreateObject(
                carbonObject,
                "Annotations", 
                () => originalObject.Annotations, 
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadCalculations 
        /// The list of perspective calculations in the collection. 
        /// </summary>
        private static void ReadCalculations(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver) 
        {
            CreateObject(
                carbonObject,
                "Calculations", 
                () => originalObject.Calculations, 
                AmoPerspectiveCalculationCollection.Read,
                filterProvider,
                reporter, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadCreatedTimestamp 
        /// Date and time at which the object was created. 
        /// </summary>
        private static void ReadCreatedTimestamp(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "CreatedTimestamp", 
                () => originalObject.CreatedTimestamp, 
                filterProvider);
        }

        /// <summary> 
        /// ReadDefaultMeasure 
        /// Get or set the perspective's default measure 
        /// </summary>
        private static void ReadDefaultMeasure(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "DefaultMeasure", 
                () => originalObject.DefaultMeasure, 
                filterProvider);
        }

        /// <summary> 
        /// ReadDescription 
        /// The description of the object. 
        /// </summary>
        private static void ReadDescription(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "Description", 
                () => originalObject.Description, 
                filterProvider);
        }

        /// <summary> 
        /// ReadDimensions 
        /// The list of perspective dimensions in the collection. 
        /// </summary>
        private static void ReadDimensions(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver) 
        {
            CreateObject(
                carbonObject,
                "Dimensions", 
                () => originalObject.Dimensions, 
                AmoPerspectiveDimensionCollection.Read,
                filterProvider,
                reporter, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadID 
        /// The ID is the unique alphanumeric identifier for the object on the parent object list. 
        /// </summary>
        private static void ReadID(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "ID", 
                () => originalObject.ID, 
                filterProvider);
        }

        /// <summary> 
        /// ReadIsLoaded 
        /// Returns true if the structural properties of the object have been loaded.  
        /// </summary>
        private static void ReadIsLoaded(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "IsLoaded", 
                () => originalObject.IsLoaded, 
                filterProvider);
        }

        /// <summary> 
        /// ReadKpis 
        /// The list of perspective KPIs in the collection. 
        /// </summary>
        private static void ReadKpis(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver) 
        {
            CreateObject(
                carbonObject,
                "Kpis", 
                () => originalObject.Kpis, 
                AmoPerspectiveKpiCollection.Read,
                filterProvider,
                reporter, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadLastSchemaUpdate 
        /// Time of the last metadata update to the object.  
        /// </summary>
        private static void ReadLastSchemaUpdate(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "LastSchemaUpdate", 
                () => originalObject.LastSchemaUpdate, 
                filterProvider);
        }

        /// <summary> 
        /// ReadMeasureGroups 
        /// The list of perspective measure groups in the collection. 
        /// </summary>
        private static void ReadMeasureGroups(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver) 
        {
            CreateObject(
                carbonObject,
                "MeasureGroups", 
                () => originalObject.MeasureGroups, 
                AmoPerspectiveMeasureGroupCollection.Read,
                filterProvider,
                reporter, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadName 
        /// The friendly name of the perspective 
        /// </summary>
        private static void ReadName(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "Name", 
                () => originalObject.Name, 
                filterProvider);
        }

        /// <summary> 
        /// ReadParentDatabase 
        /// The database in which the object resides. 
        /// </summary>
        private static void ReadParentDatabase(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver) 
        {
            CreateDeferredReference(
                () => originalObject.ParentDatabase, 
                "ParentDatabase", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadParentServer 
        /// Gets the toplevel server in the current containment hierarchy.
        /// </summary>
        private static void ReadParentServer(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver) 
        {
            CreateDeferredReference(
                () => originalObject.ParentServer, 
                "ParentServer", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        /// <summary> 
        /// ReadSiteID 
        /// The Site ID indicates the server site in which the object is located; 
        /// specifically, it is a number indicating the ordinal position of the site's connection string in the server's array of connection
        /// strings. 
        /// </summary>
        private static void ReadSiteID(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider) 
        {
            CreateProperty(
                carbonObject,
                "SiteID", 
                () => originalObject.SiteID, 
                filterProvider);
        }

        /// <summary> 
        /// ReadTranslations 
        /// The list of perspective translations in the collection. 
        /// </summary>
        private static void ReadTranslations(
            global::Microsoft.AnalysisServices.Perspective originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver) 
        {
            CreateObject(
                carbonObject,
                "Translations", 
                () => originalObject.Translations, 
                AmoTranslationCollection.Read,
                filterProvider,
                reporter, 
                referenceResolver);
        }

        #region Dynamic Property Browsing

        /// <summary> Reads the dynamic nodes on the specified object </summary>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {            
            const bool read = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            
            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : Perspective",
                    parent.ObjectName));
                
            if (!read)
            {
                return nodes;
            }
                        
            Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDimensions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseMeasureGroups(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseCalculations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseKpis(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseActions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        /// <summary> 
        /// BrowseTranslations 
        /// The list of perspective translations in the collection. 
        /// </summary>
        private static void BrowseTranslations(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes) 
        {
            AddDynamicNode(
                parent,
                nodes, 
                "Translations", 
                () => originalObject.Translations, 
                excludedTypeNames,
                AmoTranslationCollection.ReadDynamicNodes);
        }

        /// <summary> 
        /// BrowseDimensions 
        /// The list of perspective dimensions in the collection. 
        /// </summary>
        private static void BrowseDimensions(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes) 
        {
            AddDynamicNode(
                parent,
                nodes, 
                "Dimensions", 
                () => originalObject.Dimensions, 
                excludedTypeNames,
                AmoPerspectiveDimensionCollection.ReadDynamicNodes);
        }

        /// <summary> 
        /// BrowseMeasureGroups 
        /// The list of perspective measure groups in the collection. 
        /// </summary>
        private static void BrowseMeasureGroups(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes) 
        {
            AddDynamicNode(
                parent,
                nodes, 
                "MeasureGroups", 
                () => originalObject.MeasureGroups, 
                excludedTypeNames,
                AmoPerspectiveMeasureGroupCollection.ReadDynamicNodes);
        }

        /// <summary> 
        /// BrowseCalculations 
        /// The list of perspective calculations in the collection. 
        /// </summary>
        private static void BrowseCalculations(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes) 
        {
            AddDynamicNode(
                parent,
                nodes, 
                "Calculations", 
                () => originalObject.Calculations, 
                excludedTypeNames,
                AmoPerspectiveCalculationCollection.ReadDynamicNodes);
        }

        /// <summary> 
        /// BrowseKpis 
        /// The list of perspective KPIs in the collection. 
        /// </summary>
        private static void BrowseKpis(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes) 
        {
            AddDynamicNode(
                parent,
                nodes, 
                "Kpis", 
                () => originalObject.Kpis, 
                excludedTypeNames,
                AmoPerspectiveKpiCollection.ReadDynamicNodes);
        }

        /// <summary> 
        /// BrowseActions 
        /// The list of user defined actions in the collection. 
        /// </summary>
        private static void BrowseActions(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes) 
        {
            AddDynamicNode(
                parent,
                nodes, 
                "Actions", 
                () => originalObject.Actions, 
                excludedTypeNames,
                AmoPerspectiveActionCollection.ReadDynamicNodes);
        }

        /// <summary> 
        /// BrowseAnnotations 
        /// Annotations for the object 
        /// </summary>
        private static void BrowseAnnotations(
            Microsoft.AnalysisServices.Perspective originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes) 
        {
            AddDynamicNode(
                parent,
                nodes, 
                "Annotations", 
                () => originalObject.Annotations, 
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }
        #endregion
    }
}
