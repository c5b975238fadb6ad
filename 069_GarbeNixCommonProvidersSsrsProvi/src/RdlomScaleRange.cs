using System;
using System.Globalization;
using System.Resources;
using Microsoft.ReportingServices.RdlObjectModel;
using GarbeNix.CarbonFramework;
using GarbeNix.Common;
using GarbeNix.Common.Providers;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomScaleRange : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ScaleRange originalObject,
            ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : ScaleRange",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            //ActionInfo
                //Microsoft.ReportingServices.RdlObjectModel.ActionInfo
            CreateObject(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            //BackgroundGradientType
            CreateProperty(carbonObject, "BackgroundGradientType", () => originalObject.BackgroundGradientType, filterProvider);
            //DistanceFromScale
            CreateProperty(carbonObject, "DistanceFromScale", () => originalObject.DistanceFromScale, filterProvider);
            //EndValue
                //Microsoft.ReportingServices.RdlObjectModel.GaugeInputValue
            CreateObject(carbonObject, "EndValue", () => originalObject.EndValue, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
            //EndWidth
            CreateProperty(carbonObject, "EndWidth", () => originalObject.EndWidth, filterProvider);
            //Hidden
            CreateProperty(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
            //InRangeBarPointerColor
            CreateProperty(carbonObject, "InRangeBarPointerColor", () => originalObject.InRangeBarPointerColor, filterProvider);
            //InRangeLabelColor
            CreateProperty(carbonObject, "InRangeLabelColor", () => originalObject.InRangeLabelColor, filterProvider);
            //InRangeTickMarksColor
            CreateProperty(carbonObject, "InRangeTickMarksColor", () => originalObject.InRangeTickMarksColor, filterProvider);
            //Name
                //System.String
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
            //Placement
            CreateProperty(carbonObject, "Placement", () => originalObject.Placement, filterProvider);
            //StartValue
                //Microsoft.ReportingServices.RdlObjectModel.GaugeInputValue
            CreateObject(carbonObject, "StartValue", () => originalObject.StartValue, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
            //StartWidth
            CreateProperty(carbonObject, "StartWidth", () => originalObject.StartWidth, filterProvider);
            //Style
                //Microsoft.ReportingServices.RdlObjectModel.Style
            CreateObject(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            //ToolTip
                //Microsoft.ReportingServices.RdlObjectModel.ReportExpression
            CreateProperty(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
