namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using Microsoft.AnalysisServices;

    using GarbeNix.Common.Providers.Ssas;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoRelationshipEndAttributeCollection
        : AmoExtractBase
    {
        public static ICarbonObject Read(RelationshipEndAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RelationshipEndAttributeCollection", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            Extract(delegate { ReadCount(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadIsFixedSize(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadIsReadOnly(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadIsSynchronized(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }

        private static void ReadCount(RelationshipEndAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(RelationshipEndAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(RelationshipEndAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(RelationshipEndAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        private static void ReadItem(RelationshipEndAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;
            CreateCollection<RelationshipEndAttribute>(originalObject, carbonObject, AmoRelationshipEndAttribute.Read, (item) => CreateLabel(("Item"), ref ItemIndex), filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(RelationshipEndAttributeCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : RelationshipEndAttributeCollection", parent.ObjectName));
    
            Extract(delegate { BrowseItem(originalObject, parent, excludedTypeNames, nodes); });
            
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(RelationshipEndAttributeCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            int ItemIndex = 0;
            AddDynamicCollectionNodes<RelationshipEndAttribute>(originalObject, parent, nodes, (item) => CreateLabel(("Item"), ref ItemIndex), excludedTypeNames, AmoRelationshipEndAttribute.ReadDynamicNodes);
        }
    }
}
