namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
    using log4net;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    
    
    /// <summary>
    /// This class provides methods for extracting properties and other objects from objects of type AmoDataColumn.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataColumn : AmoExtractBase {

        private static void PreProcessCarbonObject(ref DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount, ref Boolean cancel) {
            var localObject = originalObject;
            CreateProperty<Boolean>(carbonObject, "AllowDBNull", () => localObject.AllowDBNull, filterProvider);
            CreateProperty<Boolean>(carbonObject, "AutoIncrement", () => localObject.AutoIncrement, filterProvider);
            CreateProperty<Int64>(carbonObject, "AutoIncrementSeed", () => localObject.AutoIncrementSeed, filterProvider);
            CreateProperty<Int64>(carbonObject, "AutoIncrementStep", () => localObject.AutoIncrementStep, filterProvider);
            CreateProperty<String>(carbonObject, "Caption", () => localObject.Caption, filterProvider);
            CreateProperty<String>(carbonObject, "ColumnName", () => localObject.ColumnName, filterProvider);
            CreateProperty<String>(carbonObject, "Prefix", () => localObject.Prefix, filterProvider);
            CreateProperty<String>(carbonObject, "DataType", () => Convert.ToString(localObject.DataType), filterProvider);
            CreateProperty<DataSetDateTime>(carbonObject, "DateTimeMode", () => localObject.DateTimeMode, filterProvider);
            CreateProperty<String>(carbonObject, "Expression", () => localObject.Expression, filterProvider);
            CreateObject<PropertyCollection>(carbonObject, "ExtendedProperties", () => localObject.ExtendedProperties, new CarbonConverter<PropertyCollection>(AmoPropertyCollection.Read), filterProvider, reporter, referenceResolver);
            CreateProperty<Int32>(carbonObject, "MaxLength", () => localObject.MaxLength, filterProvider);
            CreateProperty<String>(carbonObject, "Namespace", () => localObject.Namespace, filterProvider);
            CreateProperty<Int32>(carbonObject, "Ordinal", () => localObject.Ordinal, filterProvider);
            CreateProperty<Boolean>(carbonObject, "ReadOnly", () => localObject.ReadOnly, filterProvider);
            CreateDeferredReference<DataTable>(() => localObject.Table, "Table", "Direct", carbonObject, referenceResolver);
            CreateProperty<Boolean>(carbonObject, "Unique", () => localObject.Unique, filterProvider);
            CreateProperty<MappingType>(carbonObject, "ColumnMapping", () => localObject.ColumnMapping, filterProvider);
            CreateProperty<Boolean>(carbonObject, "DesignMode", () => localObject.DesignMode, filterProvider);
            cancel = true;
        }
        
        /// <summary>
        /// Reads the specified amo data column.
        /// </summary>
        /// <param name="carbonObject">The carbon data column.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The progress reporter</param>
        /// <param name="referenceResolver"></param>
        /// <param name="itemIndex">Index for notifying ProgressReporter that this object is complete.</param>
        /// <param name="itemsCount">Count for notifying ProgressReporter that this object is complete.</param>
        public static ICarbonObject Read(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount) {
            // Ensure that at least one of the parameters is not null.
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "DataColumn");

            var cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel) {
                Logger.InfoFormat(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName);
                return carbonObject;
            }

            // Process properties
            Extract(() => ReadAllowDBNull(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAutoIncrement(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAutoIncrementSeed(originalObject, carbonObject, filterProvider));
            Extract(() => ReadAutoIncrementStep(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCaption(originalObject, carbonObject, filterProvider));
            Extract(() => ReadColumnMapping(originalObject, carbonObject, filterProvider));
            Extract(() => ReadColumnName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDateTimeMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDesignMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadExpression(originalObject, carbonObject, filterProvider));
            Extract(() => ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadMaxLength(originalObject, carbonObject, filterProvider));
            Extract(() => ReadNamespace(originalObject, carbonObject, filterProvider));
            Extract(() => ReadOrdinal(originalObject, carbonObject, filterProvider));
            Extract(() => ReadPrefix(originalObject, carbonObject, filterProvider));
            Extract(() => ReadReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadUnique(originalObject, carbonObject, filterProvider));

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName);
            return carbonObject;
        }
        
        private static void ReadAllowDBNull(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "AllowDBNull", () => originalObject.AllowDBNull, filterProvider);
        }
        
        private static void ReadAutoIncrement(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "AutoIncrement", () => originalObject.AutoIncrement, filterProvider);
        }
        
        private static void ReadAutoIncrementSeed(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Int64>(carbonObject, "AutoIncrementSeed", () => originalObject.AutoIncrementSeed, filterProvider);
        }
        
        private static void ReadAutoIncrementStep(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Int64>(carbonObject, "AutoIncrementStep", () => originalObject.AutoIncrementStep, filterProvider);
        }
        
        private static void ReadCaption(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<String>(carbonObject, "Caption", () => originalObject.Caption, filterProvider);
        }
        
        private static void ReadColumnMapping(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<MappingType>(carbonObject, "ColumnMapping", () => originalObject.ColumnMapping, filterProvider);
        }
        
        private static void ReadColumnName(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<String>(carbonObject, "ColumnName", () => originalObject.ColumnName, filterProvider);
        }
        
        private static void ReadDataType(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<String>(carbonObject, "DataType", () => originalObject.DataType.ToString(), filterProvider);
        }
        
        private static void ReadDateTimeMode(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<DataSetDateTime>(carbonObject, "DateTimeMode", () => originalObject.DateTimeMode, filterProvider);
        }
        
        private static void ReadDesignMode(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "DesignMode", () => originalObject.DesignMode, filterProvider);
        }
        
        private static void ReadExpression(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<String>(carbonObject, "Expression", () => originalObject.Expression, filterProvider);
        }
        
        private static void ReadExtendedProperties(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            CreateObject<PropertyCollection>(carbonObject, "ExtendedProperties", () => originalObject.ExtendedProperties, new CarbonConverter<PropertyCollection>(AmoPropertyCollection.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadMaxLength(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Int32>(carbonObject, "MaxLength", () => originalObject.MaxLength, filterProvider);
        }
        
        private static void ReadNamespace(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<String>(carbonObject, "Namespace", () => originalObject.Namespace, filterProvider);
        }
        
        private static void ReadOrdinal(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Int32>(carbonObject, "Ordinal", () => originalObject.Ordinal, filterProvider);
        }
        
        private static void ReadPrefix(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<String>(carbonObject, "Prefix", () => originalObject.Prefix, filterProvider);
        }
        
        private static void ReadReadOnly(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "ReadOnly", () => originalObject.ReadOnly, filterProvider);
        }
        
        private static void ReadTable(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            CreateObject<DataTable>(carbonObject, "Table", () => originalObject.Table, new CarbonConverter<DataTable>(AmoDataTable.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadUnique(DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            CreateProperty<Boolean>(carbonObject, "Unique", () => originalObject.Unique, filterProvider);
        }
        
        /// <summary>
        /// Reads all dynamic children for this object.
        /// </summary>
        /// <param name="originalObject"></param>
        /// <param name="parent"></param>
        /// <param name="excludedTypeNames"></param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : {1}", parent.ObjectName, "DataColumn");

            Extract(() => BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseTable(originalObject, parent, excludedTypeNames, nodes));

            Logger.InfoFormat(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName);

            return nodes;
        }
        
        private static void BrowseExtendedProperties(DataColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode<PropertyCollection>(parent, nodes, "ExtendedProperties", () => originalObject.ExtendedProperties, excludedTypeNames, AmoPropertyCollection.ReadDynamicNodes);
        }
        
        private static void BrowseTable(DataColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AddDynamicNode<DataTable>(parent, nodes, "Table", () => originalObject.Table, excludedTypeNames, AmoDataTable.ReadDynamicNodes);
        }
    }
}
