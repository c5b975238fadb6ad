using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.CodeDom.Compiler;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataSourceCollection : AmoExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.DataSourceCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSourceCollection",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

	      Extract(() =>
	      {
	        ReadCount(originalObject, carbonObject, filterProvider);
	      });
	      Extract(() =>
	      {
	        ReadIsFixedSize(originalObject, carbonObject, filterProvider);
	      });
	      Extract(() =>
	      {
	        ReadIsReadOnly(originalObject, carbonObject, filterProvider);
	      });
	      Extract(() =>
	      {
	        ReadIsSynchronized(originalObject, carbonObject, filterProvider);
	      });
	        Extract(() =>
	        {
	            ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
	        });

      Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

      return carbonObject;
        }

	    private static void ReadCount(Microsoft.AnalysisServices.DataSourceCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider  filterProvider)
	    {
	    	CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
	    }
        private static void ReadIsFixedSize(Microsoft.AnalysisServices.DataSourceCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider  filterProvider)
        {
        	CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }
        private static void ReadIsReadOnly(Microsoft.AnalysisServices.DataSourceCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider  filterProvider)
        {
        	CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        private static void ReadIsSynchronized(Microsoft.AnalysisServices.DataSourceCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider  filterProvider)
        {
        	CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }
        private static void ReadItem(Microsoft.AnalysisServices.DataSourceCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<DataSource>(originalObject, carbonObject, AmoDataSource.Read, x => x.Name, filterProvider, reporter, referenceResolver);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.DataSourceCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
  		  bool IsLeaf = false;
        List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

        Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataSourceCollection",parent.ObjectName));
        if(IsLeaf){return nodes;}

            Extract(() =>
            {
                BrowseItem(originalObject, parent, excludedTypeNames, nodes);
            });

        Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}",parent.ObjectName));
            return nodes;
        }
        private static void BrowseItem(Microsoft.AnalysisServices.DataSourceCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<DataSource>(originalObject, parent, nodes, x => x.Name, excludedTypeNames, AmoDataSource.ReadDynamicNodes);
        }
    }
}
