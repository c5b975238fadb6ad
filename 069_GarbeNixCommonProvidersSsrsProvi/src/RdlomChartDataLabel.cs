namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using System.Xml.Serialization;
    using System.Globalization;
    
    
    using Microsoft.ReportingServices.RdlObjectModel;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartDataLabel : RdlomExtractBase {
        
        public static ICarbonObject Read(ChartDataLabel originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartDataLabel", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateObject<ActionInfo>(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression>(carbonObject, "Label", () => originalObject.Label, filterProvider);
            CreateProperty<String>(carbonObject, "LabelLocID", () => originalObject.LabelLocID, filterProvider);
            CreateProperty<ReportExpression<ChartDataLabelPositions>>(carbonObject, "Position", () => originalObject.Position, filterProvider);
            CreateProperty<ReportExpression<int>>(carbonObject, "Rotation", () => originalObject.Rotation, filterProvider);
            CreateObject<Style>(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression>(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "UseValueAsLabel", () => originalObject.UseValueAsLabel, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Visible", () => originalObject.Visible, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
