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
    public class AmoMiningStructurePermissionCollection: AmoExtractBase
    {
        public static ICarbonObject Read(MiningStructurePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
		    Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MiningStructurePermissionCollection", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadCount(MiningStructurePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }
        
        private static void ReadIsFixedSize(MiningStructurePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
        
        private static void ReadIsReadOnly(MiningStructurePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        
        private static void ReadIsSynchronized(MiningStructurePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
        
        private static void ReadItem(MiningStructurePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<MiningStructurePermission>(originalObject, carbonObject, AmoMiningStructurePermission.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(MiningStructurePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            const bool hasDynamicChildren = true;
            var nodes = new List<DynamicCarbonObjectNode>();

		    Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MiningStructurePermissionCollection", parent.ObjectName));
            if (!hasDynamicChildren)
                return nodes;

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes)
                          );
		    Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(MiningStructurePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<MiningStructurePermission>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoMiningStructurePermission.ReadDynamicNodes);
        }
    }
}
