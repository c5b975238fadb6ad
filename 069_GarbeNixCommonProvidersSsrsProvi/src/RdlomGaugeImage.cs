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
    public class RdlomGaugeImage : RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.GaugeImage originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GaugeImage", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateObject<ActionInfo>(carbonObject, "ActionInfo", () => (((GaugePanelItem)originalObject).ActionInfo), RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<double>>(carbonObject, "Angle", () => (originalObject.Angle), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Height", () => (((GaugePanelItem)originalObject).Height), filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Hidden", () => (((GaugePanelItem)originalObject).Hidden), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Left", () => (((GaugePanelItem)originalObject).Left), filterProvider);
            CreateProperty<ReportExpression>(carbonObject, "MIMEType", () => (originalObject.MIMEType), filterProvider);
            CreateProperty<string>(carbonObject, "Name", () => (((GaugePanelItem)originalObject).Name), filterProvider);
            CreateProperty<string>(carbonObject, "ParentItem", () => (((GaugePanelItem)originalObject).ParentItem), filterProvider);
            CreateProperty<ReportExpression<ResizeModes>>(carbonObject, "ResizeMode", () => (originalObject.ResizeMode), filterProvider);
            CreateProperty<ReportExpression<SourceType>>(carbonObject, "Source", () => (originalObject.Source), filterProvider);
            CreateObject<Style>(carbonObject, "Style", () => (((GaugePanelItem)originalObject).Style), RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression>(carbonObject, "ToolTip", () => (((GaugePanelItem)originalObject).ToolTip), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Top", () => (((GaugePanelItem)originalObject).Top), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Transparency", () => (originalObject.Transparency), filterProvider);
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "TransparentColor", () => (originalObject.TransparentColor), filterProvider);
            CreateProperty<ReportExpression>(carbonObject, "Value", () => (originalObject.Value), filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Width", () => (((GaugePanelItem)originalObject).Width), filterProvider);
            CreateProperty<ReportExpression<int>>(carbonObject, "ZIndex", () => (((GaugePanelItem)originalObject).ZIndex), filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
