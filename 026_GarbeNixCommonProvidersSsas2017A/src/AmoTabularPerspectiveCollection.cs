namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    using CarbonFramework;
    using CarbonFramework.Providers;
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Globalization;
    using global::System.Linq;
    using Microsoft.AnalysisServices.Tabular;
    using NamedMetadataObject = Microsoft.AnalysisServices.Tabular.NamedMetadataObject;
    using Perspective = Microsoft.AnalysisServices.Tabular.Perspective;
    using PerspectiveCollection = Microsoft.AnalysisServices.Tabular.PerspectiveCollection;

    using global::System.CodeDom.Compiler;
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularPerspectiveCollection : AmoExtractBase
    {
        #region Methods

        public static ICarbonObject Read(
                PerspectiveCollection originalObject,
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

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : " + "TabularPerspectiveCollection",
                    carbonObject.Parent == null
                        ? string.Empty
                        : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));

            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));

            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished Processing Object {0}",
                    carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(
                PerspectiveCollection originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            CreateProperty<int>(
                    carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsReadOnly(
                PerspectiveCollection originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            CreateProperty<bool>(
                    carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadItem(
                PerspectiveCollection originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            CreateCollection(
                    originalObject,
                    carbonObject,
                    new CarbonConverter<Perspective>(AmoTabularPerspective.Read),
                    (item) => item.Name,
                    filterProvider,
                    reporter,
                    referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
                PerspectiveCollection originalObject,
                DynamicCarbonObjectNode parent,
                ISet<string> excludedTypeNames)
        {
            bool fastMode = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : " +
                    "TabularPerspectiveCollection",
                    parent.ObjectName));

            if (!fastMode)
            {
                return nodes;
            }

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished loading from dynamic object {0}",
                    parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(PerspectiveCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes(
                    originalObject,
                    parent,
                    nodes,
                    (item) => item.Name,
                    excludedTypeNames,
                    AmoTabularPerspective.ReadDynamicNodes);
        }

        #endregion Methods
    }
}
