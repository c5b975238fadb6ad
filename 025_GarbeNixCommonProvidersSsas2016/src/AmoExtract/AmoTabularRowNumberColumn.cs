#region Auto Generated Code - Version 1.0.0.0
// Changes to this file may cause incorrect behavior and will be lost if the code is regenerated.

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularRowNumberColumn : AmoExtractBase
    {
        private static void ReadSortByColumn(RowNumberColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject, "SortByColumnName", () => originalObject.SortByColumn.Name, filterProvider);

            ProviderExtractBase.CreateDeferredReference<Column>(() => originalObject.SortByColumn, "SortByColumn", "Direct", carbonObject, referenceResolver);
        }

        private static void PreProcessCarbonObject(ref RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            ReadSortByColumn(originalObject, carbonObject, referenceResolver, filterProvider);
        }

        /// <summary>
        /// Read RowNumberColumn from SSAS
        /// </summary>
        public static ICarbonObject Read(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularRowNumberColumn", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

            Extract(() => ReadAlignment(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAttributeHierarchy(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDataCategory(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayOrdinal(originalObject, carbonObject, filterProvider));
            Extract(() => ReadErrorMessage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFormatString(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsAvailableInMDX(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultImage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultLabel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsHidden(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsKey(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsNullable(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsUnique(originalObject, carbonObject, filterProvider));
            Extract(() => ReadKeepUniqueRows(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRefreshedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSourceProviderType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSummarizeBy(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTable(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadTableDetailPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));
            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: Alignment
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadAlignment(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Alignment>(carbonObject, "Alignment", () => originalObject.Alignment, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: Annotations
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonObjectConverter`1[Microsoft.AnalysisServices.Tabular.RowNumberColumn,Microsoft.AnalysisServices.Tabular.Annotation+AnnotationCollection]
        /// </summary>
        private static void ReadAnnotations(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<ColumnAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularColumnAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: AttributeHierarchy
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonObjectConverter`1[Microsoft.AnalysisServices.Tabular.RowNumberColumn,Microsoft.AnalysisServices.Tabular.AttributeHierarchy]
        /// </summary>
        private static void ReadAttributeHierarchy(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<AttributeHierarchy>(carbonObject, "AttributeHierarchy", () => originalObject.AttributeHierarchy, AmoTabularAttributeHierarchy.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: DataCategory
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadDataCategory(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject, "DataCategory", () => originalObject.DataCategory, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: DataType
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadDataType(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DataType>(carbonObject, "DataType", () => originalObject.DataType, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: Description
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadDescription(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: DisplayOrdinal
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadDisplayOrdinal(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int32>(carbonObject, "DisplayOrdinal", () => originalObject.DisplayOrdinal, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: ErrorMessage
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadErrorMessage(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject, "ErrorMessage", () => originalObject.ErrorMessage, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: FormatString
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadFormatString(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject, "FormatString", () => originalObject.FormatString, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsAvailableInMDX
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsAvailableInMDX(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsAvailableInMDX", () => originalObject.IsAvailableInMDX, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsDefaultImage
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsDefaultImage(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsDefaultImage", () => originalObject.IsDefaultImage, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsDefaultLabel
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsDefaultLabel(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsDefaultLabel", () => originalObject.IsDefaultLabel, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsHidden
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsHidden(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsHidden", () => originalObject.IsHidden, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsKey
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsKey(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsKey", () => originalObject.IsKey, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsNullable
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsNullable(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsNullable", () => originalObject.IsNullable, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsRemoved
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsRemoved(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: IsUnique
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadIsUnique(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsUnique", () => originalObject.IsUnique, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: KeepUniqueRows
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadKeepUniqueRows(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "KeepUniqueRows", () => originalObject.KeepUniqueRows, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: ModifiedTime
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadModifiedTime(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: Name
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadName(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: ObjectType
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadObjectType(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: RefreshedTime
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadRefreshedTime(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DateTime>(carbonObject, "RefreshedTime", () => originalObject.RefreshedTime, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: SourceProviderType
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadSourceProviderType(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject, "SourceProviderType", () => originalObject.SourceProviderType, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: State
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadState(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ObjectState>(carbonObject, "State", () => originalObject.State, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: StructureModifiedTime
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadStructureModifiedTime(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DateTime>(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: SummarizeBy
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadSummarizeBy(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<AggregateFunction>(carbonObject, "SummarizeBy", () => originalObject.SummarizeBy, filterProvider);
        }

         /// <summary>
        /// Namespace: AmoTabular
        /// Property: Table
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonDeferredObjectConverter`1[Microsoft.AnalysisServices.Tabular.RowNumberColumn,Microsoft.AnalysisServices.Tabular.Table]
        /// </summary>
        private static void ReadTable(RowNumberColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateDeferredReference<Table>(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: TableDetailPosition
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadTableDetailPosition(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int32>(carbonObject, "TableDetailPosition", () => originalObject.TableDetailPosition, filterProvider);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: Type
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonSimplePropertyConverter
        /// </summary>
        private static void ReadType(RowNumberColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ColumnType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

        /// <summary>
        /// Reads Dynamic Nodes from the original object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">Dynamic Parent</param>
        /// <param name="excludedTypeNames">Types not requiring further population</param>
        /// <returns>List of Dynamic Nodes</returns>
        /// <remarks>
        /// Do not invoke carbonObject.EnsureParentReference within this method.
        /// The base class will call this after to add the object.
        /// </remarks>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(RowNumberColumn originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            const Boolean isParent = true;
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularRowNumberColumn", parent.ObjectName));

            if (!isParent) return nodes;

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAttributeHierarchy(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: Annotations
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonObjectConverter`1[Microsoft.AnalysisServices.Tabular.RowNumberColumn,Microsoft.AnalysisServices.Tabular.Annotation+AnnotationCollection]
        /// </summary>
        private static void BrowseAnnotations(RowNumberColumn originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularColumnAnnotationCollection.ReadDynamicNodes);
        }

        /// <summary>
        /// Namespace: AmoTabular
        /// Property: AttributeHierarchy
        ///   Type: GarbeNix.CarbonFramework.Providers.CarbonObjectConverter`1[Microsoft.AnalysisServices.Tabular.RowNumberColumn,Microsoft.AnalysisServices.Tabular.AttributeHierarchy]
        /// </summary>
        private static void BrowseAttributeHierarchy(RowNumberColumn originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "AttributeHierarchy", () => originalObject.AttributeHierarchy, excludedTypeNames, AmoTabularAttributeHierarchy.ReadDynamicNodes);
        }

    }
}
#endregion
