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
	public class AmoUniqueConstraint : AmoExtractBase
	{
        private static void PreProcessCarbonObject(ref System.Data.UniqueConstraint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            System.Data.UniqueConstraint localObject = originalObject;
            
            ProviderExtractBase.CreateProperty(carbonObject, "IsPrimaryKey", () => localObject.IsPrimaryKey, filterProvider);
            ProviderExtractBase.CreateDeferredReference(() => localObject.Table, "Table", "Direct", carbonObject, referenceResolver);
            ProviderExtractBase.CreateObject(carbonObject, "Columns", () => localObject.Columns, AmoDataColumnArray.Read, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
            ProviderExtractBase.CreateProperty(carbonObject, "ConstraintName", () => localObject.ConstraintName, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "ExtendedProperties", () => localObject.ExtendedProperties, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);
            cancel = true;
        }

        public static ICarbonObject Read(
            System.Data.UniqueConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : UniqueConstraint", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }
            
            Extract(() => ReadConstraintName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadIsPrimaryKey(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadConstraintName(
            System.Data.UniqueConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            System.Data.UniqueConstraint localObject = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject, "ConstraintName", () => localObject.ConstraintName, filterProvider);
        }
        private static void ReadExtendedProperties(
            System.Data.UniqueConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            System.Data.UniqueConstraint localObject = originalObject;
            ProviderExtractBase.CreateObject(carbonObject, "ExtendedProperties", () => localObject.ExtendedProperties, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadIsPrimaryKey(
            System.Data.UniqueConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            System.Data.UniqueConstraint localObject = originalObject;
            ProviderExtractBase.CreateProperty(carbonObject, "IsPrimaryKey", () => localObject.IsPrimaryKey, filterProvider);
        }
        private static void ReadTable(
            System.Data.UniqueConstraint originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            System.Data.UniqueConstraint localObject = originalObject;
            ProviderExtractBase.CreateObject(carbonObject, "Table", () => localObject.Table, AmoDataTable.Read, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            System.Data.UniqueConstraint originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : UniqueConstraint", parent.ObjectName));

            Extract(() => BrowseTable(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes));
                        
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseTable(
            System.Data.UniqueConstraint originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            System.Data.UniqueConstraint localObject = originalObject;
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Table", () => localObject.Table, excludedTypeNames, AmoDataTable.ReadDynamicNodes);
        }
        private static void BrowseExtendedProperties(
            System.Data.UniqueConstraint originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            System.Data.UniqueConstraint localObject = originalObject;
            ProviderExtractBase.AddDynamicNode(parent, nodes, "ExtendedProperties", () => localObject.ExtendedProperties, excludedTypeNames, AmoPropertyCollection.ReadDynamicNodes);
        }
    }
}
