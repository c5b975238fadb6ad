namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using ProviderExtractBase = GarbeNix.CarbonFramework.Providers.ProviderExtractBase;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomConnectionProperties : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ConnectionProperties originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ConnectionProperties", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            
            ProviderExtractBase.CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "ConnectString", () =>
            {
                return originalObject.ConnectString;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "DataProvider", () =>
            {
                return originalObject.DataProvider;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IntegratedSecurity", () =>
            {
                return originalObject.IntegratedSecurity;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "Prompt", () =>
            {
                return originalObject.Prompt;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "PromptLocID", () =>
            {
                return originalObject.PromptLocID;
            }, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
