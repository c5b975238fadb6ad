namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomMapColorScaleTitle : RdlomExtractBase
    {
        public static ICarbonObject Read(
            MapColorScaleTitle originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : MapColorScaleTitle",
                    carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                    ((ICarbonObjectNameTree) carbonObject).ObjectName));
            CreateProperty(
                carbonObject,
                "Caption",
                () => originalObject.Caption,
                filterProvider);
            CreateObject(
                carbonObject,
                "Style",
                () => originalObject.Style,
                RdlomStyle.Read,
                filterProvider,
                reporter,
                referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree) carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
