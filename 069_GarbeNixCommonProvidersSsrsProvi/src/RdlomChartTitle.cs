namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using ProviderExtractBase = GarbeNix.CarbonFramework.Providers.ProviderExtractBase;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartTitle : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ChartTitle originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartTitle", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            
            ProviderExtractBase.CreateObject<ActionInfo>(carbonObject, "ActionInfo", () =>
            {
                return originalObject.ActionInfo;
            }, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Caption", () =>
            {
                return originalObject.Caption;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "CaptionLocID", () =>
            {
                return originalObject.CaptionLocID;
            }, filterProvider);
            
            ProviderExtractBase.CreateObject<ChartElementPosition>(carbonObject, "ChartElementPosition", () =>
            {
                return originalObject.ChartElementPosition;
            }, RdlomChartElementPosition.Read, filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Int32>>(carbonObject, "DockOffset", () =>
            {
                return originalObject.DockOffset;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Boolean>>(carbonObject, "DockOutsideChartArea", () =>
            {
                return originalObject.DockOutsideChartArea;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "DockToChartArea", () =>
            {
                return originalObject.DockToChartArea;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Boolean>>(carbonObject, "Hidden", () =>
            {
                return originalObject.Hidden;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "Name", () =>
            {
                return originalObject.Name;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartPositions>>(carbonObject, "Position", () =>
            {
                return originalObject.Position;
            }, filterProvider);
            
            ProviderExtractBase.CreateObject<Style>(carbonObject, "Style", () =>
            {
                return originalObject.Style;
            }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.TextOrientations>>(carbonObject, "TextOrientation", () =>
            {
                return originalObject.TextOrientation;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "ToolTip", () =>
            {
                return originalObject.ToolTip;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "ToolTipLocID", () =>
            {
                return originalObject.ToolTipLocID;
            }, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
