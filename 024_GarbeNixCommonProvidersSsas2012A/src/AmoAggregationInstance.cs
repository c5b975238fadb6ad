using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Handles transforming the AMO object <see cref="AggregationInstance"/> 
    /// into a <see cref="ICarbonObject"/>.
    /// </summary> 
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAggregationInstance
        : AmoExtractBase
    {

        /// <summary>
        /// A static method to allow subclasses of <see cref="AggregationInstance"/> to call the extract methods of AmoAggregationInstance
        /// without the overhead instantiating a new class
        /// </summary>
        /// <param name="originalObject">
        ///     The original object.
        /// </param>
        /// <param name="carbonObject">
        ///     The carbon object. 
        /// </param>
        /// <param name="filterProvider">
        ///     The filter Provider. 
        /// </param>
        /// <param name="reporter">
        ///     The reporter.
        /// </param>
        /// <param name="itemsCount">
        ///     The items Count.
        /// </param>
        public static ICarbonObject Read(
            AggregationInstance originalObject,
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
            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AggregationInstance",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                carbonObject.ObjectName));

            Extract(() => ReadAggregationType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDimensions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMeasures(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Reads the  <c>AggregationType</c> Property of <see cref="AggregationInstance"/> 
        /// </summary>
        private static void ReadAggregationType(
            AggregationInstance originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                    carbonObject,
                    "AggregationType",
                    () => originalObject.AggregationType,
                    filterProvider);
        }

        /// <summary>
        /// Reads  the  <c>Annotations</c> object from a <see cref="AggregationInstance"/> 
        /// </summary>
        /// <param name="originalObject">
        ///     The original object. 
        /// </param>
        /// <param name="carbonObject">
        ///     The Carbon Object.
        /// </param>
        /// <param name="filterProvider">
        ///     The filter Provider.
        /// </param>
        private static void ReadAnnotations(
            AggregationInstance originalObject,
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
        /// Reads the  <c>Description</c> Property of <see cref="AggregationInstance"/> 
        /// </summary>
        private static void ReadDescription(
            AggregationInstance originalObject,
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
        /// Reads  the  <c>Dimensions</c> object from a <see cref="AggregationInstance"/> 
        /// </summary>
        /// <param name="originalObject">
        ///     The original object. 
        /// </param>
        /// <param name="carbonObject">
        ///     The Carbon Object.
        /// </param>
        /// <param name="filterProvider">
        ///     The filter Provider.
        /// </param>
        private static void ReadDimensions(
            AggregationInstance originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {

            CreateObject(
                    carbonObject,
                    "Dimensions",
                    () => originalObject.Dimensions,
                    AmoAggregationInstanceDimensionCollection.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
        }

        /// <summary>
        /// Reads the  <c>ID</c> Property of <see cref="AggregationInstance"/> 
        /// </summary>
        private static void ReadID(
            AggregationInstance originalObject,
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
        /// Reads  the  <c>Measures</c> object from a <see cref="AggregationInstance"/> 
        /// </summary>
        /// <param name="originalObject">
        ///     The original object. 
        /// </param>
        /// <param name="carbonObject">
        ///     The Carbon Object.
        /// </param>
        /// <param name="filterProvider">
        ///     The filter Provider.
        /// </param>
        private static void ReadMeasures(
            AggregationInstance originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {

            CreateObject(
                    carbonObject,
                    "Measures",
                    () => originalObject.Measures,
                    AmoAggregationInstanceMeasureCollection.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
        }

        /// <summary>
        /// Reads the  <c>Name</c> Property of <see cref="AggregationInstance"/> 
        /// </summary>
        private static void ReadName(
            AggregationInstance originalObject,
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
        /// Reads the  <c>SiteID</c> Property of <see cref="AggregationInstance"/> 
        /// </summary>
        private static void ReadSiteID(
            AggregationInstance originalObject,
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
        /// Reads  the  <c>Source</c> object from a <see cref="AggregationInstance"/> 
        /// </summary>
        /// <param name="originalObject">
        ///     The original object. 
        /// </param>
        /// <param name="carbonObject">
        ///     The Carbon Object.
        /// </param>
        /// <param name="filterProvider">
        ///     The filter Provider.
        /// </param>
        private static void ReadSource(
            AggregationInstance originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {

            CreateObject(
                    carbonObject,
                    "Source",
                    () => originalObject.Source,
                    AmoTabularBinding.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            AggregationInstance originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            var shouldBrowse = true;
            // Guaranteed Result
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AggregationInstance",
                parent.ObjectName));
            if (!shouldBrowse)
            {
                return nodes;
            }

            Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDimensions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseMeasures(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseSource(AggregationInstance originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<TabularBinding>(
                parent,
                nodes,
                "Source",
                () => originalObject.Source,
                excludedTypeNames,
                AmoTabularBinding.ReadDynamicNodes);
        }

        private static void BrowseDimensions(AggregationInstance originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<AggregationInstanceDimensionCollection>(
                parent,
                nodes,
                "Dimensions",
                () => originalObject.Dimensions,
                excludedTypeNames,
                AmoAggregationInstanceDimensionCollection.ReadDynamicNodes);
        }

        private static void BrowseMeasures(AggregationInstance originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<AggregationInstanceMeasureCollection>(
                parent,
                nodes,
                "Measures",
                () => originalObject.Measures,
                excludedTypeNames,
                AmoAggregationInstanceMeasureCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(AggregationInstance originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<AnnotationCollection>(
                parent,
                nodes,
                "Annotations",
                () => originalObject.Annotations,
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }


    }

}
