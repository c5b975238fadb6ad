namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomPage
        : RdlomExtractBase
    {

        #region Methods
        public static ICarbonObject Read(global::Microsoft.ReportingServices.RdlObjectModel.Page originalObject,
                                         ICarbonObject carbonObject,
                                         IFilterProvider filterProvider,
                                         global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                                         global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                                         int itemIndex,
                                         int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Page",
                           carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "BottomMargin", () => { return originalObject.BottomMargin; }, filterProvider);
            CreateProperty<int>(carbonObject, "Columns", () => { return originalObject.Columns; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "ColumnSpacing", () => { return originalObject.ColumnSpacing; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "InteractiveHeight", () => { return originalObject.InteractiveHeight; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "InteractiveWidth", () => { return originalObject.InteractiveWidth; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "LeftMargin", () => { return originalObject.LeftMargin; }, filterProvider);
            CreateObject<global::Microsoft.ReportingServices.RdlObjectModel.PageSection>(carbonObject, "PageFooter", () => { return originalObject.PageFooter; },
                                  RdlomPageSection.Read, filterProvider, reporter, referenceResolver);
            CreateObject<global::Microsoft.ReportingServices.RdlObjectModel.PageSection>(carbonObject, "PageHeader", () => { return originalObject.PageHeader; },
                                  RdlomPageSection.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "PageHeight", () => { return originalObject.PageHeight; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "PageWidth", () => { return originalObject.PageWidth; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "RightMargin", () => { return originalObject.RightMargin; }, filterProvider);
            CreateObject<global::Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => { return originalObject.Style; },
                                  RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "TopMargin", () => { return originalObject.TopMargin; }, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }
        #endregion Methods
    }
}
