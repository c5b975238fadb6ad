using System;
using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Globalization;
namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataRowCollection : AmoExtractBase
    {

        /// <summary>
        /// Reads the original object properties and collections into the Carbon Object
        /// </summary>
        public static ICarbonObject Read(
            System.Data.DataRowCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex, int itemsCount
            )
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(
                string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataRowCollection",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName));

            Extract(delegate()
            {
                ReadCount(originalObject, carbonObject, filterProvider); 
            });
            Extract(delegate()
            {
                ReadIsReadOnly(originalObject, carbonObject, filterProvider); 
            });
            Extract(delegate()
            {
                ReadIsSynchronized(originalObject, carbonObject, filterProvider); 
            });
            Extract(delegate()
            {
                ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver); 
            });

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(
            System.Data.DataRowCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty<int>(
            carbonObject,
            "Count",
            () => (originalObject.Count  ),
            filterProvider);
        }


        private static void ReadIsReadOnly(
            System.Data.DataRowCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty<bool>(
            carbonObject,
            "IsReadOnly",
            () => (originalObject.IsReadOnly   ),
            filterProvider);
        }


        private static void ReadIsSynchronized(
            System.Data.DataRowCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty<bool>(
            carbonObject,
            "IsSynchronized",
            () => (originalObject.IsSynchronized   ),
            filterProvider);
        }


        private static void ReadItem(
            System.Data.DataRowCollection originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;

            CreateCollection<System.Data.DataRow>(
                originalObject,
                carbonObject,
                AmoDataRow.Read,
                item => CreateLabel("Item", ref ItemIndex),
                filterProvider,
                reporter,
                referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            System.Data.DataRowCollection originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            bool LogOnly = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataRowCollection", parent.ObjectName));
            if (!LogOnly)
            {
                return nodes;
            }

            Extract(delegate()
             {
                 BrowseItem(originalObject, parent, excludedTypeNames, nodes);
             });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(
            System.Data.DataRowCollection originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            int ItemIndex = 0;

             AddDynamicCollectionNodes<System.Data.DataRow>(originalObject,
                parent,
                nodes,
                item => CreateLabel("Item", ref ItemIndex),
                excludedTypeNames,
                AmoDataRow.ReadDynamicNodes
                );
        }

    }
}
