namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    // Account Reader Generated 6/29/2017 2:00:57 PM
    /// <summary>
    /// Extraction Class Reading Account Object Type
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAccount : AmoExtractBase
    {
        /// <summary>
        /// Reads the Processing carbon object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The carbon object.</param>
        /// <returns>The carbon object.</returns>
        public static ICarbonObject Read(Account originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Account", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAccountType(originalObject, carbonObject, filterProvider));

            Extract(() => ReadAggregationFunction(originalObject, carbonObject, filterProvider));

            Extract(() => ReadAliases(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAccountType(Account originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "AccountType", () => originalObject.AccountType, filterProvider);
        }

        private static void ReadAggregationFunction(Account originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.AggregationFunction>(carbonObject, "AggregationFunction", () => originalObject.AggregationFunction, filterProvider);
        }

        private static void ReadAliases(Account originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<System.Collections.Specialized.StringCollection>(carbonObject, "Aliases", () => originalObject.Aliases, (o, c, f, r, rr, ii, ic) => AmoStringCollection.Read(o, c, f, r, rr, ii, ic), filterProvider, reporter, referenceResolver);
        }

        private static void ReadAnnotations(Account originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.AnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, (o, c, f, r, rr, ii, ic) => AmoAnnotationCollection.Read(o, c, f, r, rr, ii, ic), filterProvider, reporter, referenceResolver);
        }

        private static void ReadParentServer(Account originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Reads the dynamic nodes.
        /// </summary>
        /// <param name="originalObject">The property holder.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">Excluded type names used to filter out types that should not be displayed.</param>
        /// <returns>Enumerable of dynamic child nodes</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Account originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Account", parent.ObjectName));

            Extract(() => BrowseAliases(originalObject, parent, excludedTypeNames, nodes));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseAliases(Account originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Aliases", () => originalObject.Aliases, excludedTypeNames, (o, p, e) => AmoStringCollection.ReadDynamicNodes(o, p, e));
        }

        private static void BrowseAnnotations(Account originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, (o, p, e) => AmoAnnotationCollection.ReadDynamicNodes(o, p, e));
        }

    }   // End Class
}       // End Namespace
