namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using ProviderExtractBase = GarbeNix.CarbonFramework.Providers.ProviderExtractBase;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartTickMarks : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ChartTickMarks originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartTickMarks", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartTickMarksEnabledTypes>>(carbonObject, "Enabled", () =>
            {
                return originalObject.Enabled;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Double>>(carbonObject, "Interval", () =>
            {
                return originalObject.Interval;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Double>>(carbonObject, "IntervalOffset", () =>
            {
                return originalObject.IntervalOffset;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartIntervalOffsetTypes>>(carbonObject, "IntervalOffsetType", () =>
            {
                return originalObject.IntervalOffsetType;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartIntervalTypes>>(carbonObject, "IntervalType", () =>
            {
                return originalObject.IntervalType;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Double>>(carbonObject, "Length", () =>
            {
                return originalObject.Length;
            }, filterProvider);
            
            ProviderExtractBase.CreateObject<Style>(carbonObject, "Style", () =>
            {
                return originalObject.Style;
            }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
    
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartTickMarkTypes>>(carbonObject, "Type", () =>
            {
                return originalObject.Type;
            }, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
