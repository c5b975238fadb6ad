namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using System.Globalization;
    
    
    using Microsoft.ReportingServices.RdlObjectModel;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartDataPoint : RdlomExtractBase {
        
        public static ICarbonObject Read(ChartDataPoint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartDataPoint", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateObject<ActionInfo>(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression>(carbonObject, "AxisLabel", () => originalObject.AxisLabel, filterProvider);
            CreateObject<ChartDataLabel>(carbonObject, "ChartDataLabel", () => originalObject.ChartDataLabel, RdlomChartDataLabel.Read, filterProvider, reporter, referenceResolver);
            CreateObject<ChartDataPointValues>(carbonObject, "ChartDataPointValues", () => originalObject.ChartDataPointValues, RdlomChartDataPointValues.Read, filterProvider, reporter, referenceResolver);
            CreateObject<ChartItemInLegend>(carbonObject, "ChartItemInLegend", () => originalObject.ChartItemInLegend, RdlomChartItemInLegend.Read, filterProvider, reporter, referenceResolver);
            CreateObject<ChartMarker>(carbonObject, "ChartMarker", () => originalObject.ChartMarker, RdlomChartMarker.Read, filterProvider, reporter, referenceResolver);
            CreateObject<IList<CustomProperty>>(carbonObject, "CustomProperties", () => originalObject.CustomProperties, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<String>(carbonObject, "DataElementName", () => originalObject.DataElementName, filterProvider);
            CreateProperty<DataElementOutputTypes>(carbonObject, "DataElementOutput", () => originalObject.DataElementOutput, filterProvider);
            CreateProperty<ReportExpression>(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
