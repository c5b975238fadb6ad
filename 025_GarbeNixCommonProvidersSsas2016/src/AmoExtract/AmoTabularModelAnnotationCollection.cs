namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularModelAnnotationCollection : AmoExtractBase
    {


        public static ICarbonObject Read(ModelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularModelAnnotationCollection", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(ModelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsReadOnly(ModelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadItem(ModelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<Annotation>(originalObject, carbonObject, AmoTabularAnnotation.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ModelAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            Boolean filterAllows = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularModelAnnotationCollection", parent.ObjectName));
            if (!filterAllows) return nodes;

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(ModelAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<Annotation>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularAnnotation.ReadDynamicNodes);
        }
    }
}
