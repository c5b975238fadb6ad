namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomPageBreakProperties
        : RdlomExtractBase
    {

        #region Methods
        public static ICarbonObject Read(global::Microsoft.ReportDesigner.PageBreakProperties originalObject,
                                         ICarbonObject carbonObject,
                                         IFilterProvider filterProvider,
                                         global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                                         global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                                         int itemIndex,
                                         int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PageBreakProperties",
                           carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.BreakLocations>(carbonObject, "BreakLocation", () => { return originalObject.BreakLocation; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Disabled", () => { return originalObject.Disabled; }, filterProvider);
            CreateObject<global::Microsoft.ReportingServices.RdlObjectModel.PageBreak>(carbonObject, "PageBreak", () => { return originalObject.PageBreak; },
                                  RdlomPageBreak.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "ResetPageNumber", () => { return originalObject.ResetPageNumber; }, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }
        #endregion Methods
    }
}
