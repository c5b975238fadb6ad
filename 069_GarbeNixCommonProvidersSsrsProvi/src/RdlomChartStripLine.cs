namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssrs;
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;

    /// <summary>
    /// Class containing the logic to read a ChartStripLine Object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartStripLine : RdlomExtractBase
    {
        /// <summary>
        /// Reads a ChartStripLine object.
        /// </summary>
        /// <returns>
        ///  An instance of ICarbonObject.
        /// </returns>
        public static ICarbonObject Read(
                ChartStripLine originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                int itemIndex,
                int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartStripLine", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
      
            CreateObject<ActionInfo>(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<double>>(carbonObject, "Interval", () => originalObject.Interval, filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "IntervalOffset", () => originalObject.IntervalOffset, filterProvider);
            CreateProperty<ReportExpression<ChartIntervalOffsetTypes>>(carbonObject, "IntervalOffsetType", () => originalObject.IntervalOffsetType, filterProvider);
            CreateProperty<ReportExpression<ChartIntervalTypes>>(carbonObject, "IntervalType", () => originalObject.IntervalType, filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "StripWidth", () => originalObject.StripWidth, filterProvider);
            CreateProperty<ReportExpression<ChartStripWidthTypes>>(carbonObject, "StripWidthType", () => originalObject.StripWidthType, filterProvider);
            CreateObject<Style>(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<TextOrientations>>(carbonObject, "TextOrientation", () => originalObject.TextOrientation, filterProvider);
            CreateProperty<ReportExpression>(carbonObject, "Title", () => originalObject.Title, filterProvider);
            CreateProperty<ReportExpression>(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
            CreateProperty<string>(carbonObject, "ToolTipLocID", () => originalObject.ToolTipLocID, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
