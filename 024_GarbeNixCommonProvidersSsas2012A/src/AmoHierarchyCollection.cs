/*
 * Copies an Analysis Services hierarchy collection into a carbon object and lists its hierarchies
 * as browsable child nodes. Read records four collection properties and then hands each hierarchy
 * to AmoHierarchy.Read. ReadDynamicNodes goes through BrowseItem and AmoHierarchy.ReadDynamicNodes
 * to gather child nodes without filling in properties. Each hierarchy is labelled by its Name in
 * both paths.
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
    /// The class holds only static methods and keeps no state of its own. Logger, Extract,
    /// CreateProperty, CreateCollection and AddDynamicCollectionNodes come from AmoExtractBase.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoHierarchyCollection: AmoExtractBase
    {

        // This method reads from the original object into the carbon object

        public static ICarbonObject Read(Microsoft.AnalysisServices.HierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) 
        {
            // carbonObject is dereferenced in the log message just below, so it is checked first
            // to raise ArgumentNullException instead of a NullReferenceException.
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // A missing parent logs as an empty prefix. For example, an object named "Sales" with
            // no parent logs "Began Processing Object .Sales : HierarchyCollection".
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : HierarchyCollection",
            (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName),
            carbonObject.ObjectName));

            // Start Property Block

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider)); // int;

            // Each property is read through its own Extract call with its own lambda, in the order
            // written here. All properties are recorded before the child block runs.
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider)); // bool;

            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider)); // bool;

            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider)); // bool;
            // End Property Block

            // Start Child Block

            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver)); // GarbeNix.CarbonFramework.ICarbonObjectCollection

            // End Child Block

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // The same instance that was passed in is returned, now populated, so a caller can use
            // the result directly.
            return carbonObject;
        }

        // Start Property Methods

        private static void ReadCount(Microsoft.AnalysisServices.HierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The lambda defers reading originalObject.Count until CreateProperty invokes it.
            // originalObject is therefore first touched inside CreateProperty, not here.
            CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(Microsoft.AnalysisServices.HierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(Microsoft.AnalysisServices.HierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(Microsoft.AnalysisServices.HierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        // End Property Methods

        // Start Collection Methods

        private static void ReadItem(Microsoft.AnalysisServices.HierarchyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // Each Hierarchy is passed to AmoHierarchy.Read and labelled with its Name.
            // RelationshipCollection, by contrast, numbers its items.
            CreateCollection<Microsoft.AnalysisServices.Hierarchy>(originalObject, carbonObject, AmoHierarchy.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }
        // End Collection Methods
    
        // Start Future Child Identification

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.HierarchyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            // BrowseItem fills this list through the reference it receives. If BrowseItem adds
            // nothing, an empty list is returned rather than null.
            var nodes = new List<DynamicCarbonObjectNode>();
            // parent.ObjectName is read here, so a null parent throws before any browsing starts.
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : HierarchyCollection", parent.ObjectName));

            // Child: Item
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes)); // GarbeNix.CarbonFramework.ICarbonObjectCollection

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        // This method is called to browse the collection item
        private static void BrowseItem(Microsoft.AnalysisServices.HierarchyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            // This uses the same Name-based label as ReadItem, so browse nodes and read objects
            // are named alike. AmoHierarchy.ReadDynamicNodes is passed along to browse each
            // hierarchy's own children.
            AddDynamicCollectionNodes<Hierarchy>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoHierarchy.ReadDynamicNodes);
}
        // End Future Child Identification
    }
}
