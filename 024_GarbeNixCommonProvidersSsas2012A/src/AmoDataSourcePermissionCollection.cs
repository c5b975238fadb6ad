using System;
using System.CodeDom.Compiler;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataSourcePermissionCollection: AmoExtractBase
    {
        public static ICarbonObject Read(DataSourcePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
		    Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSourcePermissionCollection", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadCount(DataSourcePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        
        private static void ReadIsFixedSize(DataSourcePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
        
        private static void ReadIsReadOnly(DataSourcePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        
        private static void ReadIsSynchronized(DataSourcePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
        
        private static void ReadItem(DataSourcePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<DataSourcePermission>(originalObject, carbonObject, AmoDataSourcePermission.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataSourcePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool hasDynamicChildren = true;
            var nodes = new List<DynamicCarbonObjectNode>();

		    Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataSourcePermissionCollection", parent.ObjectName));
            if (!hasDynamicChildren)
                return nodes;

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes)
                          );
		    Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(DataSourcePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<DataSourcePermission>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoDataSourcePermission.ReadDynamicNodes);
        }
    }
}
