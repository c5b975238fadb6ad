namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using ProviderExtractBase = GarbeNix.CarbonFramework.Providers.ProviderExtractBase;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartThreeDProperties : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ChartThreeDProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartThreeDProperties", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Boolean>>(carbonObject, "Clustered", () =>
            {
                return originalObject.Clustered;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Int32>>(carbonObject, "DepthRatio", () =>
            {
                return originalObject.DepthRatio;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Boolean>>(carbonObject, "Enabled", () =>
            {
                return originalObject.Enabled;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Int32>>(carbonObject, "GapDepth", () =>
            {
                return originalObject.GapDepth;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Int32>>(carbonObject, "Inclination", () =>
            {
                return originalObject.Inclination;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Int32>>(carbonObject, "Perspective", () =>
            {
                return originalObject.Perspective;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartProjectionModes>>(carbonObject, "ProjectionMode", () =>
            {
                return originalObject.ProjectionMode;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Int32>>(carbonObject, "Rotation", () =>
            {
                return originalObject.Rotation;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartShadings>>(carbonObject, "Shading", () =>
            {
                return originalObject.Shading;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Int32>>(carbonObject, "WallThickness", () =>
            {
                return originalObject.WallThickness;
            }, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
