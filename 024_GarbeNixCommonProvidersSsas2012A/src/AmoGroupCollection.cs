using System;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices;
using System.Collections.Generic;
using System.Globalization;
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoGroupCollection : AmoExtractBase
    {
        public static ICarbonObject Read(GroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

    ProviderExtractBase.Logger.Info(
        string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GroupCollection", 
        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
        carbonObject.ObjectName));

    Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
    Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

    ProviderExtractBase.Logger.Info(
        string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", 
        carbonObject.ObjectName));

   return carbonObject;
}

        private static void ReadCount(GroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int32>(carbonObject,"Count", () => originalObject.Count, filterProvider);
         }
        private static void ReadItem(GroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            int ItemIndex = 0;
            ProviderExtractBase.CreateCollection<Group>(originalObject, carbonObject, AmoGroup.Read, (item) => ProviderExtractBase.CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(GroupCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
        List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
        ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began reading dynamic children for object {0} : GroupCollection", parent.ObjectName));
   Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
   ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished loading from dynamic object {0}", parent.ObjectName));
   return nodes;
}
        private static void BrowseItem(GroupCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            int ItemIndex = 0;
            ProviderExtractBase.AddDynamicCollectionNodes<Group>(originalObject, parent, nodes, (item) => ProviderExtractBase.CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoGroup.ReadDynamicNodes);
        }
}
}
