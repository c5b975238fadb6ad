using System.CodeDom.Compiler;

#pragma warning disable 1591

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAttributeRelationshipCollection : AmoExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new System.ArgumentNullException("carbonObject");

            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AttributeRelationshipCollection", carbonObject.Parent == null ? string.Empty : ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName));
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadCount(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        private static void ReadItem(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateCollection<global::Microsoft.AnalysisServices.AttributeRelationship>(originalObject, carbonObject, AmoAttributeRelationship.Read, item => item.AttributeID, filterProvider, reporter, referenceResolver);
        }

        public static System.Collections.Generic.IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames)
        {
            bool lazy = true;
            System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes = new System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AttributeRelationshipCollection", parent.ObjectName));
            if (!lazy) return nodes;
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(global::Microsoft.AnalysisServices.AttributeRelationshipCollection originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<global::Microsoft.AnalysisServices.AttributeRelationship>(originalObject, parent, nodes, item => item.AttributeID, excludedTypeNames, AmoAttributeRelationship.ReadDynamicNodes);
        }

    }
}
