using System;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Collections.Specialized;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoListDictionary : AmoExtractBase
    {
        public static ICarbonObject Read(ListDictionary originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

    ProviderExtractBase.Logger.Info(
        string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ListDictionary", 
        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
        carbonObject.ObjectName));

    Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
    Extract(() => ReadKeys(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
    Extract(() => ReadValues(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

    ProviderExtractBase.Logger.Info(
        string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", 
        carbonObject.ObjectName));

   return carbonObject;
}

        private static void ReadCount(ListDictionary originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int32>(carbonObject,"Count", () => originalObject.Count, filterProvider);
         }
        private static void ReadIsFixedSize(ListDictionary originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
         }
        private static void ReadIsReadOnly(ListDictionary originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
         }
        private static void ReadIsSynchronized(ListDictionary originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
         }
        private static void ReadKeys(ListDictionary originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<ICollection>(carbonObject,"Keys", () => originalObject.Keys, AmoICollection.Read, filterProvider, reporter, referenceResolver);            
        }
        private static void ReadValues(ListDictionary originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<ICollection>(carbonObject,"Values", () => originalObject.Values, AmoICollection.Read, filterProvider, reporter, referenceResolver);            
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ListDictionary originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
        List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
        ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began reading dynamic children for object {0} : ListDictionary", parent.ObjectName));
   Extract(() => BrowseKeys(originalObject, parent, excludedTypeNames, nodes));
   Extract(() => BrowseValues(originalObject, parent, excludedTypeNames, nodes));
   ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished loading from dynamic object {0}", parent.ObjectName));
   return nodes;
}
        private static void BrowseKeys(ListDictionary originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<ICollection>(parent, nodes,"Keys", () => originalObject.Keys, excludedTypeNames, AmoICollection.ReadDynamicNodes);
        }
        private static void BrowseValues(ListDictionary originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<ICollection>(parent, nodes,"Values", () => originalObject.Values, excludedTypeNames, AmoICollection.ReadDynamicNodes);
        }
}
}
