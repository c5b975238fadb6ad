using System;
using System.Globalization;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices.Tabular;
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
    /// <summary>
    /// Provides instances of AmoTabularCalculatedColumn.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
    public class AmoTabularCalculatedColumn : AmoExtractBase {
        
        private static void ReadSortByColumn(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver, IFilterProvider filterProvider) {
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "SortByColumnName", delegate() {return originalObject.SortByColumn.Name;}, filterProvider);
            AmoExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Column>(delegate() {return originalObject.SortByColumn;},"SortByColumn","Direct",carbonObject,referenceResolver);
        }
        
        
        
        private static void PreProcessCarbonObject(
            ref Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            ref IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount,
            ref bool cancel) {
            //SortByColumnName Property
            ReadSortByColumn(originalObject, carbonObject, referenceResolver, filterProvider);
        }
        /// <summary>
        /// AmoExtract implementation to extract Carbon object from Microsoft.AnalysisServices.Tabular.CalculatedColumn.
        /// </summary>
        /// <param name="originalObject">
        /// Microsoft.AnalysisServices.Tabular.CalculatedColumn object.
        /// </param>
        /// <param name="carbonObject">
        /// Carbon object that belongs to the CalculatedColumn instance.
        /// </param>
        /// <param name="filterProvider">
        /// Filter Provider in control of extraction of objects.
        /// </param>
        /// <param name="reporter">
        /// Progress reporter.
        /// </param>
        /// <param name="referenceResolver">
        /// Reference resolver that will be used to resolve references to other objects in Carbon.
        /// </param>
        /// <param name="itemIndex">
        /// Index of object relative to its container used in reporting.
        /// </param>
        /// <param name="itemsCount">
        /// Total number of objects contained by its container used in reporting.
        /// </param>
        /// <returns>
        /// A fully initialized ICarbonObject having extracted all values of AmoCalculatedColumn.
        /// </returns>
        public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            if ((carbonObject == null)) {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : TabularCalculatedColumn",(carbonObject.Parent == null) ? String.Empty : ((ICarbonObjectNameTree)(carbonObject.Parent)).ObjectName,((ICarbonObjectNameTree)(carbonObject)).ObjectName));
            Boolean cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel) {
                Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",((ICarbonObjectNameTree)(carbonObject)).ObjectName));
                return carbonObject;
            }
            //Alignment Property
            Extract(delegate() {ReadAlignment(originalObject,carbonObject,filterProvider);});
            //Annotations Property
            Extract(delegate() {ReadAnnotations(originalObject,carbonObject,filterProvider,reporter,referenceResolver);});
            //AttributeHierarchy Property
            Extract(delegate() {ReadAttributeHierarchy(originalObject,carbonObject,filterProvider,reporter,referenceResolver);});
            //DataCategory Property
            Extract(delegate() {ReadDataCategory(originalObject,carbonObject,filterProvider);});
            //DataType Property
            Extract(delegate() {ReadDataType(originalObject,carbonObject,filterProvider);});
            //Description Property
            Extract(delegate() {ReadDescription(originalObject,carbonObject,filterProvider);});
            //DisplayOrdinal Property
            Extract(delegate() {ReadDisplayOrdinal(originalObject,carbonObject,filterProvider);});
            //ErrorMessage Property
            Extract(delegate() {ReadErrorMessage(originalObject,carbonObject,filterProvider);});
            //Expression Property
            Extract(delegate() {ReadExpression(originalObject,carbonObject,filterProvider);});
            //FormatString Property
            Extract(delegate() {ReadFormatString(originalObject,carbonObject,filterProvider);});
            //IsAvailableInMDX Property
            Extract(delegate() {ReadIsAvailableInMDX(originalObject,carbonObject,filterProvider);});
            //IsDataTypeInferred Property
            Extract(delegate() {ReadIsDataTypeInferred(originalObject,carbonObject,filterProvider);});
            //IsDefaultImage Property
            Extract(delegate() {ReadIsDefaultImage(originalObject,carbonObject,filterProvider);});
            //IsDefaultLabel Property
            Extract(delegate() {ReadIsDefaultLabel(originalObject,carbonObject,filterProvider);});
            //IsHidden Property
            Extract(delegate() {ReadIsHidden(originalObject,carbonObject,filterProvider);});
            //IsKey Property
            Extract(delegate() {ReadIsKey(originalObject,carbonObject,filterProvider);});
            //IsNullable Property
            Extract(delegate() {ReadIsNullable(originalObject,carbonObject,filterProvider);});
            //IsRemoved Property
            Extract(delegate() {ReadIsRemoved(originalObject,carbonObject,filterProvider);});
            //IsUnique Property
            Extract(delegate() {ReadIsUnique(originalObject,carbonObject,filterProvider);});
            //KeepUniqueRows Property
            Extract(delegate() {ReadKeepUniqueRows(originalObject,carbonObject,filterProvider);});
            //ModifiedTime Property
            Extract(delegate() {ReadModifiedTime(originalObject,carbonObject,filterProvider);});
            //Name Property
            Extract(delegate() {ReadName(originalObject,carbonObject,filterProvider);});
            //ObjectType Property
            Extract(delegate() {ReadObjectType(originalObject,carbonObject,filterProvider);});
            //RefreshedTime Property
            Extract(delegate() {ReadRefreshedTime(originalObject,carbonObject,filterProvider);});
            //SourceProviderType Property
            Extract(delegate() {ReadSourceProviderType(originalObject,carbonObject,filterProvider);});
            //State Property
            Extract(delegate() {ReadState(originalObject,carbonObject,filterProvider);});
            //StructureModifiedTime Property
            Extract(delegate() {ReadStructureModifiedTime(originalObject,carbonObject,filterProvider);});
            //SummarizeBy Property
            Extract(delegate() {ReadSummarizeBy(originalObject,carbonObject,filterProvider);});
            //Table Property
            Extract(delegate() {ReadTable(originalObject,carbonObject,referenceResolver);});
            //TableDetailPosition Property
            Extract(delegate() {ReadTableDetailPosition(originalObject,carbonObject,filterProvider);});
            //Type Property
            Extract(delegate() {ReadType(originalObject,carbonObject,filterProvider);});
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",((ICarbonObjectNameTree)(carbonObject)).ObjectName));
            return carbonObject;
        }
        
        private static void ReadAlignment(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //Alignment Property
            AmoExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.Alignment>(carbonObject, "Alignment", delegate() { return originalObject.Alignment;}, filterProvider);
        }
        
        private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            //Annotations Property
            AmoExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(carbonObject, "Annotations", delegate() { return originalObject.Annotations;}, new CarbonConverter<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(AmoTabularColumnAnnotationCollection.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadAttributeHierarchy(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
            //AttributeHierarchy Property
            AmoExtractBase.CreateObject<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(carbonObject, "AttributeHierarchy", delegate() { return originalObject.AttributeHierarchy;}, new CarbonConverter<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(AmoTabularAttributeHierarchy.Read), filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadDataCategory(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //DataCategory Property
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "DataCategory", delegate() { return originalObject.DataCategory;}, filterProvider);
        }
        
        private static void ReadDataType(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //DataType Property
            AmoExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.DataType>(carbonObject, "DataType", delegate() { return originalObject.DataType;}, filterProvider);
        }
        
        private static void ReadDescription(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //Description Property
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "Description", delegate() { return originalObject.Description;}, filterProvider);
        }
        
        private static void ReadDisplayOrdinal(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //DisplayOrdinal Property
            AmoExtractBase.CreateProperty<System.Int32>(carbonObject, "DisplayOrdinal", delegate() { return originalObject.DisplayOrdinal;}, filterProvider);
        }
        
        private static void ReadErrorMessage(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //ErrorMessage Property
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "ErrorMessage", delegate() { return originalObject.ErrorMessage;}, filterProvider);
        }
        
        private static void ReadExpression(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //Expression Property
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "Expression", delegate() { return originalObject.Expression;}, filterProvider);
        }
        
        private static void ReadFormatString(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //FormatString Property
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "FormatString", delegate() { return originalObject.FormatString;}, filterProvider);
        }
        
        private static void ReadIsAvailableInMDX(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsAvailableInMDX Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsAvailableInMDX", delegate() { return originalObject.IsAvailableInMDX;}, filterProvider);
        }
        
        private static void ReadIsDataTypeInferred(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsDataTypeInferred Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsDataTypeInferred", delegate() { return originalObject.IsDataTypeInferred;}, filterProvider);
        }
        
        private static void ReadIsDefaultImage(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsDefaultImage Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsDefaultImage", delegate() { return originalObject.IsDefaultImage;}, filterProvider);
        }
        
        private static void ReadIsDefaultLabel(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsDefaultLabel Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsDefaultLabel", delegate() { return originalObject.IsDefaultLabel;}, filterProvider);
        }
        
        private static void ReadIsHidden(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsHidden Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsHidden", delegate() { return originalObject.IsHidden;}, filterProvider);
        }
        
        private static void ReadIsKey(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsKey Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsKey", delegate() { return originalObject.IsKey;}, filterProvider);
        }
        
        private static void ReadIsNullable(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsNullable Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsNullable", delegate() { return originalObject.IsNullable;}, filterProvider);
        }
        
        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsRemoved Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsRemoved", delegate() { return originalObject.IsRemoved;}, filterProvider);
        }
        
        private static void ReadIsUnique(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //IsUnique Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsUnique", delegate() { return originalObject.IsUnique;}, filterProvider);
        }
        
        private static void ReadKeepUniqueRows(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //KeepUniqueRows Property
            AmoExtractBase.CreateProperty<System.Boolean>(carbonObject, "KeepUniqueRows", delegate() { return originalObject.KeepUniqueRows;}, filterProvider);
        }
        
        private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //ModifiedTime Property
            AmoExtractBase.CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", delegate() { return originalObject.ModifiedTime;}, filterProvider);
        }
        
        private static void ReadName(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //Name Property
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "Name", delegate() { return originalObject.Name;}, filterProvider);
        }
        
        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //ObjectType Property
            AmoExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", delegate() { return originalObject.ObjectType;}, filterProvider);
        }
        
        private static void ReadRefreshedTime(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //RefreshedTime Property
            AmoExtractBase.CreateProperty<System.DateTime>(carbonObject, "RefreshedTime", delegate() { return originalObject.RefreshedTime;}, filterProvider);
        }
        
        private static void ReadSourceProviderType(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //SourceProviderType Property
            AmoExtractBase.CreateProperty<System.String>(carbonObject, "SourceProviderType", delegate() { return originalObject.SourceProviderType;}, filterProvider);
        }
        
        private static void ReadState(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //State Property
            AmoExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectState>(carbonObject, "State", delegate() { return originalObject.State;}, filterProvider);
        }
        
        private static void ReadStructureModifiedTime(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //StructureModifiedTime Property
            AmoExtractBase.CreateProperty<System.DateTime>(carbonObject, "StructureModifiedTime", delegate() { return originalObject.StructureModifiedTime;}, filterProvider);
        }
        
        private static void ReadSummarizeBy(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //SummarizeBy Property
            AmoExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.AggregateFunction>(carbonObject, "SummarizeBy", delegate() { return originalObject.SummarizeBy;}, filterProvider);
        }
        
        private static void ReadTable(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) {
            //Table Property
            AmoExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Table>(delegate() { return originalObject.Table;}, "Table", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadTableDetailPosition(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //TableDetailPosition Property
            AmoExtractBase.CreateProperty<System.Int32>(carbonObject, "TableDetailPosition", delegate() { return originalObject.TableDetailPosition;}, filterProvider);
        }
        
        private static void ReadType(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
            //Type Property
            AmoExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.ColumnType>(carbonObject, "Type", delegate() { return originalObject.Type;}, filterProvider);
        }
        
        /// <summary>
        /// Dynamic nodes reader for Microsoft.AnalysisServices.Tabular.CalculatedColumn.
        /// </summary>
        /// <param name="originalObject">
        /// Microsoft.AnalysisServices.Tabular.CalculatedColumn object.
        /// </param>
        /// <param name="parent">
        /// Carbon object that belongs to the Microsoft.AnalysisServices.Tabular.CalculatedColumn instance.
        /// </param>
        /// <param name="excludedTypeNames">
        /// Type collection containing object type names to filter.
        /// </param>
        /// <returns>
        /// List of dynamic child nodes.
        /// </returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames) {
            Boolean cancel = false;
            IList<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began reading dynamic children for object {0} : TabularCalculatedColumn", parent.ObjectName));
            if (cancel) {
                return nodes;
            }
            //Annotations Property
            Extract(delegate() {AmoTabularCalculatedColumn.BrowseAnnotations(originalObject,parent, excludedTypeNames, nodes);});
            //AttributeHierarchy Property
            Extract(delegate() {AmoTabularCalculatedColumn.BrowseAttributeHierarchy(originalObject,parent, excludedTypeNames, nodes);});
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished loading from dynamic object {0}",parent.ObjectName));
            return nodes;
        }
        
        private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AmoExtractBase.AddDynamicNode<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(parent, nodes,"Annotations", delegate() { return originalObject.Annotations;}, excludedTypeNames, new DynamicObjectReader<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(AmoTabularColumnAnnotationCollection.ReadDynamicNodes));
        }
        
        private static void BrowseAttributeHierarchy(Microsoft.AnalysisServices.Tabular.CalculatedColumn originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            AmoExtractBase.AddDynamicNode<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(parent, nodes,"AttributeHierarchy", delegate() { return originalObject.AttributeHierarchy;}, excludedTypeNames, new DynamicObjectReader<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(AmoTabularAttributeHierarchy.ReadDynamicNodes));
        }
    }
}
