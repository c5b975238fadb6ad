using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas2012.AmoExtract;
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {

	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoForeignKeyConstraint : AmoExtractBase
	{
        private static void PreProcessCarbonObject(ref System.Data.ForeignKeyConstraint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateDeferredReference(() => localObject.Table, "Table", "Direct", carbonObject, referenceResolver);
            ProviderExtractBase.CreateObject(carbonObject, "Columns", () => localObject.Columns, AmoDataColumnArray.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "AcceptRejectRule", () => localObject.AcceptRejectRule, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "DeleteRule", () => localObject.DeleteRule, filterProvider);
            ProviderExtractBase.CreateDeferredReference(() => localObject.RelatedTable, "RelatedTable", "Direct", carbonObject, referenceResolver);
            ProviderExtractBase.CreateObject(carbonObject, "RelatedColumns", () => localObject.RelatedColumns, AmoDataColumnArray.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "UpdateRule", () => localObject.UpdateRule, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "ConstraintName", () => localObject.ConstraintName, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "ExtendedProperties", () => localObject.ExtendedProperties, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);
            cancel = true;
        }

        public static ICarbonObject Read(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ForeignKeyConstraint", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }
            
            Extract(() => ReadAcceptRejectRule(originalObject, carbonObject, filterProvider));
            Extract(() => ReadConstraintName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDeleteRule(originalObject, carbonObject, filterProvider));
            Extract(() => ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadRelatedTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadUpdateRule(originalObject, carbonObject, filterProvider));
            

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAcceptRejectRule(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject, "AcceptRejectRule", () => localObject.AcceptRejectRule, filterProvider);
        }
        private static void ReadConstraintName(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject, "ConstraintName", () => localObject.ConstraintName, filterProvider);
        }
        private static void ReadDeleteRule(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject, "DeleteRule", () => localObject.DeleteRule, filterProvider);
        }
        private static void ReadExtendedProperties(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateObject(carbonObject, "ExtendedProperties", () => localObject.ExtendedProperties, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadRelatedTable(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateObject(carbonObject, "RelatedTable", () => localObject.RelatedTable, AmoDataTable.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadTable(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateObject(carbonObject, "Table", () => localObject.Table, AmoDataTable.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadUpdateRule(
            System.Data.ForeignKeyConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject, "UpdateRule", () => localObject.UpdateRule, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            System.Data.ForeignKeyConstraint originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ForeignKeyConstraint", parent.ObjectName));

            Extract(() => BrowseTable(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseRelatedTable(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes));
                        
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseTable(
            System.Data.ForeignKeyConstraint originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Table", () => localObject.Table, excludedTypeNames, AmoDataTable.ReadDynamicNodes);
        }
        private static void BrowseRelatedTable(
            System.Data.ForeignKeyConstraint originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.AddDynamicNode(parent, nodes, "RelatedTable", () => localObject.RelatedTable, excludedTypeNames, AmoDataTable.ReadDynamicNodes);
        }
        private static void BrowseExtendedProperties(
            System.Data.ForeignKeyConstraint originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            System.Data.ForeignKeyConstraint localObject = originalObject;
            ProviderExtractBase.AddDynamicNode(parent, nodes, "ExtendedProperties", () => localObject.ExtendedProperties, excludedTypeNames, AmoPropertyCollection.ReadDynamicNodes);
        }
    }
}
