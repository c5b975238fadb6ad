namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using Microsoft.ReportingServices.RdlObjectModel;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomGaugeInputValue : RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.GaugeInputValue originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GaugeInputValue", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateProperty<ReportExpression<double>>(carbonObject, "AddConstant", () => (originalObject.AddConstant), filterProvider);
            CreateProperty<string>(carbonObject, "DataElementName", () => (originalObject.DataElementName), filterProvider);
            CreateProperty<DataElementOutputTypes>(carbonObject, "DataElementOutput", () => (originalObject.DataElementOutput), filterProvider);
            CreateProperty<ReportExpression<FormulaTypes>>(carbonObject, "Formula", () => (originalObject.Formula), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "MaxPercent", () => (originalObject.MaxPercent), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "MinPercent", () => (originalObject.MinPercent), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Multiplier", () => (originalObject.Multiplier), filterProvider);
            CreateProperty<ReportExpression>(carbonObject, "Value", () => (originalObject.Value), filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
