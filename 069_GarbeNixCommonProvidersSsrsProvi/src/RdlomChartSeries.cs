namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssrs;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;

    /// <summary>
    /// Class containing the logic to read a ChartSeries Object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartSeries : RdlomExtractBase
    {
        /// <summary>
        /// Reads a ChartSeries object.
        /// </summary>
        /// <returns>
        ///  An instance of ICarbonObject.
        /// </returns>
        public static ICarbonObject Read(
                ChartSeries originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                int itemIndex,
                int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartSeries", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
      
            CreateProperty<string>(carbonObject, "CategoryAxisName", () => originalObject.CategoryAxisName, filterProvider);
            CreateProperty<string>(carbonObject, "ChartAreaName", () => originalObject.ChartAreaName, filterProvider);
            CreateObject<ChartDataLabel>(carbonObject, "ChartDataLabel", () => originalObject.ChartDataLabel, RdlomChartDataLabel.Read, filterProvider, reporter, referenceResolver);
            CreateObject<IList<ChartDataPoint>>(carbonObject, "ChartDataPoints", () => originalObject.ChartDataPoints, RdlomIList_OfChartDataPoint.Read, filterProvider, reporter, referenceResolver);
            CreateObject<ChartEmptyPoints>(carbonObject, "ChartEmptyPoints", () => originalObject.ChartEmptyPoints, RdlomChartEmptyPoints.Read, filterProvider, reporter, referenceResolver);
            CreateObject<ChartItemInLegend>(carbonObject, "ChartItemInLegend", () => originalObject.ChartItemInLegend, RdlomChartItemInLegend.Read, filterProvider, reporter, referenceResolver);
            CreateObject<ChartMarker>(carbonObject, "ChartMarker", () => originalObject.ChartMarker, RdlomChartMarker.Read, filterProvider, reporter, referenceResolver);
            CreateObject<ChartSmartLabel>(carbonObject, "ChartSmartLabel", () => originalObject.ChartSmartLabel, RdlomChartSmartLabel.Read, filterProvider, reporter, referenceResolver);
            CreateObject<IList<CustomProperty>>(carbonObject, "CustomProperties", () => originalObject.CustomProperties, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
            CreateProperty<string>(carbonObject, "LegendName", () => originalObject.LegendName, filterProvider);
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
            CreateProperty<ReportExpression<ChartSubtypes>>(carbonObject, "Subtype", () => originalObject.Subtype, filterProvider);
            CreateProperty<ReportExpression<ChartTypes>>(carbonObject, "Type", () => originalObject.Type, filterProvider);
            CreateProperty<string>(carbonObject, "ValueAxisName", () => originalObject.ValueAxisName, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
