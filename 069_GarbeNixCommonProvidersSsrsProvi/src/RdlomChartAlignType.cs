namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using GarbeNix.Common.Providers.Ssrs;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartAlignType : RdlomExtractBase {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(
                            Microsoft.ReportingServices.RdlObjectModel.ChartAlignType originalObject,
                            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                            GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                            GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                            GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                            int itemIndex,
                            int itemsCount) {
            Logger.Info(
                        String.Format(
                                    CultureInfo.CurrentCulture,
                                    "Began Processing Object {0}.{1} : ChartAlignType",
                                    carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName
                                  )
                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "AxesView", () => { return originalObject.AxesView; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Cursor", () => { return originalObject.Cursor; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "InnerPlotPosition", () => { return originalObject.InnerPlotPosition; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Position", () => { return originalObject.Position; }, filterProvider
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
