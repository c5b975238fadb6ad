namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// ExtractReader for PerspectiveCalculation.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPerspectiveCalculation : AmoExtractBase
    {
        /// <summary>
        /// Reads the specified original object into the specified carbon object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The carbon object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">The current number of processed items of this type.</param>
        /// <param name="itemsCount">The total component of items of this type.</param>
        /// <returns>The now fully extracted CarbonFramework object.</returns>
        public static ICarbonObject Read(PerspectiveCalculation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PerspectiveCalculation", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentCube(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(PerspectiveCalculation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadName(PerspectiveCalculation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadParentCube(PerspectiveCalculation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentCube, "ParentCube", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentDatabase(PerspectiveCalculation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentDatabase, "ParentDatabase", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadParentServer(PerspectiveCalculation originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadType(PerspectiveCalculation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

        /// <summary>
        /// Reads the dynamic nodes.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="excludedTypeNames">The excluded type names.</param>
        /// <returns>
        /// The dynamic nodes
        /// </returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveCalculation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var excludeBrowsing = false;
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PerspectiveCalculation", parent.ObjectName));

            if (excludeBrowsing)
            {
                return nodes;
            }

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAnnotations(PerspectiveCalculation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
