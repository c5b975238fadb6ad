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
    /// of AggregationDimension into a genereic CarbonObject Instance.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationDimension : AmoExtractBase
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
        public static ICarbonObject Read(AggregationDimension originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // Only the destination is checked here; a null originalObject is not rejected up front
            // and reaches each reader through its lambda.
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            // The parent name is optional, so a root object logs with an empty prefix before the
            // dot instead of throwing on a null Parent.
            Logger.Info(string.Format(
                CultureInfo.CurrentCulture, 
                "Began Processing Object {0}.{1} : AggregationDimension",
                (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName),
                carbonObject.ObjectName));

            // Each reader runs inside its own Extract call, so the order of these lines sets the
            // order in which children and references are added to carbonObject.
            Extract( () => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract( () => ReadAttributes(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            // Parent and peer objects are recorded as deferred references through the resolver
            // rather than converted in place, which keeps the shared ancestors from being copied
            // again under every aggregation dimension.
            Extract( () => ReadCubeDimension(originalObject, carbonObject, referenceResolver) );
            Extract( () => ReadCubeDimensionID(originalObject, carbonObject, filterProvider) );
            Extract( () => ReadDimension(originalObject, carbonObject, referenceResolver) );
            // MeasureGroupDimension is converted as a full child object here, unlike CubeDimension
            // and Dimension, which are only referenced.
            Extract( () => ReadMeasureGroupDimension(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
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

            // The same instance passed in is returned after population, so callers may ignore the
            // return value or chain on it.
            return carbonObject;
        }

        #region Standard Property Loading

        // ReadAnnotations
        private static void ReadAnnotations
            (AggregationDimension originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            // The collection is read through a lambda, so the Annotations getter is evaluated
            // inside CreateObject rather than at the call site.
            CreateObject<AnnotationCollection>
                (carbonObject
                , "Annotations"
                , () => originalObject.Annotations
                , AmoAnnotationCollection.Read // conversion function
                , filterProvider
                , reporter
                , referenceResolver);
        }

        // ReadAttributes
        private static void ReadAttributes
            (AggregationDimension originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            // Child aggregation attributes are handed to AmoAggregationAttributeCollection.Read,
            // which converts each member of the collection.
            CreateObject<AggregationAttributeCollection>
                (carbonObject
                , "Attributes"
                , () => originalObject.Attributes
                , AmoAggregationAttributeCollection.Read // conversion function
                , filterProvider
                , reporter
                , referenceResolver);
        }

        // ReadCubeDimension
        private static void ReadCubeDimension
            (AggregationDimension originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            // The "Direct" kind is passed to the resolver unchanged for every reference this class
            // records.
            CreateDeferredReference<CubeDimension>
                (() => originalObject.CubeDimension,
                "CubeDimension",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadCubeDimensionID
        private static void ReadCubeDimensionID
            (AggregationDimension originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider)
        {
            // The identifier is stored as a plain string property alongside the CubeDimension
            // reference, so it is kept even when the reference cannot be resolved.
            CreateProperty<string>(carbonObject, "CubeDimensionID", () => originalObject.CubeDimensionID, filterProvider);
        }

        // ReadDimension
        private static void ReadDimension
            (AggregationDimension originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            // The database-level Dimension is recorded as a reference, not a child, so it is owned
            // elsewhere in the tree.
            CreateDeferredReference<Dimension>
                (() => originalObject.Dimension,
                "Dimension",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadMeasureGroupDimension
        private static void ReadMeasureGroupDimension
            (AggregationDimension originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            // The conversion function supplied here decides how the nested measure-group dimension
            // is expanded.
            CreateObject<MeasureGroupDimension>
                (carbonObject
                , "MeasureGroupDimension"
                , () => originalObject.MeasureGroupDimension
                , AmoMeasureGroupDimension.Read // conversion function
                , filterProvider
                , reporter
                , referenceResolver);
        }

        // ReadParentAggregationDesign
        private static void ReadParentAggregationDesign
            (AggregationDimension originalObject
            , ICarbonObject carbonObject
            , IReferenceResolver referenceResolver)
        {
            // Each ancestor from the aggregation design up to the server gets its own named
            // reference; these names are the keys later lookups use.
            CreateDeferredReference<AggregationDesign>
                (() => originalObject.ParentAggregationDesign,
                "ParentAggregationDesign",
                "Direct",
                carbonObject,
                referenceResolver);
        }

        // ReadParentCube
        private static void ReadParentCube
            (AggregationDimension originalObject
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
            (AggregationDimension originalObject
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
            (AggregationDimension originalObject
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
            (AggregationDimension originalObject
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
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AggregationDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            #region Standard Skipping Mechanism


            // The flag is fixed at true, so the early return below is never taken as written.
            bool enabled = true;


            #endregion Standard Skipping Mechanism

            // The list is created before the flag check so that a disabled path still returns an
            // empty list rather than null.
            var nodes = new List<DynamicCarbonObjectNode>();
            // Logging reads parent.ObjectName, so a null parent fails here before any browsing
            // starts.
            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : AggregationDimension",
                    parent.ObjectName));

            if (!enabled)
                return nodes;

            // The browse order differs from the Read order: attributes, then the measure-group
            // dimension, then annotations; nodes are appended in this order.
            Extract(() => BrowseAttributes(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseMeasureGroupDimension(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            // The returned list holds only nodes that the browse helpers added; excluded types
            // contribute nothing.
            return nodes;
        }

        #region Browse Attributes

        // Browses Attributes, firing its reader with the value of the ModelComponent property
        private static void BrowseAttributes(AggregationDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {

            // The getter is passed as a lambda so the collection is read only when AddDynamicNode
            // evaluates it, and the excluded type names are passed on for it to apply.
            AddDynamicNode<AggregationAttributeCollection>(
                parent,
                nodes,
                "Attributes",
                () => originalObject.Attributes, // reader
                excludedTypeNames,
                AmoAggregationAttributeCollection.ReadDynamicNodes);
        }

        #endregion // Browse Attributes

        #region Browse MeasureGroupDimension

        // Browses MeasureGroupDimension, firing its reader with the value of the ModelComponent property
        private static void BrowseMeasureGroupDimension(AggregationDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            // Browsing a child node continues through AmoMeasureGroupDimension.ReadDynamicNodes,
            // so exclusions propagate down the tree.
            AddDynamicNode<MeasureGroupDimension>(
                parent,
                nodes,
                "MeasureGroupDimension",
                () => originalObject.MeasureGroupDimension, // reader
                excludedTypeNames,
                AmoMeasureGroupDimension.ReadDynamicNodes);
        }

        #endregion // Browse MeasureGroupDimension

        #region Browse Annotations

        // Browses Annotations, firing its reader with the value of the ModelComponent property
        private static void BrowseAnnotations(AggregationDimension originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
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
