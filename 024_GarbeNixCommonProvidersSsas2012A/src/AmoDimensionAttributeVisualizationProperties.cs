namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using GarbeNix.Common.Providers.Ssas;
    using System.CodeDom.Compiler;

    /// <summary>
    /// Represents a class for Reading a AmoDimensionAttributeVisualizationProperties CarbonObject from a AmoDimensionAttributeVisualizationProperties object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDimensionAttributeVisualizationProperties : AmoExtractBase
    {
        /// <summary>
        /// Read AMO object to a DimensionAttributeVisualizationProperties CarbonObject
        /// </summary>
        /// <param name="originalObject">AMO Object for extraction</param>
        /// <param name="carbonObject">Carbon Object to keep extracted data</param>
        /// <param name="filterProvider">Filter to skip properties</param>
        /// <param name="reporter">Progress reporter to update the UI</param>
        /// <param name="referenceResolver"> Object instance location for the resultant AMO object after extraction</param>
        /// <param name="itemIndex"> Current item no. in the list of similar items</param>
        /// <param name="itemsCount"> Total similar item count</param>
        public static ICarbonObject Read(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DimensionAttributeVisualizationProperties", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
            Extract(() => ReadAlignment(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCommonIdentifierPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadContextualNameRule(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDefaultAggregateFunction(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDefaultDetailsPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayKeyPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFolderPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsDefaultImage(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFolderDefault(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRightToLeft(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSortDirection(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSortPropertiesPosition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadUnits(originalObject, carbonObject, filterProvider));
            Extract(() => ReadWidth(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadAlignment(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Alignment>(carbonObject, "Alignment", () => { return originalObject.Alignment; }, filterProvider);
        }

        private static void ReadCommonIdentifierPosition(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "CommonIdentifierPosition", () => { return originalObject.CommonIdentifierPosition; }, filterProvider);
        }

        private static void ReadContextualNameRule(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ContextualNameRule>(carbonObject, "ContextualNameRule", () => { return originalObject.ContextualNameRule; }, filterProvider);
        }

        private static void ReadDefaultAggregateFunction(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DefaultAggregateFunction>(carbonObject, "DefaultAggregateFunction", () => { return originalObject.DefaultAggregateFunction; }, filterProvider);
        }

        private static void ReadDefaultDetailsPosition(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "DefaultDetailsPosition", () => { return originalObject.DefaultDetailsPosition; }, filterProvider);
        }

        private static void ReadDisplayKeyPosition(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "DisplayKeyPosition", () => { return originalObject.DisplayKeyPosition; }, filterProvider);
        }

        private static void ReadFolderPosition(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "FolderPosition", () => { return originalObject.FolderPosition; }, filterProvider);
        }

        private static void ReadIsDefaultImage(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsDefaultImage", () => { return originalObject.IsDefaultImage; }, filterProvider);
        }

        private static void ReadIsFolderDefault(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsFolderDefault", () => { return originalObject.IsFolderDefault; }, filterProvider);
        }

        private static void ReadIsRightToLeft(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRightToLeft", () => { return originalObject.IsRightToLeft; }, filterProvider);
        }

        private static void ReadSortDirection(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<SortDirection>(carbonObject, "SortDirection", () => { return originalObject.SortDirection; }, filterProvider);
        }

        private static void ReadSortPropertiesPosition(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "SortPropertiesPosition", () => { return originalObject.SortPropertiesPosition; }, filterProvider);
        }

        private static void ReadUnits(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Units", () => { return originalObject.Units; }, filterProvider);
        }

        private static void ReadWidth(DimensionAttributeVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<int>(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider);
        }

        /// <summary>
        /// Generates the dynamic child nodes for a DimensionAttributeVisualizationProperties object.
        /// </summary>
        /// <param name="originalObject">The original AMO object.</param>
        /// <param name="parent">Indicates the parent node to be used as a base for the dynamic nodes.</param>
        /// <param name="excludedTypeNames">Indiciates the nodes to ignore if they appear</param>
        /// <returns>A list of DynamicCarbonObjectNodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DimensionAttributeVisualizationProperties originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DimensionAttributeVisualizationProperties", parent.ObjectName));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
    }
}
