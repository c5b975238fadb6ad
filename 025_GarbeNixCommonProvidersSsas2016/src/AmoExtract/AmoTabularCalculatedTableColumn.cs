#pragma warning disable 1591

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using Ssas = Microsoft.AnalysisServices.Tabular;

    /// <summary>
    /// Extracts SSAS Tabular Object CalculatedTableColumn information.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularCalculatedTableColumn : AmoExtractBase
    {
        #region Object Modification Handling

        private static void ReadColumnOrigin(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ColumnOriginName", () => originalObject.ColumnOrigin.Name, filterProvider);
            CreateDeferredReference(() => originalObject.ColumnOrigin, "ColumnOrigin", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadSortByColumn(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SortByColumnName", () => originalObject.SortByColumn.Name, filterProvider);
            CreateDeferredReference(() => originalObject.SortByColumn, "SortByColumn", "Direct", carbonObject, referenceResolver);
        }

        /// <summary>
        /// Pre processor stub for modifying the target tabular column prior to processing
        /// </summary>
        /// <param name="originalObject">Tabular Column</param>
        /// <param name="carbonObject">Carbon target object</param>
        /// <param name="filterProvider">Filter provider to prevent read of properties</param>
        /// <param name="reporter">Event bus to report progress back to the user</param>
        /// <param name="referenceResolver">Reference resolver to delay reference resolution</param>
        /// <param name="itemIndex">The current extract index for this object</param>
        /// <param name="itemsCount">The max extract index for this object</param>
        /// <param name="cancel">Whether or not to prevent processing this object</param>
        private static void PreProcessCarbonObject(ref Ssas.CalculatedTableColumn originalObject,
          ICarbonObject carbonObject,
          IFilterProvider filterProvider,
          ref IProgressReporter reporter,
          IReferenceResolver referenceResolver,
          int itemIndex,
          int itemsCount,
          ref bool cancel)
        {
            ReadColumnOrigin(originalObject, carbonObject, referenceResolver, filterProvider);
            ReadSortByColumn(originalObject, carbonObject, referenceResolver, filterProvider);
        }

        #endregion

        #region Object Read

        /// <summary>
        /// Reads the specified Carbon CalculatedTableColumn from the Tabular CalculatedTableColumn.
        /// </summary>
        /// <param name="originalObject">The original CalculatedTableColumn object</param>
        /// <param name="carbonObject">The carbon target object</param>
        /// <param name="filterProvider">Filter provider to prevent read of properties</param>
        /// <param name="reporter">Event bus to report progress back to the user</param>
        /// <param name="referenceResolver">Reference resolver to delay reference resolution</param>
        /// <param name="itemIndex">The current extract index for this object</param>
        /// <param name="itemsCount">The max extract index for this object</param>
        public static ICarbonObject Read(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : TabularCalculatedTableColumn",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName));
            var cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                Logger.Info(
                    string.Format(
                        CultureInfo.CurrentCulture,
                        "Finished Processing Object {0}",
                        carbonObject.ObjectName));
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
            Extract(() => ReadIsDataTypeInferred(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultImage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultLabel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsHidden(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsKey(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsNameInferred(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsNullable(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsUnique(originalObject, carbonObject, filterProvider));
            Extract(() => ReadKeepUniqueRows(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRefreshedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSourceColumn(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSourceProviderType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSummarizeBy(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTable(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadTableDetailPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));

            Logger.Info(
            string.Format(
                CultureInfo.CurrentCulture,
                "Finished Processing Object {0}",
                carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAlignment(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Alignment", () => originalObject.Alignment, filterProvider);
        }

        private static void ReadAnnotations(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularColumnAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadAttributeHierarchy(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "AttributeHierarchy", () => originalObject.AttributeHierarchy, AmoTabularAttributeHierarchy.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDataCategory(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DataCategory", () => originalObject.DataCategory, filterProvider);
        }

        private static void ReadDataType(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DataType", () => originalObject.DataType, filterProvider);
        }

        private static void ReadDescription(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadDisplayOrdinal(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DisplayOrdinal", () => originalObject.DisplayOrdinal, filterProvider);
        }

        private static void ReadErrorMessage(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ErrorMessage", () => originalObject.ErrorMessage, filterProvider);
        }

        private static void ReadFormatString(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "FormatString", () => originalObject.FormatString, filterProvider);
        }

        private static void ReadIsAvailableInMDX(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsAvailableInMDX", () => originalObject.IsAvailableInMDX, filterProvider);
        }

        private static void ReadIsDataTypeInferred(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsDataTypeInferred", () => originalObject.IsDataTypeInferred, filterProvider);
        }

        private static void ReadIsDefaultImage(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsDefaultImage", () => originalObject.IsDefaultImage, filterProvider);
        }

        private static void ReadIsDefaultLabel(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsDefaultLabel", () => originalObject.IsDefaultLabel, filterProvider);
        }

        private static void ReadIsHidden(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsHidden", () => originalObject.IsHidden, filterProvider);
        }

        private static void ReadIsKey(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsKey", () => originalObject.IsKey, filterProvider);
        }

        private static void ReadIsNameInferred(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsNameInferred", () => originalObject.IsNameInferred, filterProvider);
        }

        private static void ReadIsNullable(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsNullable", () => originalObject.IsNullable, filterProvider);
        }

        private static void ReadIsRemoved(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadIsUnique(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsUnique", () => originalObject.IsUnique, filterProvider);
        }

        private static void ReadKeepUniqueRows(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "KeepUniqueRows", () => originalObject.KeepUniqueRows, filterProvider);
        }

        private static void ReadModifiedTime(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        private static void ReadName(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadObjectType(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        private static void ReadRefreshedTime(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "RefreshedTime", () => originalObject.RefreshedTime, filterProvider);
        }

        private static void ReadSourceColumn(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SourceColumn", () => originalObject.SourceColumn, filterProvider);
        }

        private static void ReadSourceProviderType(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SourceProviderType", () => originalObject.SourceProviderType, filterProvider);
        }

        private static void ReadState(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "State", () => originalObject.State, filterProvider);
        }

        private static void ReadStructureModifiedTime(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
        }

        private static void ReadSummarizeBy(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SummarizeBy", () => originalObject.SummarizeBy, filterProvider);
        }

        private static void ReadTable(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadTableDetailPosition(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "TableDetailPosition", () => originalObject.TableDetailPosition, filterProvider);
        }

        private static void ReadType(Ssas.CalculatedTableColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }

        #endregion

        #region Dynamic Reader

        /// <summary>
        /// Gets all dynamic child objects from Carbon CalculatedTableColumn object from the Tabular CalculatedTableColumn.
        /// </summary>
        /// <param name="originalObject">The original CalculatedTableColumn object</param>
        /// <param name="parent">The parent CalculatedTableColumnNode</param>
        /// <param name="excludedTypeNames">Do not load these types of objects into configuration</param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Ssas.CalculatedTableColumn originalObject,
            DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var extracting = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began reading dynamic children for object {0} : TabularCalculatedTableColumn",
                    parent.ObjectName));
           

            if (!extracting)
            {
                return nodes;
            }
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAttributeHierarchy(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseAnnotations(Ssas.CalculatedTableColumn originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularColumnAnnotationCollection.ReadDynamicNodes);
        }

        private static void BrowseAttributeHierarchy(Ssas.CalculatedTableColumn originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "AttributeHierarchy", () => originalObject.AttributeHierarchy, excludedTypeNames, AmoTabularAttributeHierarchy.ReadDynamicNodes);
        }

        #endregion
    }
}
