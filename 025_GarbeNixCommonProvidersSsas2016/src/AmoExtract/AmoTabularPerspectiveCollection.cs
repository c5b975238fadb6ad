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
    public class AmoTabularPerspectiveCollection : AmoExtractBase
    {
        public static ICarbonObject Read(PerspectiveCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            // Read data into the output
			Extract(() => { ReadCount(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadIsReadOnly(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });


            // Return the new object
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
		private static void ReadCount(PerspectiveCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}
		private static void ReadIsReadOnly(PerspectiveCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}
		private static void ReadItem(PerspectiveCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateCollection(originalObject, carbonObject, AmoTabularPerspective.Read, (item) => item.Name, filterProvider, reporter, referenceResolver);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var addNodes = true;

            // Create the output list of dynamic nodes
            var nodes = new List<DynamicCarbonObjectNode>();

            // Read data into the output		
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveCollection", parent.ObjectName));

            if (!addNodes)
            {
                return nodes;
            }
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            // Return the new list of dynamic nodes
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
		private static void BrowseItem(PerspectiveCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes(originalObject, parent, nodes, (item) => item.Name, excludedTypeNames, AmoTabularPerspective.ReadDynamicNodes);
		}
	}
}
