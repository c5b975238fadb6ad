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
    /// Extract for Microsoft.AnalysisServices.CubeDimensionPermission
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCubeDimensionPermission : AmoExtractBase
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
        public static ICarbonObject Read(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "CubeDimensionPermission"));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadAttributePermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadCubeDimension(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadCubeDimensionID(originalObject, carbonObject, filterProvider));

            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));

            Extract(() => ReadDimension(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

            Extract(() => ReadRead(originalObject, carbonObject, filterProvider));

            Extract(() => ReadWrite(originalObject, carbonObject, filterProvider));

            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {            
            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.CreateObject(
                carbonObject, 
                "Annotations", 
                () => originalObject.Annotations, 
                AmoAnnotationCollection.Read, 
                filterProvider, reporter, 
                referenceResolver);
        }

        private static void ReadAttributePermissions(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {            
            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.CreateObject(
                carbonObject, 
                "AttributePermissions", 
                () => originalObject.AttributePermissions, 
                AmoAttributePermissionCollection.Read, 
                filterProvider, reporter, 
                referenceResolver);
        }

        private static void ReadCubeDimension(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.CubeDimension, 
                "CubeDimension", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadCubeDimensionID(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "CubeDimensionID", 
                () => originalObject.CubeDimensionID, 
                filterProvider);
        }

        private static void ReadDescription(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "Description", 
                () => originalObject.Description, 
                filterProvider);
        }

        private static void ReadDimension(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.Dimension, 
                "Dimension", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadParentCube(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentCube, 
                "ParentCube", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadParentDatabase(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentDatabase, 
                "ParentDatabase", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadParentServer(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {            
            ProviderExtractBase.CreateDeferredReference(
                () => originalObject.ParentServer, 
                "ParentServer", 
                "Direct", 
                carbonObject, 
                referenceResolver);
        }

        private static void ReadRead(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "Read", 
                () => originalObject.Read, 
                filterProvider);
        }

        private static void ReadWrite(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {            
            ProviderExtractBase.CreateProperty(
                carbonObject, 
                "Write", 
                () => originalObject.Write, 
                filterProvider);
        }
        
        /// <summary>
        /// Reads object metadata to populate dynamic node property of carbon object
        /// </summary>
        /// <param name="originalObject">Original object instance</param>
        /// <param name="parent">Parent carbon node</param>
        /// <param name="excludedTypeNames">Excluded type names</param>
        /// <returns>Dynamic carbon nodes</returns>
        public static IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames)
        {
            bool loadChildren = true;
            List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes = new List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : {1}", parent.ObjectName, "CubeDimensionPermission"));

            if (!loadChildren)
            {
                return nodes;
            }

            Extract(() => BrowseAttributePermissions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            
            return nodes;
        }

        private static void BrowseAttributePermissions(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(
                parent, nodes, 
                "AttributePermissions", 
                () => originalObject.AttributePermissions, 
                excludedTypeNames, 
                AmoAttributePermissionCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(Microsoft.AnalysisServices.CubeDimensionPermission originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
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
