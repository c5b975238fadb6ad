namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularPerspectiveTableCollection : AmoExtractBase
    {
        public static ICarbonObject Read(PerspectiveTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveTableCollection", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree) carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree) carbonObject).ObjectName)); 
		    
            #region Extract Actions 
		    
            Extract(
                () =>
                    {
                        ReadCount(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadIsReadOnly(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
                    });
		    
            #endregion Extract Actions
            Logger.Info(string.Format( CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree) carbonObject).ObjectName));
            return carbonObject;
        }
        #region Read Definitions
        
        private static void ReadCount(PerspectiveTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(
                carbonObject,
                "Count",
                () =>
                    {
                        return originalObject.Count;
                    }, filterProvider);
        }
        
        private static void ReadIsReadOnly(PerspectiveTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(
                carbonObject,
                "IsReadOnly",
                () =>
                    {
                        return originalObject.IsReadOnly;
                    }, filterProvider);
        }
        
        private static void ReadItem(PerspectiveTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection(originalObject, carbonObject, AmoTabularPerspectiveTable.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }
        #endregion Read Definitions
        #region Dynamic Read Definitions
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveTableCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool conditionalResults = (true);
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveTableCollection", parent.ObjectName));
            if (!conditionalResults)
			{
				return nodes;
			}
			#region Extract Actions
			
			Extract(
                        () =>
                            {
						        BrowseItem(originalObject, parent, excludedTypeNames, nodes);
                            });
			#endregion Extract Actions
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
		}
		
		private static void BrowseItem(PerspectiveTableCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularPerspectiveTable.ReadDynamicNodes);
		}
        #endregion DynamicReadDefinitions
    }
}
