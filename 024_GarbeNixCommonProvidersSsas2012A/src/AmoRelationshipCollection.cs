/*
 * Copies an Analysis Services relationship collection into a carbon object and lists its
 * relationships as browsable nodes. Read records four collection properties, then passes each
 * relationship to AmoRelationship.Read. ReadDynamicNodes uses BrowseItem to gather nodes through
 * AmoRelationship.ReadDynamicNodes. Unlike the hierarchy collection, items are labelled from
 * "Item" and a counter rather than from any value of the relationship.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas2012;
using GarbeNix.Common.Providers.Ssas2012.AmoExtract;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// The class is a static-only extractor deriving from AmoExtractBase, whose Logger, Extract,
    /// CreateProperty, CreateCollection, CreateLabel and AddDynamicCollectionNodes it uses.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoRelationshipCollection: AmoExtractBase
    {

        // This method reads from the original object into the carbon object

        public static ICarbonObject Read(Microsoft.AnalysisServices.RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) 
        {
            // The parent and name of carbonObject are logged right after this check, so null is
            // refused here first.
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // A root object logs with an empty parent part. For example, "Links" with no parent
            // gives "Began Processing Object .Links : RelationshipCollection".
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RelationshipCollection",
            (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName),
            carbonObject.ObjectName));

            // Start Property Block

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider)); // int;

            // The four collection properties are each wrapped in Extract and run in this order,
            // all before the child block.
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider)); // bool;

            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider)); // bool;

            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider)); // bool;
            // End Property Block

            // Start Child Block

            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); // GarbeNix.CarbonFramework.ICarbonObjectCollection

            // End Child Block

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // The method returns the caller's own carbonObject instance after filling it.
            return carbonObject;
        }

        // Start Property Methods

        private static void ReadCount(Microsoft.AnalysisServices.RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The lambda delays reading originalObject.Count until CreateProperty invokes it.
            CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(Microsoft.AnalysisServices.RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(Microsoft.AnalysisServices.RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(Microsoft.AnalysisServices.RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        // End Property Methods

        // Start Collection Methods

        private static void ReadItem(Microsoft.AnalysisServices.RelationshipCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // The counter is local, so each call to ReadItem starts again at zero.
            int ItemIndex = 0;
            // The label lambda ignores item. It captures the single ItemIndex variable and passes
            // it by ref, so any change CreateLabel makes to it carries over to the next item's
            // label.
            CreateCollection<Microsoft.AnalysisServices.Relationship>(originalObject, carbonObject, AmoRelationship.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }
        // End Collection Methods
    
        // Start Future Child Identification

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.RelationshipCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            // BrowseItem writes into this list. An empty list, not null, is returned when nothing
            // is added.
            var nodes = new List<DynamicCarbonObjectNode>();
            // parent is dereferenced here, so a null parent fails before browsing.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : RelationshipCollection", parent.ObjectName));

            // Child: Item
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes)); // GarbeNix.CarbonFramework.ICarbonObjectCollection

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            // The returned nodes are only those that BrowseItem placed in the list.
            return nodes;
        }

        // This method is called to browse the collection item
        private static void BrowseItem(Microsoft.AnalysisServices.RelationshipCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            // This counter also starts at zero, so browsing labels from the same starting value as
            // ReadItem does.
            int ItemIndex = 0;
            // The label is built from "Item" and the shared ref counter, as in ReadItem, so browse
            // labels follow the same scheme. Each relationship's own children are browsed through
            // AmoRelationship.ReadDynamicNodes.
            AddDynamicCollectionNodes<Relationship>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoRelationship.ReadDynamicNodes);
}
        // End Future Child Identification
    }
}
