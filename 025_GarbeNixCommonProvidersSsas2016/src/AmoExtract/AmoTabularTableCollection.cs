namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using Microsoft.AnalysisServices.Tabular;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    ///<summary>
    /// This class represents the extraction logic for the TableCollection object in the Tabular extraction process. The properties and relationships selected have been given alias assignments that populat the Carbon objects properties and relationships.
    ///</summary>
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularTableCollection : AmoExtractBase
    {
        #region Methods

        #region Public

        ///<summary>
        /// This method performs Extraction for a Tabult TableCollection object.
        ///</summary>
        /// <param name="originalObject">The extracted TOM TableCollection object.</param>
        /// <param name="carbonObject">The equivalent Carbon TabularTableCollection object.</param>
        /// <param name="filterProvider">. The provider to handle any filtering operations that may be applied.</param>
        /// <param name="reporter">. The progress reporter to pass along status to.</param>
        /// <param name="referenceResolver">. The resolver for object references.</param>
        ///<exception cref="System.ArgumentNullException">The well defined object carbonObject parameter is <c>null</c>.</exception>
        public static ICarbonObject Read
            (TableCollection originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver
            , int itemIndex
            , int itemsCount
            )
        {
            // Only carbonObject is checked; the other arguments go unchecked to the reader steps.
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            // A top-level object has no Parent, so an empty string stands in for the parent name
            // in the log line.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularTableCollection"
                , carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            // The steps run in a fixed order through Extract: the two scalar properties first,
            // then the table items.
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        #endregion

        #region Private
        private static void ReadCount(TableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => { return originalObject.Count; }, filterProvider);
        }
        private static void ReadIsReadOnly(TableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => { return originalObject.IsReadOnly; }, filterProvider);
        }
        private static void ReadItem
            (TableCollection originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            CreateCollection(
                originalObject
                , carbonObject
                , AmoTabularTable.Read
                , item => item.Name
                , filterProvider
                , reporter
                , referenceResolver
                );
        }

        #endregion

        #region Dynamic Object Navigation
        ///<summary>
        /// This method is the dynamic object navigation entry point for the TableCollection class. It navigates through the reference and collection properties of the Tabular object.
        ///</summary>
        /// <param name="originalObject">The extracted TOM TableCollection object.</param>
        /// <param name="excludedTypeNames"></param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TableCollection originalObject
            , DynamicCarbonObjectNode parent
            , ISet<string> excludedTypeNames)
        {
            // Always true, so the early return below never runs and the item nodes are always
            // browsed.
            const bool isAttributeExpression = true;

            // The list is filled by BrowseItem through Extract, and an empty collection returns an
            // empty list.
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularTableCollection", parent.ObjectName));

            if (!isAttributeExpression)
            {
                return nodes;
            }

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem
            (TableCollection originalObject
            , DynamicCarbonObjectNode parent
            , ISet<string> excludedTypeNames
            , IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes(
                originalObject
                , parent
                , nodes
                , item => item.Name
                , excludedTypeNames
                , AmoTabularTable.ReadDynamicNodes
                );
        }
        #endregion

        #endregion
    }
}
