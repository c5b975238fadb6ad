namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    /// <summary>
    /// Extract for Microsoft.AnalysisServices.CubeHierarchy
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCubeHierarchy : AmoExtractBase
    {
        /// <summary>
        /// Reads object and metadata and populates carbon object
        /// </summary>
        /// <param name="originalObject">
        /// original object
        /// </param>
        /// <param name="carbonObject">
        /// carbon object
        /// </param>
        /// <param name="filterProvider">
        /// The filter Provider.
        /// </param>
        /// <param name="reporter">
        /// progress reporter
        /// </param>
        /// <param name="referenceResolver">
        /// reference resolver
        /// </param>
        /// <param name="itemIndex">
        /// number of items read at the time of this method call
        /// </param>
        /// <param name="itemsCount">
        /// total number of items expected to be read in the load process
        /// </param>
        /// <returns>
        /// populated carbon object
        /// </returns>
        /// <exception cref="System.ArgumentNullException">
        /// carbonObject must not be null
        /// </exception>
        public static ICarbonObject Read(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "CubeHierarchy"));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadEnabled(originalObject, carbonObject, filterProvider));

            Extract(() => ReadHierarchy(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadHierarchyID(originalObject, carbonObject, filterProvider));

            Extract(() => ReadOptimizedState(originalObject, carbonObject, filterProvider));

            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadVisible(originalObject, carbonObject, filterProvider));

            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {            
            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.CreateObject(
                carbonObject, 
                "Annotations", 
                () => originalObject.Annotations, 
                AmoAnnotationCollection.Read, 
                filterProvider, reporter, 
                referenceResolver);
        }

        private static void ReadEnabled(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "Enabled", 
                () => originalObject.Enabled, 
                filterProvider);
        }

        private static void ReadHierarchy(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.Hierarchy, 
                "Hierarchy", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadHierarchyID(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "HierarchyID", 
                () => originalObject.HierarchyID, 
                filterProvider);
        }

        private static void ReadOptimizedState(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "OptimizedState", 
                () => originalObject.OptimizedState, 
                filterProvider);
        }

        private static void ReadParentCube(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentCube, 
                "ParentCube", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadParentDatabase(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentDatabase, 
                "ParentDatabase", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadParentServer(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentServer, 
                "ParentServer", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadVisible(Microsoft.AnalysisServices.CubeHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "Visible", 
                () => originalObject.Visible, 
                filterProvider);
        }
        
        /// <summary>
        /// Reads object metadata to populate dynamic node property of carbon object
        /// </summary>
        /// <param name="originalObject">Original object instance</param>
        /// <param name="parent">Parent carbon node</param>
        /// <param name="excludedTypeNames">Excluded type names</param>
        /// <returns>Dynamic carbon nodes</returns>
        public static IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.CubeHierarchy originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames)
        {
            bool loadChildren = true;
            List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes = new List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : {1}", parent.ObjectName, "CubeHierarchy"));

            if (!loadChildren)
            {
                return nodes;
            }

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            
            return nodes;
        }

        private static void BrowseAnnotations(Microsoft.AnalysisServices.CubeHierarchy originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(
                parent, nodes, 
                "Annotations", 
                () => originalObject.Annotations, 
                excludedTypeNames, 
                AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
