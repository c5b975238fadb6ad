using System.CodeDom.Compiler;

#pragma warning disable 1591

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataItem : AmoExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new System.ArgumentNullException("carbonObject");

            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataItem", carbonObject.Parent == null ? string.Empty : ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCollation(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFormat(originalObject, carbonObject, filterProvider));
            Extract(() => ReadInvalidXmlCharacters(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMimeType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadNullProcessing(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSource(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadTrimming(originalObject, carbonObject, filterProvider));
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCollation(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Collation", () => originalObject.Collation, filterProvider);
        }

        private static void ReadDataSize(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DataSize", () => originalObject.DataSize, filterProvider);
        }

        private static void ReadDataType(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DataType", () => originalObject.DataType, filterProvider);
        }

        private static void ReadFormat(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Format", () => originalObject.Format, filterProvider);
        }

        private static void ReadInvalidXmlCharacters(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "InvalidXmlCharacters", () => originalObject.InvalidXmlCharacters, filterProvider);
        }

        private static void ReadMimeType(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "MimeType", () => originalObject.MimeType, filterProvider);
        }

        private static void ReadNullProcessing(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "NullProcessing", () => originalObject.NullProcessing, filterProvider);
        }

        private static void ReadSource(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Source", () => originalObject.Source, AmoBinding.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadTrimming(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Trimming", () => originalObject.Trimming, filterProvider);
        }

        public static System.Collections.Generic.IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames)
        {
            bool lazy = true;
            System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes = new System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataItem", parent.ObjectName));
            if (!lazy) return nodes;
            Extract(() => BrowseSource(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseSource(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Source", () => originalObject.Source, excludedTypeNames, AmoBinding.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(global::Microsoft.AnalysisServices.DataItem originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }

    }
}
