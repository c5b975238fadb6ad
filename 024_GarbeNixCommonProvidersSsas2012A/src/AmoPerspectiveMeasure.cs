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
    /// Handles transforming the AMO object <see cref="PerspectiveMeasure"/> 
    /// into a <see cref="ICarbonObject"/>.
    /// </summary> 
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPerspectiveMeasure
        : AmoExtractBase
    {

        /// <summary>
        /// A static method to allow subclasses of <see cref="PerspectiveMeasure"/> to call the extract methods of AmoPerspectiveMeasure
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
            PerspectiveMeasure originalObject,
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
            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveMeasure",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                carbonObject.ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadMeasure(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadMeasureID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentPerspective(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Reads  the  <c>Annotations</c> object from a <see cref="PerspectiveMeasure"/> 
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
            PerspectiveMeasure originalObject,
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
        /// Reads the ReferenceObject <see cref="Measure"/> from a <see cref="PerspectiveMeasure"/> 
        /// </summary>
        /// <param name="originalObject">
        /// The original object. 
        /// </param>
        /// <param name="carbonObject">
        /// The carbon object. 
        /// </param>
        /// <param name="referenceResolver">
        ///     The reference Resolver.
        /// </param>
        private static void ReadMeasure(
            PerspectiveMeasure originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver)
        {

            CreateDeferredReference(
                () => originalObject.Measure,
                "Measure",
                "Direct", 
                carbonObject,
                referenceResolver);
        }

        /// <summary>
        /// Reads the  <c>MeasureID</c> Property of <see cref="PerspectiveMeasure"/> 
        /// </summary>
        private static void ReadMeasureID(
            PerspectiveMeasure originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                    carbonObject,
                    "MeasureID",
                    () => originalObject.MeasureID,
                    filterProvider);
        }

        /// <summary>
        /// Reads the ReferenceObject <see cref="Cube"/> from a <see cref="PerspectiveMeasure"/> 
        /// </summary>
        /// <param name="originalObject">
        /// The original object. 
        /// </param>
        /// <param name="carbonObject">
        /// The carbon object. 
        /// </param>
        /// <param name="referenceResolver">
        ///     The reference Resolver.
        /// </param>
        private static void ReadParentCube(
            PerspectiveMeasure originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver)
        {

            CreateDeferredReference(
                () => originalObject.ParentCube,
                "ParentCube",
                "Direct", 
                carbonObject,
                referenceResolver);
        }

        /// <summary>
        /// Reads the ReferenceObject <see cref="Database"/> from a <see cref="PerspectiveMeasure"/> 
        /// </summary>
        /// <param name="originalObject">
        /// The original object. 
        /// </param>
        /// <param name="carbonObject">
        /// The carbon object. 
        /// </param>
        /// <param name="referenceResolver">
        ///     The reference Resolver.
        /// </param>
        private static void ReadParentDatabase(
            PerspectiveMeasure originalObject,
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
        /// Reads the ReferenceObject <see cref="Perspective"/> from a <see cref="PerspectiveMeasure"/> 
        /// </summary>
        /// <param name="originalObject">
        /// The original object. 
        /// </param>
        /// <param name="carbonObject">
        /// The carbon object. 
        /// </param>
        /// <param name="referenceResolver">
        ///     The reference Resolver.
        /// </param>
        private static void ReadParentPerspective(
            PerspectiveMeasure originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver)
        {

            CreateDeferredReference(
                () => originalObject.ParentPerspective,
                "ParentPerspective",
                "Direct", 
                carbonObject,
                referenceResolver);
        }

        /// <summary>
        /// Reads the ReferenceObject <see cref="Server"/> from a <see cref="PerspectiveMeasure"/> 
        /// </summary>
        /// <param name="originalObject">
        /// The original object. 
        /// </param>
        /// <param name="carbonObject">
        /// The carbon object. 
        /// </param>
        /// <param name="referenceResolver">
        ///     The reference Resolver.
        /// </param>
        private static void ReadParentServer(
            PerspectiveMeasure originalObject,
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

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            PerspectiveMeasure originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            var shouldBrowse = true;
            // Guaranteed Result
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveMeasure",
                parent.ObjectName));
            if (!shouldBrowse)
            {
                return nodes;
            }

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info( string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAnnotations(PerspectiveMeasure originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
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
