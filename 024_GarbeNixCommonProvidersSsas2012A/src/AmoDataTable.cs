using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataTable : AmoExtractBase
    {
        private static void PreProcessCarbonObject(ref DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            var localObject = originalObject;

            CreateProperty(carbonObject, "CaseSensitive", () => localObject.CaseSensitive, filterProvider);
            CreateProperty(carbonObject, "IsInitialized", () => localObject.IsInitialized, filterProvider);
            CreateProperty(carbonObject, "RemotingFormat", () => localObject.RemotingFormat, filterProvider);
            CreateObject(carbonObject, "ChildRelations", () => localObject.ChildRelations, AmoDataRelationCollection.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "Columns", () => localObject.Columns, AmoDataColumnCollection.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "Constraints", () => localObject.Constraints, AmoConstraintCollection.Read, filterProvider, reporter, referenceResolver);
            CreateDeferredReference(() => localObject.DataSet, "DataSet", "Direct", carbonObject, referenceResolver);
            CreateProperty(carbonObject, "DisplayExpression", () => localObject.DisplayExpression, filterProvider);
            CreateObject(carbonObject, "ExtendedProperties", () => localObject.ExtendedProperties, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "HasErrors", () => localObject.HasErrors, filterProvider);
            CreateProperty(carbonObject, "MinimumCapacity", () => localObject.MinimumCapacity, filterProvider);
            CreateObject(carbonObject, "ParentRelations", () => localObject.ParentRelations, AmoDataRelationCollection.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "TableName", () => localObject.TableName, filterProvider);
            CreateProperty(carbonObject, "Namespace", () => localObject.Namespace, filterProvider);
            CreateProperty(carbonObject, "Prefix", () => localObject.Prefix, filterProvider);
            CreateProperty(carbonObject, "DesignMode", () => localObject.DesignMode, filterProvider);

            cancel = true;
        }

        public static ICarbonObject Read(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (null == carbonObject) { throw new ArgumentNullException("carbonObject"); }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataTable", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            var cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
                return carbonObject;
            }

            Extract(() => ReadCaseSensitive(originalObject, carbonObject, filterProvider));
            Extract(() => ReadChildRelations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadConstraints(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDataSet(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDefaultView(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDesignMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayExpression(originalObject, carbonObject, filterProvider));
            Extract(() => ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadHasErrors(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsInitialized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLocale(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadMinimumCapacity(originalObject, carbonObject, filterProvider));
            Extract(() => ReadNamespace(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentRelations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadPrefix(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRemotingFormat(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRows(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadTableName(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadCaseSensitive(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CaseSensitive", () => originalObject.CaseSensitive, filterProvider);
        }

        private static void ReadChildRelations(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ChildRelations", () => originalObject.ChildRelations, AmoDataRelationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadColumns(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Columns", () => originalObject.Columns, AmoDataColumnCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadConstraints(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Constraints", () => originalObject.Constraints, AmoConstraintCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDataSet(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "DataSet", () => originalObject.DataSet, AmoDataSet.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDefaultView(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "DefaultView", () => originalObject.DefaultView, AmoDataView.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDesignMode(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DesignMode", () => originalObject.DesignMode, filterProvider);
        }

        private static void ReadDisplayExpression(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DisplayExpression", () => originalObject.DisplayExpression, filterProvider);
        }

        private static void ReadExtendedProperties(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ExtendedProperties", () => originalObject.ExtendedProperties, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadHasErrors(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "HasErrors", () => originalObject.HasErrors, filterProvider);
        }

        private static void ReadIsInitialized(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsInitialized", () => originalObject.IsInitialized, filterProvider);
        }

        private static void ReadLocale(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Locale", () => originalObject.Locale, AmoCultureInfo.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadMinimumCapacity(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "MinimumCapacity", () => originalObject.MinimumCapacity, filterProvider);
        }

        private static void ReadNamespace(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Namespace", () => originalObject.Namespace, filterProvider);
        }

        private static void ReadParentRelations(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ParentRelations", () => originalObject.ParentRelations, AmoDataRelationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadPrefix(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Prefix", () => originalObject.Prefix, filterProvider);
        }

        private static void ReadRemotingFormat(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "RemotingFormat", () => originalObject.RemotingFormat, filterProvider);
        }

        private static void ReadRows(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Rows", () => originalObject.Rows, AmoDataRowCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadTableName(DataTable originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "TableName", () => originalObject.TableName, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataTable", parent.ObjectName));

            Extract(() => BrowseChildRelations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseColumns(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseConstraints(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDataSet(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDefaultView(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseLocale(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseParentRelations(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseRows(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseChildRelations(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ChildRelations", () => originalObject.ChildRelations, excludedTypeNames, AmoDataRelationCollection.ReadDynamicNodes);
        }

        private static void BrowseColumns(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Columns", () => originalObject.Columns, excludedTypeNames, AmoDataColumnCollection.ReadDynamicNodes);
        }

        private static void BrowseConstraints(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Constraints", () => originalObject.Constraints, excludedTypeNames, AmoConstraintCollection.ReadDynamicNodes);
        }

        private static void BrowseDataSet(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "DataSet", () => originalObject.DataSet, excludedTypeNames, AmoDataSet.ReadDynamicNodes);
        }

        private static void BrowseDefaultView(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "DefaultView", () => originalObject.DefaultView, excludedTypeNames, AmoDataView.ReadDynamicNodes);
        }

        private static void BrowseExtendedProperties(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ExtendedProperties", () => originalObject.ExtendedProperties, excludedTypeNames, AmoPropertyCollection.ReadDynamicNodes);
        }

        private static void BrowseLocale(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Locale", () => originalObject.Locale, excludedTypeNames, AmoCultureInfo.ReadDynamicNodes);
        }

        private static void BrowseParentRelations(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ParentRelations", () => originalObject.ParentRelations, excludedTypeNames, AmoDataRelationCollection.ReadDynamicNodes);
        }

        private static void BrowseRows(DataTable originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Rows", () => originalObject.Rows, excludedTypeNames, AmoDataRowCollection.ReadDynamicNodes);
        }
    }
}
