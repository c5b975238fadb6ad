namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomPageSection
        : RdlomExtractBase
    {

        #region Methods
        public static ICarbonObject Read(global::Microsoft.ReportingServices.RdlObjectModel.PageSection originalObject,
                                         ICarbonObject carbonObject,
                                         IFilterProvider filterProvider,
                                         global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                                         global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                                         int itemIndex,
                                         int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PageSection",
                           carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Height", () => { return originalObject.Height; }, filterProvider);
            CreateProperty<bool>(carbonObject, "PrintBetweenSections", () => { return originalObject.PrintBetweenSections; }, filterProvider);
            CreateProperty<bool>(carbonObject, "PrintOnFirstPage", () => { return originalObject.PrintOnFirstPage; }, filterProvider);
            CreateProperty<bool>(carbonObject, "PrintOnLastPage", () => { return originalObject.PrintOnLastPage; }, filterProvider);
            CreateObject<global::System.Collections.Generic.IList<global::Microsoft.ReportingServices.RdlObjectModel.ReportItem>>(carbonObject, "ReportItems", () => { return originalObject.ReportItems; },
                                  RdlomIList_OfReportItem.Read, filterProvider, reporter, referenceResolver);
            CreateObject<global::Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => { return originalObject.Style; },
                                  RdlomStyle.Read, filterProvider, reporter, referenceResolver);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }
        #endregion Methods
    }
}
