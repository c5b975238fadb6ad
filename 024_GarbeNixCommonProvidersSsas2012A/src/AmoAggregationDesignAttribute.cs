#region #using Directives

using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

#endregion

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Class encapsulating the conversion of a given Analysis Services DDL based object instance
    /// of AggregationDesignAttribute into a genereic CarbonObject Instance.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationDesignAttribute : AmoExtractBase
    {
        /// <summary>
        /// Reads all defined properties, methods, events as well as child object references
        /// and then with the CarbonObject populates the graph of SSAS objects upon completion.
        /// </summary>
        /// <param name="originalObject">The source Analysis Services object to convert into a Carbon Object</param>
        /// <param name="carbonObject">The destination CarbonObject that represents a Analysis Services object</param>
        /// <param name="filterProvider">The user-defined mechanism in the provider to exclude specified item types from the resulting CarbonObject</param>
        /// <param name="reporter">The user-defined mechanism in the provider to communicate progress up the execution chain</param>
        /// <param name="referenceResolver">The user-defined mechanism in the provider to resolve referenced objects</param>
        /// <param name="itemIndex">The index value of this object relative to the collection this object is contained within.</param>
        /// <param name="itemsCount">The total number of items in the collection this object is contained within.</param>
        /// <returns>An ICarbonObject containing the extracted properties and child object references from the source database metadata.</returns>
        public static ICarbonObject Read(AggregationDesignAttribute originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // Only carbonObject is validated; originalObject is dereferenced lazily inside the
            // reader lambdas.
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            // A missing Parent produces an empty prefix in the log line instead of a null
            // dereference.
            Logger.Info(string.Format(
                CultureInfo.CurrentCulture, 
                "Began Processing Object {0}.{1} : AggregationDesignAttribute",
                (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName),
                carbonObject.ObjectName));

            // Each step is isolated in its own Extract call, and the order here is the order
            // properties and references are added.
            Extract( () => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract( () => ReadAttribute(originalObject, carbonObject, referenceResolver) );
            Extract( () => ReadAttributeID(originalObject, carbonObject, filterProvider) );
            // CubeAttribute is converted as a nested child object, while the dimension Attribute
            // above is only recorded as a reference.
            Extract( () => ReadCubeAttribute(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            // The estimate is stored as a long, matching the type read from EstimatedCount.
            Extract( () => ReadEstimatedCount(originalObject, carbonObject, filterProvider) );
            // Ancestors from the aggregation design up to the server are stored as deferred
            // references, which avoids copying shared parents under every attribute.
            Extract( () => ReadParentAggregationDesign(originalObject, carbonObject, referenceResolver) );
            Extract( () => ReadParentCube(originalObject, carbonObject, referenceResolver) );
            Extract( () => ReadParentDatabase(originalObject, carbonObject, referenceResolver) );
            Extract( () => ReadParentMeasureGroup(originalObject, carbonObject, referenceResolver) );
            Extract( () => ReadParentServer(originalObject, carbonObject, referenceResolver) );

            Logger.Info(
                string.Format(
                CultureInfo.CurrentCulture, 
                "Finished Processing Object {0}",
                carbonObject.ObjectName));

            // The same instance passed in is returned after population.
            return carbonObject;
        }

        #region Standard Property Loading

        // ReadAnnotations
        private static void ReadAnnotations
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            CreateObject<AnnotationCollection>
                (carbonObject
                , "Annotations"
                , () => originalObject.Annotations
                , AmoAnnotationCollection.Read // conversion function
                , filterProvider
                , reporter
                , referenceResolver);
        }

        // ReadAttribute
        private static void ReadAttribute
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            // The "Direct" kind is handed to the resolver unchanged for each reference recorded
            // here.
            CreateDeferredReference<DimensionAttribute>
                (() => originalObject.Attribute,
                "Attribute",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadAttributeID
        private static void ReadAttributeID
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider)
        {
            // The raw identifier is kept as a string property, so it survives even if the
            // Attribute reference does not resolve.
            CreateProperty<string>(carbonObject, "AttributeID", () => originalObject.AttributeID, filterProvider);
        }

        // ReadCubeAttribute
        private static void ReadCubeAttribute
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            CreateObject<CubeAttribute>
                (carbonObject
                , "CubeAttribute"
                , () => originalObject.CubeAttribute
                , AmoCubeAttribute.Read // conversion function
                , filterProvider
                , reporter
                , referenceResolver);
        }

        // ReadEstimatedCount
        private static void ReadEstimatedCount
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider)
        {
            // The value is read through a lambda, so the getter runs inside CreateProperty, where
            // the filter provider is applied.
            CreateProperty<long>(carbonObject, "EstimatedCount", () => originalObject.EstimatedCount, filterProvider);
        }

        // ReadParentAggregationDesign
        private static void ReadParentAggregationDesign
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<AggregationDesign>
                (() => originalObject.ParentAggregationDesign,
                "ParentAggregationDesign",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadParentCube
        private static void ReadParentCube
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Cube>
                (() => originalObject.ParentCube,
                "ParentCube",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadParentDatabase
        private static void ReadParentDatabase
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Database>
                (() => originalObject.ParentDatabase,
                "ParentDatabase",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadParentMeasureGroup
        private static void ReadParentMeasureGroup
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<MeasureGroup>
                (() => originalObject.ParentMeasureGroup,
                "ParentMeasureGroup",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadParentServer
        private static void ReadParentServer
            (AggregationDesignAttribute originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Server>
                (() => originalObject.ParentServer,
                "ParentServer",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        #endregion Standard Property Loading

        #region Standard Dynamic Property Loading

        /// <summary>
        /// Reads all properties and added child references to dynamically defined items.
        /// </summary>
        /// <param name="originalObject">The source analysis services object to read properties from.</param>
        /// <param name="parent">The dynamic Carbon node to add generated osbjects to.</param>
        /// <param name="excludedTypeNames">The set of item types to exclude. This allows the user-interface to dictate which object types shouldn't be sourced from the metadata.</param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationDesignAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            #region Standard Skipping Mechanism


            // The flag is fixed at true, so the early return below is never taken as written.
            bool enabled = true;


            #endregion Standard Skipping Mechanism

            // The list exists before the flag check so a disabled path returns an empty list
            // rather than null.
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : AggregationDesignAttribute",
                    parent.ObjectName));

            if (!enabled)
                return nodes;

            // Only CubeAttribute and Annotations are browsable; references such as Attribute and
            // the parent objects produce no dynamic nodes.
            Extract(() => BrowseCubeAttribute(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        #region Browse CubeAttribute

        // Browses CubeAttribute, firing its reader with the value of the ModelComponent property
        private static void BrowseCubeAttribute(AggregationDesignAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            // Recursion into the cube attribute continues through
            // AmoCubeAttribute.ReadDynamicNodes with the same exclusion set.
            AddDynamicNode<CubeAttribute>(
                parent,
                nodes,
                "CubeAttribute",
                () => originalObject.CubeAttribute, // reader
                excludedTypeNames,
                AmoCubeAttribute.ReadDynamicNodes);
        }

        #endregion // Browse CubeAttribute

        #region Browse Annotations

        // Browses Annotations, firing its reader with the value of the ModelComponent property
        private static void BrowseAnnotations(AggregationDesignAttribute originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            // Annotations come last among the browsed children, so their node is appended after
            // the CubeAttribute node.
            AddDynamicNode<AnnotationCollection>(
                parent,
                nodes,
                "Annotations",
                () => originalObject.Annotations, // reader
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }

        #endregion // Browse Annotations


        #endregion Standard Dynamic Property Loading
    }
}
