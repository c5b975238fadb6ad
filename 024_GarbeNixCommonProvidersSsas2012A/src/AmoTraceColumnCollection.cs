namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// Provides functionality for a <see cref="Microsoft.AnalysisServices.TraceColumnCollection"/> object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTraceColumnCollection: AmoExtractBase
    {
        /// <summary>
        /// Extracts a <see cref="Microsoft.AnalysisServices.TraceColumnCollection"/> object from a <see cref="Microsoft.AnalysisServices.TraceColumnCollection"/> object.
        /// </summary>
        /// <param name="originalObject">Type <see cref="Microsoft.AnalysisServices.TraceColumnCollection"/>.</param>
        /// <param name="carbonObject">The object that receives the extracted properties.</param>
        /// <param name="filterProvider">Used to filter out properties.</param>
        /// <param name="reporter">The progress reporter to update.</param>
        /// <param name="referenceResolver">Resolves references between objects.</param>
        /// <param name="itemIndex">Indicates the index of the current item being extracted.</param>
        /// <param name="itemsCount">Indicates the total count of items being extracted.</param>
        /// <returns>Type <see cref="GarbeNix.CarbonFramework.ICarbonObject"/>.</returns>
        [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.TraceColumnCollection  originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new System.ArgumentNullException("carbonObject");

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TraceColumnCollection",(carbonObject.Parent == null)? string.Empty : carbonObject.Parent.ObjectName , carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        /// <summary>
        /// Read Count.
        /// </summary>
        [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
        private static void ReadCount(Microsoft.AnalysisServices.TraceColumnCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        /// <summary>
        /// Read Item.
        /// </summary>
        [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
        private static void ReadItem(Microsoft.AnalysisServices.TraceColumnCollection originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject)
        {
            int x = 0;

            var Subelement = new CarbonObject("Item", typeof(Microsoft.AnalysisServices.TraceColumn));
            carbonObject.Add(Subelement);
            foreach (object Val in originalObject)
            {
                x++;
                Subelement.Properties.Set(new CarbonProperty(
                    string.Format(CultureInfo.CurrentCulture, "Item Value {0}", x),
                    typeof(Microsoft.AnalysisServices.TraceColumn),
                    Convert.ToString(Val, CultureInfo.CurrentCulture)));
            }
        }

        /// <summary>
        /// Extracts the dynamic child nodes from a Microsoft.AnalysisServices.TraceColumnCollection object.
        /// </summary>
        /// <param name="originalObject">Type <see cref="Microsoft.AnalysisServices.TraceColumnCollection"/>.</param>
        /// <param name="parent">The parent dynamic node.</param>
        /// <param name="excludedTypeNames">Excluded type names.</param>
        /// <returns>Type <see cref="System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode>"/>.</returns>
        [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.TraceColumnCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool HasDynamicChildren = true;

            List<DynamicCarbonObjectNode> Nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TraceColumnCollection", parent.ObjectName));

            if (!HasDynamicChildren)
                return Nodes;

            Extract(() => BrowseItem(parent, Nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return Nodes;
        }

        /// <summary>
        /// Browses the Microsoft.AnalysisServices.TraceColumnCollection Item items for dynamic child nodes.
        /// </summary>
        /// <param name="parent">The parent dynamic node.</param>
        /// <param name="nodes">Type <see cref="System.Collections.IList<DynamicCarbonObjectNode>"/>.</param>
        [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
        private static void BrowseItem(DynamicCarbonObjectNode parent, IList<DynamicCarbonObjectNode> nodes)
        {
           nodes.Add(new DynamicCarbonObjectNode("Item", typeof(Microsoft.AnalysisServices.TraceColumn), parent, false, (node, types) => Enumerable.Empty<DynamicCarbonObjectNode>()));
        }
    }
}
