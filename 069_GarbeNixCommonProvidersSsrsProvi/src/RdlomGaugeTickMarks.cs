using System;
using System.Globalization;
using CF = GarbeNix.CarbonFramework;
using PW = GarbeNix.Common.Providers;
using PWSsrs = GarbeNix.Common.Providers.Ssrs;
using PWTypes = Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomGaugeTickMarks : PWSsrs.RdlomExtractBase
    {
        public static CF.ICarbonObject Read(PWTypes.GaugeTickMarks originalObject, CF.ICarbonObject carbonObject, CF.IFilterProvider filterProvider, CF.Providers.IProgressReporter reporter, CF.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GaugeTickMarks", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

        		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "DistanceFromScale", () => { return originalObject.DistanceFromScale; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "EnableGradient", () => { return originalObject.EnableGradient; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "GradientDensity", () => { return originalObject.GradientDensity; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Hidden", () => { return originalObject.Hidden; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "Interval", () => { return originalObject.Interval; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "IntervalOffset", () => { return originalObject.IntervalOffset; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "Length", () => { return originalObject.Length; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.Placements>>(carbonObject, "Placement", () => { return originalObject.Placement; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.MarkerStyles>>(carbonObject, "Shape", () => { return originalObject.Shape; }, filterProvider);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => { return originalObject.Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.TickMarkImage>(carbonObject, "TickMarkImage", () => { return originalObject.TickMarkImage; }, RdlomTickMarkImage.Read, filterProvider, reporter, referenceResolver);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider);
        PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
