namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssas;

    #endregion

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCubeDimensionBinding : AmoExtractBase
    {
        public static ICarbonObject Read(Microsoft.AnalysisServices.CubeDimensionBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CubeDimensionBinding", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadCubeDimensionID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCubeID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataSourceID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFilter(originalObject, carbonObject, filterProvider));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadCubeDimensionID(Microsoft.AnalysisServices.CubeDimensionBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "CubeDimensionID", () => originalObject.CubeDimensionID,
                filterProvider);
        }

        private static void ReadCubeID(Microsoft.AnalysisServices.CubeDimensionBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "CubeID", () => originalObject.CubeID,
                filterProvider);
        }

        private static void ReadDataSourceID(Microsoft.AnalysisServices.CubeDimensionBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "DataSourceID", () => originalObject.DataSourceID,
                filterProvider);
        }

        private static void ReadFilter(Microsoft.AnalysisServices.CubeDimensionBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Filter", () => originalObject.Filter,
                filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.CubeDimensionBinding originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            Boolean shouldContinue = true;
            var dynamicNodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CubeDimensionBinding", parent.ObjectName));
            if (!shouldContinue)
            {
                return dynamicNodes;
            }

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return dynamicNodes;
        }
    }
}
