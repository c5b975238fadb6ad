namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Linq;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using Microsoft.AnalysisServices;
    using System.Collections.Generic;
    using System.Globalization;
    
    /// <summary>
    /// Extract Manager for the PerspectiveMeasureGroupCollection type
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPerspectiveMeasureGroupCollection : AmoExtractBase
    {
        
        /// <summary>
        /// Main extract
        /// </summary>
        /// <param name="originalObject">The original object</param>
        /// <param name="carbonObject">The carbon object</param>
        /// <param name="filterProvider">The filter provider</param>
        /// <param name="reporter">The progress reporter</param>
        /// <param name="referenceResolver">The reference resolver</param>
        /// <param name="itemIndex">The item index</param>
        /// <param name="itemsCount">The items count</param>
        /// <returns></returns>
        public static ICarbonObject Read(PerspectiveMeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            #region CarbonObject Validation
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            #endregion
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveMeasureGroupCollection", (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            #region Read properties
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            #endregion

            #region Read Collections
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            #endregion
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }
        
        #region Properties
        /// <summary>
        /// Read the Count property
        /// </summary>
        /// <param name="originalObject">The original PerspectiveMeasureGroupCollection instance</param>
        /// <param name="carbonObject">The parent carbon object</param>
        /// <param name="filterProvider">The filter provider</param>
        private static void ReadCount(PerspectiveMeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<int>(
                    carbonObject: carbonObject, 
                    propertyKey: "Count", 
                    propertyGetter: () => originalObject.Count, 
                    filterProvider: filterProvider);
        }
        
        /// <summary>
        /// Read the IsFixedSize property
        /// </summary>
        /// <param name="originalObject">The original PerspectiveMeasureGroupCollection instance</param>
        /// <param name="carbonObject">The parent carbon object</param>
        /// <param name="filterProvider">The filter provider</param>
        private static void ReadIsFixedSize(PerspectiveMeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(
                    carbonObject: carbonObject, 
                    propertyKey: "IsFixedSize", 
                    propertyGetter: () => originalObject.IsFixedSize, 
                    filterProvider: filterProvider);
        }
        
        /// <summary>
        /// Read the IsReadOnly property
        /// </summary>
        /// <param name="originalObject">The original PerspectiveMeasureGroupCollection instance</param>
        /// <param name="carbonObject">The parent carbon object</param>
        /// <param name="filterProvider">The filter provider</param>
        private static void ReadIsReadOnly(PerspectiveMeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(
                    carbonObject: carbonObject, 
                    propertyKey: "IsReadOnly", 
                    propertyGetter: () => originalObject.IsReadOnly, 
                    filterProvider: filterProvider);
        }
        
        /// <summary>
        /// Read the IsSynchronized property
        /// </summary>
        /// <param name="originalObject">The original PerspectiveMeasureGroupCollection instance</param>
        /// <param name="carbonObject">The parent carbon object</param>
        /// <param name="filterProvider">The filter provider</param>
        private static void ReadIsSynchronized(PerspectiveMeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(
                    carbonObject: carbonObject, 
                    propertyKey: "IsSynchronized", 
                    propertyGetter: () => originalObject.IsSynchronized, 
                    filterProvider: filterProvider);
        }
        #endregion

        #region Collections
        /// <summary>
        /// Read the Item collection
        /// </summary>
        /// <param name="originalObject">The original PerspectiveMeasureGroupCollection instance</param>
        /// <param name="carbonObject">The parent carbon object</param>
        /// <param name="filterProvider">The filter provider</param>
        /// <param name="reporter">The progress reporter</param>
        /// <param name="referenceResolver">The reference resolver</param>
        private static void ReadItem(PerspectiveMeasureGroupCollection originalObject, ICarbonObject carbonObject,IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateCollection<PerspectiveMeasureGroup>(originalObject: (System.Collections.ICollection)originalObject, 
                parentCarbon: carbonObject,
                converter: new CarbonConverter<PerspectiveMeasureGroup>(AmoPerspectiveMeasureGroup.Read),
                nameProvider: item => item.MeasureGroupID, 
                filterProvider: filterProvider,
                reporter: reporter,
                referenceResolver: referenceResolver);
        }
        #endregion

        /// <summary>
        /// Fetches dynamic child nodes for this instance
        /// </summary>
        /// <param name="originalObject">The original instance</param>
        /// <param name="parent">The parent carbon object</param>
        /// <param name="excludedTypeNames">The type names to exclude</param>
        /// <returns></returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveMeasureGroupCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool DynamicObjectsEnabled = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveMeasureGroupCollection", parent.ObjectName));
            
            if (!DynamicObjectsEnabled) return nodes;

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
				
            return nodes;
		}
		
        /// <summary>
        /// Processes Nodes from the field item
        /// </summary>
        /// <param name="originalObject">The originalObject</param>
        /// <param name="parent">The parent node</param>
        /// <param name="excludedTypeNames">The type names of the excluded types</param>
        /// <param name="nodes">The nodes</param>
        private static void BrowseItem(PerspectiveMeasureGroupCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicCollectionNodes<PerspectiveMeasureGroup>((System.Collections.ICollection)originalObject, parent, nodes,
                nameProvider: item => item.MeasureGroupID,
                excludedTypeNames: excludedTypeNames, 
                childLoader: AmoPerspectiveMeasureGroup.ReadDynamicNodes);
        }
    }
}
