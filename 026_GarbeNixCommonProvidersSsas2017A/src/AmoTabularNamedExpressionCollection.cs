namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    using CarbonFramework;
    using CarbonFramework.Providers;
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Globalization;
    using global::System.Linq;
    using Microsoft.AnalysisServices.Tabular;
    using NamedExpression = Microsoft.AnalysisServices.Tabular.NamedExpression;
    using NamedExpressionCollection = Microsoft.AnalysisServices.Tabular.NamedExpressionCollection;

    using global::System.CodeDom.Compiler;
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularNamedExpressionCollection : AmoExtractBase
    {
        #region Methods

        public static ICarbonObject Read(
                NamedExpressionCollection originalObject,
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
                    "Began Processing Object {0}.{1} : " + "TabularNamedExpressionCollection",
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
                NamedExpressionCollection originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            CreateProperty<int>(
                    carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsReadOnly(
                NamedExpressionCollection originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider)
        {
            CreateProperty<bool>(
                    carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadItem(
                NamedExpressionCollection originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                IProgressReporter reporter,
                IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;
            CreateCollection(
                    originalObject,
                    carbonObject,
                    new CarbonConverter<NamedExpression>(AmoTabularNamedExpression.Read),
                    (item) => CreateLabel("Item", ref ItemIndex),
                    filterProvider,
                    reporter,
                    referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
                NamedExpressionCollection originalObject,
                DynamicCarbonObjectNode parent,
                ISet<string> excludedTypeNames)
        {
            bool fastMode = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : " +
                    "TabularNamedExpressionCollection",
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

        private static void BrowseItem(NamedExpressionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            int ItemIndex = 0;
            AddDynamicCollectionNodes(
                    originalObject,
                    parent,
                    nodes,
                    (item) => CreateLabel("Item", ref ItemIndex),
                    excludedTypeNames,
                    AmoTabularNamedExpression.ReadDynamicNodes);
        }

        #endregion Methods
    }
}
