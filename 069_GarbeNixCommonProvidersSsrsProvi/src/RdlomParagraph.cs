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
    public class RdlomParagraph
        : RdlomExtractBase
    {

        #region Methods
        public static ICarbonObject Read(global::Microsoft.ReportingServices.RdlObjectModel.Paragraph originalObject,
                                         ICarbonObject carbonObject,
                                         IFilterProvider filterProvider,
                                         global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                                         global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                                         int itemIndex,
                                         int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Paragraph",
                           carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "_HangingIndent", () => { return originalObject._HangingIndent; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "_LeftIndent", () => { return originalObject._LeftIndent; }, filterProvider);
            CreateProperty<int>(carbonObject, "_ListLevel", () => { return originalObject._ListLevel; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ListStyle>(carbonObject, "_ListStyle", () => { return originalObject._ListStyle; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "_RightIndent", () => { return originalObject._RightIndent; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "_SpaceAfter", () => { return originalObject._SpaceAfter; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "_SpaceBefore", () => { return originalObject._SpaceBefore; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.TextAlignments>(carbonObject, "_TextAlign", () => { return originalObject._TextAlign; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "HangingIndent", () => { return originalObject.HangingIndent; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "LeftIndent", () => { return originalObject.LeftIndent; }, filterProvider);
            CreateProperty<int>(carbonObject, "ListLevel", () => { return originalObject.ListLevel; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ListStyle>(carbonObject, "ListStyle", () => { return originalObject.ListStyle; }, filterProvider);
            CreateProperty<int>(carbonObject, "ParagraphNumber", () => { return originalObject.ParagraphNumber; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "RightIndent", () => { return originalObject.RightIndent; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "SpaceAfter", () => { return originalObject.SpaceAfter; }, filterProvider);
            CreateProperty<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "SpaceBefore", () => { return originalObject.SpaceBefore; }, filterProvider);
            CreateObject<global::Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => { return originalObject.Style; },
                                  RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateObject<global::System.Collections.Generic.IList<global::Microsoft.ReportingServices.RdlObjectModel.TextRun>>(carbonObject, "TextRuns", () => { return originalObject.TextRuns; },
                                  RdlomIList_OfTextRun.Read, filterProvider, reporter, referenceResolver);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                           ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }
        #endregion Methods
    }
}
