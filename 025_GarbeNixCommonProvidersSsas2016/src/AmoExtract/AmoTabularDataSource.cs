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
    public class AmoTabularDataSource : AmoExtractBase
    {
        private static void PreProcessCarbonObject(ref DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount, ref Boolean cancel)
        {
if (originalObject is ProviderDataSource objectProviderDataSource)
{AmoTabularProviderDataSource.Read(objectProviderDataSource, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
cancel = true; return;}        }

        public static ICarbonObject Read(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularDataSource", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Boolean cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAnnotations(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<DataSourceAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularDataSourceAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDescription(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadIsRemoved(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadModifiedTime(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        private static void ReadName(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadObjectType(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        private static void ReadType(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DataSourceType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataSource originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            Boolean filterAllows = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularDataSource", parent.ObjectName));
            if (!filterAllows) return nodes;

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAnnotations(DataSource originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<DataSourceAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularDataSourceAnnotationCollection.ReadDynamicNodes);
        }
    }
}
