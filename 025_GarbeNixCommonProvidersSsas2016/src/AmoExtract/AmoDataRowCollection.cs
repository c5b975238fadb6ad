using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Data;
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataRowCollection : AmoExtractBase
    {
        public static ICarbonObject Read(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            Logger.Info(
                (string.Format(CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : DataRowCollection",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName)));

            Extract(() =>
            {
                ReadCount(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadIsReadOnly(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadIsSynchronized(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadCount(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Count",
                () => originalObject.Count,
                filterProvider);
        }

        private static void ReadIsReadOnly(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "IsReadOnly",
                () => originalObject.IsReadOnly,
                filterProvider);
        }

        private static void ReadIsSynchronized(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "IsSynchronized",
                () => originalObject.IsSynchronized,
                filterProvider);
        }

        private static void ReadItem(DataRowCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            var ItemIndex = 0;
            CreateCollection<DataRow>(
                originalObject,
                carbonObject,
                AmoDataRow.Read,
                (item) => CreateLabel("Item", ref ItemIndex),
                filterProvider,
                reporter,
                referenceResolver);
        }
 
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataRowCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataRowCollection", parent.ObjectName));

            Extract(() =>
            {
                BrowseItem(originalObject, parent, excludedTypeNames, nodes);
            });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(DataRowCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            var ItemIndex = 0;
            AddDynamicCollectionNodes<DataRow>(
                originalObject,
                parent,
                nodes,
                (item) => CreateLabel("Item", ref ItemIndex),
                excludedTypeNames,
                AmoDataRow.ReadDynamicNodes
            );
        }
    }
}
