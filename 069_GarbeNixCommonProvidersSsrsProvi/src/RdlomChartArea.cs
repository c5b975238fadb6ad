namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Collections;
    using log4net;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>This class provides variables and methods to Deserialize RdlomChartArea.</summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartArea : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        /// <summary>Deserializes object into a new fully typed object.</summary>
        /// <param name="originalObject">Source object to deserialize.</param>
        /// <param name="carbonObject">Object to deserialize properties into.</param>
        /// <param name="filterProvider">optional filter provider.</param>
        /// <param name="reporter">current deserialization task.</param>
        /// <param name="referenceResolver">provides access to references objects relative to the current object.</param>
        /// <param name="itemIndex">optional index of current object list.</param>
        /// <param name="itemsCount">optional count of items in object list.</param>
        /// <returns>Deserialized Object.</returns>
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ChartArea originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartArea", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartAlignOrientations>>(carbonObject, "AlignOrientation", () => originalObject.AlignOrientation, filterProvider);
            
            ProviderExtractBase.CreateProperty<System.String>(carbonObject, "AlignWithChartArea", () => originalObject.AlignWithChartArea, filterProvider);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartAlignType>(carbonObject, "ChartAlignType", () => originalObject.ChartAlignType, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartAlignType>(RdlomChartAlignType.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartAxis>>(carbonObject, "ChartCategoryAxes", () => originalObject.ChartCategoryAxes, new CarbonConverter<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartAxis>>(RdlomIList_OfChartAxis.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartElementPosition>(carbonObject, "ChartElementPosition", () => originalObject.ChartElementPosition, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartElementPosition>(RdlomChartElementPosition.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartElementPosition>(carbonObject, "ChartInnerPlotPosition", () => originalObject.ChartInnerPlotPosition, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartElementPosition>(RdlomChartElementPosition.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartThreeDProperties>(carbonObject, "ChartThreeDProperties", () => originalObject.ChartThreeDProperties, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartThreeDProperties>(RdlomChartThreeDProperties.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartAxis>>(carbonObject, "ChartValueAxes", () => originalObject.ChartValueAxes, new CarbonConverter<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartAxis>>(RdlomIList_OfChartAxis.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "EquallySizedAxesFont", () => originalObject.EquallySizedAxesFont, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
            
            ProviderExtractBase.CreateProperty<System.String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => originalObject.Style, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.Style>(RdlomStyle.Read), filterProvider, reporter, referenceResolver);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
