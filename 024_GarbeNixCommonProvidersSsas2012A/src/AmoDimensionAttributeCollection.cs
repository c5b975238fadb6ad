namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using Microsoft.AnalysisServices;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDimensionAttributeCollection : AmoExtractBase
    {
        // Invokes the extract with calls to supporting methods

        public static ICarbonObject Read(DimensionAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(
                string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DimensionAttributeCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() =>
            {
                ReadCount(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadIsFixedSize(originalObject, carbonObject, filterProvider);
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

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(DimensionAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int32>(carbonObject, "Count", () =>
            {
                return originalObject.Count;
            }, filterProvider);
        }

        private static void ReadIsFixedSize(DimensionAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsFixedSize", () =>
            {
                return originalObject.IsFixedSize;
            }, filterProvider);
        }

        private static void ReadIsReadOnly(DimensionAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsReadOnly", () =>
            {
                return originalObject.IsReadOnly;
            }, filterProvider);
        }

        private static void ReadIsSynchronized(DimensionAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsSynchronized", () =>
            {
                return originalObject.IsSynchronized;
            }, filterProvider);
        }

        private static void ReadItem(DimensionAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateCollection<DimensionAttribute>(originalObject, carbonObject,
                AmoDimensionAttribute.Read,
                (item) => { return item.Name; }, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DimensionAttributeCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture, 
                    "Began reading dynamic children for object {0} : DimensionAttributeCollection", 
                    parent.ObjectName));

            Extract(() =>
                {
                    BrowseItem(originalObject, parent, excludedTypeNames, nodes);
                });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(DimensionAttributeCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicCollectionNodes<DimensionAttribute>(originalObject, parent, nodes, (item) => { return item.Name; }, excludedTypeNames, 
                AmoDimensionAttribute.ReadDynamicNodes);
        }
    }
}
