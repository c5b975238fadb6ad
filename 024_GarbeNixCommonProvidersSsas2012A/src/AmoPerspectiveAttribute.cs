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
    /// Generated Amo Extractor for PerspectiveAttribute
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPerspectiveAttribute : AmoExtractBase
    {
        /// <summary>
        /// Method to pull in Amo Perspective Attribute and translate to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <param name="reporter">Currnet progress status of the execution</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <param name="itemIndex">Index number of the item currnetly executing on</param>
        /// <param name="itemsCount">Total Number of Items</param>
        /// <returns>
        /// returns an ICarbonObject
        /// </returns>
        public static ICarbonObject Read( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveAttribute", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAttribute(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadAttributeHierarchyVisible(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAttributeID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCubeAttribute(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDefaultMember(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentPerspective(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property annotations and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <param name="reporter">Currnet progress status of the execution</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadAnnotations( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property attribute and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadAttribute( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<DimensionAttribute>( () => originalObject.Attribute,"Attribute","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property attributeHierarchyVisible and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadAttributeHierarchyVisible( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(carbonObject, "AttributeHierarchyVisible", () => originalObject.AttributeHierarchyVisible, filterProvider);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property attributeID and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadAttributeID( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property cubeAttribute and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadCubeAttribute( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<CubeAttribute>( () => originalObject.CubeAttribute,"CubeAttribute","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property defaultMember and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadDefaultMember( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "DefaultMember", () => originalObject.DefaultMember, filterProvider);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property parentCube and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentCube( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Cube>( () => originalObject.ParentCube,"ParentCube","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property parentDatabase and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentDatabase( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Database>( () => originalObject.ParentDatabase,"ParentDatabase","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property parentPerspective and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentPerspective( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Perspective>( () => originalObject.ParentPerspective,"ParentPerspective","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property parentServer and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadParentServer( PerspectiveAttribute originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Server>( () => originalObject.ParentServer,"ParentServer","Direct",carbonObject, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's dynamic children
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains the children to be browsed</param>
        /// <param name="parent">DynamicCarbonObjectNode that new nodes will be added to</param>
        /// <param name="excludedTypeNames">Set of type names being excluded by the messaging users filters.  Methods generated
        /// if the defaults are changed by the user will check if the type name is in the set and exclude themselves within the parent</param>
        /// <returns>
        /// returns an IEnumeerable of type DynamicCarbonObjectNode
        /// </returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes( PerspectiveAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveAttribute", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        /// <summary>
        /// Method to pull in Amo perspectiveAttribute 's property annotations
        /// </summary>
        /// <param name="originalObject">PerspectiveAttribute that contains the children to be browsed</param>
        /// <param name="parent">DynamicCarbonObjectNode that new nodes will be added to</param>
        /// <param name="excludedTypeNames">Set of type names being excluded by the messaging users filters.  Methods generated
        /// if the defaults are changed by the user will check if the type name is in the set and exclude themselves within the parent</param>
        /// <param name="nodes">DynamicCarbonObjectNode added to the parent object ICarbonObject</param>
        /// <returns>
        /// none
        /// </returns>
        private static void BrowseAnnotations( PerspectiveAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<AnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }

}
