namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;

    using GarbeNix.CarbonFramework.Providers;

    using GarbeNix.CarbonFramework;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataColumnCollection : AmoExtractBase
    {

        public static ICarbonObject Read(System.Data.DataColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataColumnCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadCount (originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly (originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized (originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem (originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

		private static void ReadCount (System.Data.DataColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "Count", () => originalObject.Count, filterProvider);
		}
		
		private static void ReadIsReadOnly (System.Data.DataColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}
		
		private static void ReadIsSynchronized (System.Data.DataColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty (carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}
		
		private static void ReadItem (System.Data.DataColumnCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateCollection<System.Data.DataColumn> (originalObject, carbonObject, AmoDataColumn.Read, item => item.ColumnName, filterProvider, reporter, 
				referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(System.Data.DataColumnCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool DoExtract = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataColumnCollection", parent.ObjectName));

			if (!DoExtract)
			{
				return nodes;
			}
			
			Extract(() => BrowseItem (originalObject, parent, excludedTypeNames, nodes));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			
			return nodes;
		}
		
		private static void BrowseItem (System.Data.DataColumnCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes<System.Data.DataColumn> (originalObject, parent, nodes, item => item.ColumnName, excludedTypeNames, AmoDataColumn.ReadDynamicNodes);
		}
	}
}
