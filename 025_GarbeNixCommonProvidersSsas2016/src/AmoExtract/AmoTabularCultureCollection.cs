namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.ComponentModel.Composition;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularCultureCollection : AmoExtractBase
    {
        public static ICarbonObject Read(CultureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularCultureCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            // Read data into the output
			Extract(() => { ReadCount(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadIsReadOnly(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });


            // Return the new object
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
		private static void ReadCount(CultureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}
		private static void ReadIsReadOnly(CultureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}
		private static void ReadItem(CultureCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
            int ItemIndex = 0;
			CreateCollection(originalObject, carbonObject, AmoTabularCulture.Read, (item) => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CultureCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var addNodes = true;

            // Create the output list of dynamic nodes
            var nodes = new List<DynamicCarbonObjectNode>();

            // Read data into the output		
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularCultureCollection", parent.ObjectName));

            if (!addNodes)
            {
                return nodes;
            }
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            // Return the new list of dynamic nodes
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
		private static void BrowseItem(CultureCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
            var ItemIndex = 0;
			AddDynamicCollectionNodes(originalObject, parent, nodes, (item) => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoTabularCulture.ReadDynamicNodes);
		}
	}
}
