namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Globalization;
    using System.Collections;
    using log4net;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>This class provides variables and methods to Deserialize RdlomChartAxis.</summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartAxis : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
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
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ChartAxis originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartAxis", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartLabelRotationTypes>>(carbonObject, "AllowLabelRotation", () => originalObject.AllowLabelRotation, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Double>>(carbonObject, "Angle", () => originalObject.Angle, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartArrowsTypes>>(carbonObject, "Arrows", () => originalObject.Arrows, filterProvider);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartAxisScaleBreak>(carbonObject, "ChartAxisScaleBreak", () => originalObject.ChartAxisScaleBreak, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartAxisScaleBreak>(RdlomChartAxisScaleBreak.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartAxisTitle>(carbonObject, "ChartAxisTitle", () => originalObject.ChartAxisTitle, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartAxisTitle>(RdlomChartAxisTitle.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartGridLines>(carbonObject, "ChartMajorGridLines", () => originalObject.ChartMajorGridLines, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartGridLines>(RdlomChartGridLines.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartTickMarks>(carbonObject, "ChartMajorTickMarks", () => originalObject.ChartMajorTickMarks, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartTickMarks>(RdlomChartTickMarks.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartGridLines>(carbonObject, "ChartMinorGridLines", () => originalObject.ChartMinorGridLines, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartGridLines>(RdlomChartGridLines.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartTickMarks>(carbonObject, "ChartMinorTickMarks", () => originalObject.ChartMinorTickMarks, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.ChartTickMarks>(RdlomChartTickMarks.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartStripLine>>(carbonObject, "ChartStripLines", () => originalObject.ChartStripLines, new CarbonConverter<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartStripLine>>(RdlomIList_OfChartStripLine.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "CrossAt", () => originalObject.CrossAt, filterProvider);
            
            ProviderExtractBase.CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>>(carbonObject, "CustomProperties", () => originalObject.CustomProperties, new CarbonConverter<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>>(RdlomIList_OfCustomProperty.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "HideEndLabels", () => originalObject.HideEndLabels, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "HideLabels", () => originalObject.HideLabels, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "IncludeZero", () => originalObject.IncludeZero, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "Interlaced", () => originalObject.Interlaced, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ReportColor>>(carbonObject, "InterlacedColor", () => originalObject.InterlacedColor, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Double>>(carbonObject, "Interval", () => originalObject.Interval, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Double>>(carbonObject, "IntervalOffset", () => originalObject.IntervalOffset, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartIntervalOffsetTypes>>(carbonObject, "IntervalOffsetType", () => originalObject.IntervalOffsetType, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartIntervalTypes>>(carbonObject, "IntervalType", () => originalObject.IntervalType, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Double>>(carbonObject, "LabelInterval", () => originalObject.LabelInterval, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Double>>(carbonObject, "LabelIntervalOffset", () => originalObject.LabelIntervalOffset, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartIntervalOffsetTypes>>(carbonObject, "LabelIntervalOffsetType", () => originalObject.LabelIntervalOffsetType, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartIntervalTypes>>(carbonObject, "LabelIntervalType", () => originalObject.LabelIntervalType, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "LabelsAutoFitDisabled", () => originalObject.LabelsAutoFitDisabled, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartAxisLocations>>(carbonObject, "Location", () => originalObject.Location, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Double>>(carbonObject, "LogBase", () => originalObject.LogBase, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "LogScale", () => originalObject.LogScale, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartAxisMarginVisibleTypes>>(carbonObject, "Margin", () => originalObject.Margin, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "MarksAlwaysAtPlotEdge", () => originalObject.MarksAlwaysAtPlotEdge, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "MaxFontSize", () => originalObject.MaxFontSize, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Maximum", () => originalObject.Maximum, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "MinFontSize", () => originalObject.MinFontSize, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Minimum", () => originalObject.Minimum, filterProvider);
            
            ProviderExtractBase.CreateProperty<System.String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "OffsetLabels", () => originalObject.OffsetLabels, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "PreventFontGrow", () => originalObject.PreventFontGrow, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "PreventFontShrink", () => originalObject.PreventFontShrink, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "PreventLabelOffset", () => originalObject.PreventLabelOffset, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "PreventWordWrap", () => originalObject.PreventWordWrap, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "Reverse", () => originalObject.Reverse, filterProvider);
            
            ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject, "Scalar", () => originalObject.Scalar, filterProvider);
            
            ProviderExtractBase.CreateObject<Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => originalObject.Style, new CarbonConverter<Microsoft.ReportingServices.RdlObjectModel.Style>(RdlomStyle.Read), filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject, "SyncMaximum", () => originalObject.SyncMaximum, filterProvider);
            
            ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject, "SyncMinimum", () => originalObject.SyncMinimum, filterProvider);
            
            ProviderExtractBase.CreateProperty<System.String>(carbonObject, "SyncScope", () => originalObject.SyncScope, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<System.Boolean>>(carbonObject, "VariableAutoInterval", () => originalObject.VariableAutoInterval, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartVisibleTypes>>(carbonObject, "Visible", () => originalObject.Visible, filterProvider);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
