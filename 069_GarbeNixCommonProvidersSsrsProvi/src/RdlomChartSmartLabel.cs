namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssrs;
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;

    /// <summary>
    /// Class containing the logic to read a ChartSmartLabel Object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartSmartLabel : RdlomExtractBase
    {
        /// <summary>
        /// Reads a ChartSmartLabel object.
        /// </summary>
        /// <returns>
        ///  An instance of ICarbonObject.
        /// </returns>
        public static ICarbonObject Read(
                ChartSmartLabel originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                int itemIndex,
                int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartSmartLabel", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
      
            CreateProperty<ReportExpression<ChartAllowOutSidePlotAreaTypes>>(carbonObject, "AllowOutSidePlotArea", () => originalObject.AllowOutSidePlotArea, filterProvider);
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "CalloutBackColor", () => originalObject.CalloutBackColor, filterProvider);
            CreateProperty<ReportExpression<ChartCalloutLineAnchorTypes>>(carbonObject, "CalloutLineAnchor", () => originalObject.CalloutLineAnchor, filterProvider);
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "CalloutLineColor", () => originalObject.CalloutLineColor, filterProvider);
            CreateProperty<ReportExpression<ChartCalloutLineStyles>>(carbonObject, "CalloutLineStyle", () => originalObject.CalloutLineStyle, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "CalloutLineWidth", () => originalObject.CalloutLineWidth, filterProvider);
            CreateProperty<ReportExpression<ChartCalloutStyles>>(carbonObject, "CalloutStyle", () => originalObject.CalloutStyle, filterProvider);
            CreateObject<ChartNoMoveDirections>(carbonObject, "ChartNoMoveDirections", () => originalObject.ChartNoMoveDirections, RdlomChartNoMoveDirections.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Disabled", () => originalObject.Disabled, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "MarkerOverlapping", () => originalObject.MarkerOverlapping, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "MaxMovingDistance", () => originalObject.MaxMovingDistance, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "MinMovingDistance", () => originalObject.MinMovingDistance, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "ShowOverlapped", () => originalObject.ShowOverlapped, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
