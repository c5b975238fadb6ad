namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using System.Xml.Serialization;
    using System.Globalization;
    
    
    using Microsoft.ReportingServices.RdlObjectModel;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartAxisScaleBreak : RdlomExtractBase {
        
        public static ICarbonObject Read(ChartAxisScaleBreak originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartAxisScaleBreak", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateProperty<ReportExpression<ChartBreakLineTypes>>(carbonObject, "BreakLineType", () => originalObject.BreakLineType, filterProvider);
            CreateProperty<ReportExpression<int>>(carbonObject, "CollapsibleSpaceThreshold", () => originalObject.CollapsibleSpaceThreshold, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Enabled", () => originalObject.Enabled, filterProvider);
            CreateProperty<ReportExpression<ChartIncludeZeroTypes>>(carbonObject, "IncludeZero", () => originalObject.IncludeZero, filterProvider);
            CreateProperty<ReportExpression<int>>(carbonObject, "MaxNumberOfBreaks", () => originalObject.MaxNumberOfBreaks, filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Spacing", () => originalObject.Spacing, filterProvider);
            CreateObject<Style>(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
