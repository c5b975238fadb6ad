namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using System.Xml.Serialization;
    using System.Globalization;
    
    
    using Microsoft.ReportingServices.RdlObjectModel;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartAxisTitle : RdlomExtractBase {
        
        public static ICarbonObject Read(ChartAxisTitle originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartAxisTitle", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateProperty<ReportExpression>(carbonObject, "Caption", () => originalObject.Caption, filterProvider);
            CreateProperty<String>(carbonObject, "CaptionLocID", () => originalObject.CaptionLocID, filterProvider);
            CreateProperty<ReportExpression<ChartAxisTitlePositions>>(carbonObject, "Position", () => originalObject.Position, filterProvider);
            CreateObject<Style>(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<TextOrientations>>(carbonObject, "TextOrientation", () => originalObject.TextOrientation, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
