using System;
using System.Collections;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Data;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoPropertyCollection : AmoExtractBase
    {
        private class AmoDictionaryEntry : AmoExtractBase
        {
            public static ICarbonObject Read(DictionaryEntry originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
            {
                CreateProperty<Object>(carbonObject, "Key", () => originalObject.Key, filterProvider);
                CreateProperty<Object>(carbonObject, "Value", () => originalObject.Value, filterProvider);
                return carbonObject;
            }
        }
        private static void PreProcessCarbonObject(ref PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            CreateCollection<DictionaryEntry>(originalObject, carbonObject, AmoDictionaryEntry.Read, (item => item.Key.ToString()), filterProvider, reporter, referenceResolver);
            cancel = true;
        }
        public static ICarbonObject Read(PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PropertyCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if(cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadKeys(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadValues(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        private static void ReadCount(PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        private static void ReadIsFixedSize(PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
        private static void ReadIsReadOnly(PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        private static void ReadIsSynchronized(PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
        private static void ReadKeys(PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<ICollection>(carbonObject, "Keys", () => originalObject.Keys, AmoICollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadValues(PropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<ICollection>(carbonObject, "Values", () => originalObject.Values, AmoICollection.Read, filterProvider, reporter, referenceResolver);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PropertyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : PropertyCollection", parent.ObjectName));
            Extract(() => BrowseKeys(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseValues(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        private static void BrowseKeys(PropertyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<ICollection>(parent, nodes, "Keys", () => originalObject.Keys, excludedTypeNames, AmoICollection.ReadDynamicNodes);
        }
        private static void BrowseValues(PropertyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<ICollection>(parent, nodes, "Values", () => originalObject.Values, excludedTypeNames, AmoICollection.ReadDynamicNodes);
        }
    }
}
