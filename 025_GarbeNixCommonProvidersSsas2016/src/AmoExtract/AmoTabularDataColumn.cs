#pragma warning disable 1591

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System.CodeDom.Compiler;
    using System.Globalization;
    
    using Microsoft.AnalysisServices.Tabular;
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularDataColumn : AmoExtractBase
    {
    
        private static void ReadSortByColumn(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "SortByColumnName", () => originalObject.SortByColumn.Name, filterProvider);
            CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Column>(() => originalObject.SortByColumn, "SortByColumn", "Direct", carbonObject, referenceResolver);
        }
        
        private static void PreProcessCarbonObject(ref Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            ReadSortByColumn(originalObject, carbonObject, referenceResolver, filterProvider);
        }
        
        public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularDataColumn", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            
            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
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
            Extract(() => ReadSourceColumn(originalObject, carbonObject, filterProvider)); 
            Extract(() => ReadSourceProviderType(originalObject, carbonObject, filterProvider)); 
            Extract(() => ReadState(originalObject, carbonObject, filterProvider)); 
            Extract(() => ReadStructureModifiedTime(originalObject, carbonObject, filterProvider)); 
            Extract(() => ReadSummarizeBy(originalObject, carbonObject, filterProvider)); 
            Extract(() => ReadTable(originalObject, carbonObject, referenceResolver)); 
            Extract(() => ReadTableDetailPosition(originalObject, carbonObject, filterProvider)); 
            Extract(() => ReadType(originalObject, carbonObject, filterProvider)); 
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        
        private static void ReadAlignment(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.Alignment>(carbonObject, "Alignment", () => originalObject.Alignment, filterProvider);
        }
        
        private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularColumnAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadAttributeHierarchy(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(carbonObject, "AttributeHierarchy", () => originalObject.AttributeHierarchy, AmoTabularAttributeHierarchy.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadDataCategory(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "DataCategory", () => originalObject.DataCategory, filterProvider);
        }
        
        private static void ReadDataType(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.DataType>(carbonObject, "DataType", () => originalObject.DataType, filterProvider);
        }
        
        private static void ReadDescription(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        
        private static void ReadDisplayOrdinal(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "DisplayOrdinal", () => originalObject.DisplayOrdinal, filterProvider);
        }
        
        private static void ReadErrorMessage(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "ErrorMessage", () => originalObject.ErrorMessage, filterProvider);
        }
        
        private static void ReadFormatString(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "FormatString", () => originalObject.FormatString, filterProvider);
        }
        
        private static void ReadIsAvailableInMDX(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsAvailableInMDX", () => originalObject.IsAvailableInMDX, filterProvider);
        }
        
        private static void ReadIsDefaultImage(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsDefaultImage", () => originalObject.IsDefaultImage, filterProvider);
        }
        
        private static void ReadIsDefaultLabel(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsDefaultLabel", () => originalObject.IsDefaultLabel, filterProvider);
        }
        
        private static void ReadIsHidden(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsHidden", () => originalObject.IsHidden, filterProvider);
        }
        
        private static void ReadIsKey(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsKey", () => originalObject.IsKey, filterProvider);
        }
        
        private static void ReadIsNullable(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsNullable", () => originalObject.IsNullable, filterProvider);
        }
        
        private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        
        private static void ReadIsUnique(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsUnique", () => originalObject.IsUnique, filterProvider);
        }
        
        private static void ReadKeepUniqueRows(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "KeepUniqueRows", () => originalObject.KeepUniqueRows, filterProvider);
        }
        
        private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }
        
        private static void ReadName(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        
        private static void ReadRefreshedTime(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "RefreshedTime", () => originalObject.RefreshedTime, filterProvider);
        }
        
        private static void ReadSourceColumn(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "SourceColumn", () => originalObject.SourceColumn, filterProvider);
        }
        
        private static void ReadSourceProviderType(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "SourceProviderType", () => originalObject.SourceProviderType, filterProvider);
        }
        
        private static void ReadState(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectState>(carbonObject, "State", () => originalObject.State, filterProvider);
        }
        
        private static void ReadStructureModifiedTime(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "StructureModifiedTime", () => originalObject.StructureModifiedTime, filterProvider);
        }
        
        private static void ReadSummarizeBy(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.AggregateFunction>(carbonObject, "SummarizeBy", () => originalObject.SummarizeBy, filterProvider);
        }
        
        private static void ReadTable(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Microsoft.AnalysisServices.Tabular.Table>(() => originalObject.Table, "Table", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadTableDetailPosition(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "TableDetailPosition", () => originalObject.TableDetailPosition, filterProvider);
        }
        
        private static void ReadType(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ColumnType>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }
        
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool rethrowException = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularDataColumn", parent.ObjectName));
            
            if (!rethrowException)
            {
                return nodes;
            }
            
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes)); 
            Extract(() => BrowseAttributeHierarchy(originalObject, parent, excludedTypeNames, nodes)); 
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.ColumnAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularColumnAnnotationCollection.ReadDynamicNodes);
        }
        
        private static void BrowseAttributeHierarchy(Microsoft.AnalysisServices.Tabular.DataColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.AttributeHierarchy>(parent, nodes, "AttributeHierarchy", () => originalObject.AttributeHierarchy, excludedTypeNames, AmoTabularAttributeHierarchy.ReadDynamicNodes);
        }
    }
}
