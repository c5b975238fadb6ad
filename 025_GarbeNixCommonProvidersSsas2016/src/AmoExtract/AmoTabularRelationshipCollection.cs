namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using Microsoft.AnalysisServices.Tabular;
    using RelationshipCollection = Microsoft.AnalysisServices.Tabular.RelationshipCollection;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    ///<summary>
    /// This class represents the extraction logic for the RelationshipCollection object in the Tabular extraction process. The properties and relationships selected have been given alias assignments that populat the Carbon objects properties and relationships.
    ///</summary>
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularRelationshipCollection : AmoExtractBase
    {
        #region Methods

        #region Public

        ///<summary>
        /// This method performs Extraction for a Tabult RelationshipCollection object.
        ///</summary>
        /// <param name="originalObject">The extracted TOM RelationshipCollection object.</param>
        /// <param name="carbonObject">The equivalent Carbon TabularRelationshipCollection object.</param>
        /// <param name="filterProvider">. The provider to handle any filtering operations that may be applied.</param>
        /// <param name="reporter">. The progress reporter to pass along status to.</param>
        /// <param name="referenceResolver">. The resolver for object references.</param>
        ///<exception cref="System.ArgumentNullException">The well defined object carbonObject parameter is <c>null</c>.</exception>
        public static ICarbonObject Read
            (RelationshipCollection originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver
            , int itemIndex
            , int itemsCount
            )
        {
            // Only carbonObject is checked here; the other arguments go on to the reader steps as
            // given, and a null originalObject fails inside a step rather than at this point.
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            // The parent name is optional: a top-level object logs an empty prefix, so the line
            // reads ".Name" rather than failing on a null Parent.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularRelationshipCollection"
                , carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            // Each step runs through Extract on its own, so the three reads are separate units in
            // a fixed order: properties first, then the child items.
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        #endregion

        #region Private
        private static void ReadCount(RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => { return originalObject.Count; }, filterProvider);
        }
        private static void ReadIsReadOnly(RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => { return originalObject.IsReadOnly; }, filterProvider);
        }
        private static void ReadItem
            (RelationshipCollection originalObject
            , ICarbonObject carbonObject
            , IFilterProvider filterProvider
            , IProgressReporter reporter
            , IReferenceResolver referenceResolver)
        {
            // The counter is local to one call, so item labels start again for each collection
            // read; CreateLabel takes it by ref so that each item gets the next label.
            int ItemIndex = 0;
            CreateCollection(
                originalObject
                , carbonObject
                , AmoTabularRelationship.Read
                , item => CreateLabel("Item", ref ItemIndex)
                , filterProvider
                , reporter
                , referenceResolver
                );
        }

        #endregion

        #region Dynamic Object Navigation
        ///<summary>
        /// This method is the dynamic object navigation entry point for the RelationshipCollection class. It navigates through the reference and collection properties of the Tabular object.
        ///</summary>
        /// <param name="originalObject">The extracted TOM RelationshipCollection object.</param>
        /// <param name="excludedTypeNames"></param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(RelationshipCollection originalObject
            , DynamicCarbonObjectNode parent
            , ISet<string> excludedTypeNames)
        {
            // This flag is a constant true, so the early return below never runs and browsing
            // always goes on to the item nodes.
            const bool isAttributeExpression = true;

            // The list is built here and filled by the browse step, so an empty collection gives
            // back an empty list, never null.
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularRelationshipCollection", parent.ObjectName));

            if (!isAttributeExpression)
            {
                return nodes;
            }

            // BrowseItem adds to the shared nodes list; whatever it appends is what this method
            // returns.
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem
            (RelationshipCollection originalObject
            , DynamicCarbonObjectNode parent
            , ISet<string> excludedTypeNames
            , IList<DynamicCarbonObjectNode> nodes)
        {
            // A fresh counter for each browse, matching ReadItem, so browsing uses the same
            // order-based label scheme as extraction.
            int ItemIndex = 0;
            AddDynamicCollectionNodes(
                originalObject
                , parent
                , nodes
                , item => CreateLabel("Item", ref ItemIndex)
                , excludedTypeNames
                , AmoTabularRelationship.ReadDynamicNodes
                );
        }
        #endregion

        #endregion
    }
}
