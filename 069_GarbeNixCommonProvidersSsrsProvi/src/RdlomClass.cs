namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using ProviderExtractBase = GarbeNix.CarbonFramework.Providers.ProviderExtractBase;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomClass : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.Class originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Class", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
    
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "ClassName", () =>
            {
                return originalObject.ClassName;
            }, filterProvider);
            
            ProviderExtractBase.CreateProperty<String>(carbonObject, "InstanceName", () =>
            {
                return originalObject.InstanceName;
            }, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
