using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
	public class AmoMiningStructureColumnCollection:AmoExtractBase
	{
		public static ICarbonObject Read(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if(carbonObject == null)
			{
                throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MiningStructureColumnCollection", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
		}

		private static void ReadCount(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}
		
		private static void ReadIsFixedSize(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
            CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
		}
		
		private static void ReadIsReadOnly(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}
		
		private static void ReadIsSynchronized(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
            CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}
		
		private static void ReadItem(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
            CreateCollection<MiningStructureColumn>(originalObject, carbonObject, AmoMiningStructureColumn.Read, item => item.Name, filterProvider, reporter, referenceResolver);
		}

	public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
		{
			var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MiningStructureColumnCollection", parent.ObjectName));

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void  BrowseItem(Microsoft.AnalysisServices.MiningStructureColumnCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes<MiningStructureColumn>(
				originalObject,
				parent,
				nodes,
				item => item.Name,
				excludedTypeNames,
				AmoMiningStructureColumn.ReadDynamicNodes);
		}
		
	}
}
