using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using CF = GarbeNix.CarbonFramework;
using PW = GarbeNix.Common.Providers;
using PWSsrs = GarbeNix.Common.Providers.Ssrs;
using PWTypes = Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomGaugeScale : PWSsrs.RdlomExtractBase
    {
        public static CF.ICarbonObject Read(PWTypes.GaugeScale originalObject, CF.ICarbonObject carbonObject, CF.IFilterProvider filterProvider, CF.Providers.IProgressReporter reporter, CF.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GaugeScale", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

        		CreateObject<Microsoft.ReportingServices.RdlObjectModel.ActionInfo>(carbonObject, "ActionInfo", () => { return originalObject.ActionInfo; }, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
		CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.CustomLabel>>(carbonObject, "CustomLabels", () => { return originalObject.CustomLabels; }, RdlomIList_OfCustomLabel.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.GaugeTickMarks>(carbonObject, "GaugeMajorTickMarks", () => { return originalObject.GaugeMajorTickMarks; }, RdlomGaugeTickMarks.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.GaugeTickMarks>(carbonObject, "GaugeMinorTickMarks", () => { return originalObject.GaugeMinorTickMarks; }, RdlomGaugeTickMarks.Read, filterProvider, reporter, referenceResolver);
		CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.GaugePointer>>(carbonObject, "GaugePointers", () => { return originalObject.GaugePointers; }, RdlomIList_OfGaugePointer.Read, filterProvider, reporter, referenceResolver);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Hidden", () => { return originalObject.Hidden; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "Interval", () => { return originalObject.Interval; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "IntervalOffset", () => { return originalObject.IntervalOffset; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Logarithmic", () => { return originalObject.Logarithmic; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "LogarithmicBase", () => { return originalObject.LogarithmicBase; }, filterProvider);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.ScalePin>(carbonObject, "MaximumPin", () => { return originalObject.MaximumPin; }, RdlomScalePin.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.GaugeInputValue>(carbonObject, "MaximumValue", () => { return originalObject.MaximumValue; }, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.ScalePin>(carbonObject, "MinimumPin", () => { return originalObject.MinimumPin; }, RdlomScalePin.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.GaugeInputValue>(carbonObject, "MinimumValue", () => { return originalObject.MinimumValue; }, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "Multiplier", () => { return originalObject.Multiplier; }, filterProvider);
		CreateProperty<string>(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "Reversed", () => { return originalObject.Reversed; }, filterProvider);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.ScaleLabels>(carbonObject, "ScaleLabels", () => { return originalObject.ScaleLabels; }, RdlomScaleLabels.Read, filterProvider, reporter, referenceResolver);
		CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ScaleRange>>(carbonObject, "ScaleRanges", () => { return originalObject.ScaleRanges; }, RdlomIList_OfScaleRange.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style", () => { return originalObject.Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<bool>>(carbonObject, "TickMarksOnTop", () => { return originalObject.TickMarksOnTop; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "ToolTip", () => { return originalObject.ToolTip; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<double>>(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider);
        PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
