namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Data.SqlClient;
    using System.Globalization;
    using Microsoft.SqlServer.Server;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using ReportItem=Microsoft.ReportingServices.RdlObjectModel.ReportItem;
    using Microsoft.ReportingServices.RdlObjectModel;
    
    
    /// <summary>
    /// Provides serialization and converstion logic for Microsoft.ReportingServices.RdlObjectModel.ChartGridLines {ChartGridLines}
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartGridLines : RdlomExtractBase
    {
        /// <summary>
        /// Read the original Microsoft.ReportingServices.RdlObjectModel.ChartGridLines object and create/return our version
        /// </summary>
        public static ICarbonObject Read(ChartGridLines originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName, "ChartGridLines"));
            
            CreateProperty(carbonObject,
            "Enabled",() => originalObject.Enabled, filterProvider);
            
            CreateProperty(carbonObject,
            "Interval",() => originalObject.Interval, filterProvider);
            
            CreateProperty(carbonObject,
            "IntervalOffset",() => originalObject.IntervalOffset, filterProvider);
            
            CreateProperty(carbonObject,
            "IntervalOffsetType",() => originalObject.IntervalOffsetType, filterProvider);
            
            CreateProperty(carbonObject,
            "IntervalType",() => originalObject.IntervalType, filterProvider);
            
            CreateObject(carbonObject, "Style", () => originalObject.Style as Microsoft.ReportingServices.RdlObjectModel.Style, converter:RdlomStyle.Read, filterProvider:filterProvider, reporter:reporter, referenceResolver:referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
