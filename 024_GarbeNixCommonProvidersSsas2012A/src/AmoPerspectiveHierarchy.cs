using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Sql;
using AmoProvider = GarbeNix.Common.Providers.Ssas2012;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Generated Amo Extractor for PerspectiveHierarchy
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPerspectiveHierarchy : AmoExtractBase
    {
        /// <summary>
        /// Method to pull in Amo Perspective Hierarchy and translate to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <param name="reporter">Currnet progress status of the execution</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <param name="itemIndex">Index number of the item currnetly executing on</param>
        /// <param name="itemsCount">Total Number of Items</param>
        /// <returns>
        /// returns an ICarbonObject
        /// </returns>
        public static ICarbonObject Read( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveHierarchy", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCubeHierarchy(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadHierarchy(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadHierarchyID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentPerspective(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property annotations and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <param name="reporter">Currnet progress status of the execution</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadAnnotations( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property cubeHierarchy and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <param name="reporter">Currnet progress status of the execution</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadCubeHierarchy( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<CubeHierarchy>(carbonObject, "CubeHierarchy", () => originalObject.CubeHierarchy, AmoCubeHierarchy.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property hierarchy and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadHierarchy( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Hierarchy>( () => originalObject.Hierarchy,"Hierarchy","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property hierarchyID and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadHierarchyID( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "HierarchyID", () => originalObject.HierarchyID, filterProvider);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property parentCube and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentCube( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Cube>( () => originalObject.ParentCube,"ParentCube","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property parentDatabase and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentDatabase( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Database>( () => originalObject.ParentDatabase,"ParentDatabase","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property parentPerspective and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentPerspective( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Perspective>( () => originalObject.ParentPerspective,"ParentPerspective","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property parentServer and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentServer( PerspectiveHierarchy originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Server>( () => originalObject.ParentServer,"ParentServer","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's dynamic children
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains the children to be browsed</param>
        /// <param name="parent">DynamicCarbonObjectNode that new nodes will be added to</param>
        /// <param name="excludedTypeNames">Set of type names being excluded by the messaging users filters.  Methods generated
        /// if the defaults are changed by the user will check if the type name is in the set and exclude themselves within the parent</param>
        /// <returns>
        /// returns an IEnumeerable of type DynamicCarbonObjectNode
        /// </returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes( PerspectiveHierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveHierarchy", parent.ObjectName));

            Extract(() => BrowseCubeHierarchy(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property cubeHierarchy
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains the children to be browsed</param>
        /// <param name="parent">DynamicCarbonObjectNode that new nodes will be added to</param>
        /// <param name="excludedTypeNames">Set of type names being excluded by the messaging users filters.  Methods generated
        /// if the defaults are changed by the user will check if the type name is in the set and exclude themselves within the parent</param>
        /// <param name="nodes">DynamicCarbonObjectNode added to the parent object ICarbonObject</param>
        /// <returns>
        /// none
        /// </returns>
        private static void BrowseCubeHierarchy( PerspectiveHierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<CubeHierarchy>(parent, nodes, "CubeHierarchy", () => originalObject.CubeHierarchy, excludedTypeNames, AmoCubeHierarchy.ReadDynamicNodes);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveHierarchy 's property annotations
        /// </summary>
        /// <param name="originalObject">PerspectiveHierarchy that contains the children to be browsed</param>
        /// <param name="parent">DynamicCarbonObjectNode that new nodes will be added to</param>
        /// <param name="excludedTypeNames">Set of type names being excluded by the messaging users filters.  Methods generated
        /// if the defaults are changed by the user will check if the type name is in the set and exclude themselves within the parent</param>
        /// <param name="nodes">DynamicCarbonObjectNode added to the parent object ICarbonObject</param>
        /// <returns>
        /// none
        /// </returns>
        private static void BrowseAnnotations( PerspectiveHierarchy originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }

}
