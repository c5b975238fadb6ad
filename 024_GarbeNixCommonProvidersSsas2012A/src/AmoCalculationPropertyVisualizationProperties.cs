namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    using Microsoft.AnalysisServices;

    using GarbeNix.Common.Providers.Ssas;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCalculationPropertyVisualizationProperties
        : AmoExtractBase
    {
        public static ICarbonObject Read(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CalculationPropertyVisualizationProperties", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            Extract(delegate { ReadAlignment(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadContextualNameRule(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadDefaultDetailsPosition(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadFolderPosition(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadIsDefaultMeasure(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadIsFolderDefault(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadIsRightToLeft(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadIsSimpleMeasure(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadSortDirection(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadSortPropertiesPosition(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadUnits(originalObject, carbonObject, filterProvider); });
            Extract(delegate { ReadWidth(originalObject, carbonObject, filterProvider); });

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }

        private static void ReadAlignment(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Alignment>(carbonObject, "Alignment", () => originalObject.Alignment, filterProvider);
        }

        private static void ReadContextualNameRule(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ContextualNameRule>(carbonObject, "ContextualNameRule", () => originalObject.ContextualNameRule, filterProvider);
        }

        private static void ReadDefaultDetailsPosition(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "DefaultDetailsPosition", () => originalObject.DefaultDetailsPosition, filterProvider);
        }

        private static void ReadFolderPosition(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "FolderPosition", () => originalObject.FolderPosition, filterProvider);
        }

        private static void ReadIsDefaultMeasure(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsDefaultMeasure", () => originalObject.IsDefaultMeasure, filterProvider);
        }

        private static void ReadIsFolderDefault(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsFolderDefault", () => originalObject.IsFolderDefault, filterProvider);
        }

        private static void ReadIsRightToLeft(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsRightToLeft", () => originalObject.IsRightToLeft, filterProvider);
        }

        private static void ReadIsSimpleMeasure(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsSimpleMeasure", () => originalObject.IsSimpleMeasure, filterProvider);
        }

        private static void ReadSortDirection(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<SortDirection>(carbonObject, "SortDirection", () => originalObject.SortDirection, filterProvider);
        }

        private static void ReadSortPropertiesPosition(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "SortPropertiesPosition", () => originalObject.SortPropertiesPosition, filterProvider);
        }

        private static void ReadUnits(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "Units", () => originalObject.Units, filterProvider);
        }

        private static void ReadWidth(CalculationPropertyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "Width", () => originalObject.Width, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CalculationPropertyVisualizationProperties originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CalculationPropertyVisualizationProperties", parent.ObjectName));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
    }
}
