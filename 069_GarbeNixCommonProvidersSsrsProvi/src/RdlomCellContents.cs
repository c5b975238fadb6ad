namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using GarbeNix.Common.Providers.Ssrs;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomCellContents : RdlomExtractBase {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(
                            Microsoft.ReportingServices.RdlObjectModel.CellContents originalObject,
                            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                            GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                            GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                            GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                            int itemIndex,
                            int itemsCount) {
            Logger.Info(
                        String.Format(
                                    CultureInfo.CurrentCulture,
                                    "Began Processing Object {0}.{1} : CellContents",
                                    carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName
                                  )
                        );
            CreateProperty<Int32>(carbonObject, "ColSpan", () => { return originalObject.ColSpan; }, filterProvider
                                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ReportItem>(carbonObject,
                                    "ReportItem",
                            () => { return originalObject.ReportItem; },
                            RdlomReportItem.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateProperty<Int32>(carbonObject, "RowSpan", () => { return originalObject.RowSpan; },
                                        filterProvider
                                        );
            CreateProperty<Boolean>(carbonObject, "Selected", () => { return originalObject.Selected; }, filterProvider
                                        );

            Logger.Info(
                        string.Format(
                                        CultureInfo.CurrentCulture,
                                        "Finished Processing Object {0}",
                                        carbonObject.ObjectName
                                    )
                        );
            return carbonObject;
        }
    }
}
