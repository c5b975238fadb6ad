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
    /// Provides serialization and converstion logic for Microsoft.ReportingServices.RdlObjectModel.ChartDataPointValues {ChartDataPointValues}
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartDataPointValues : RdlomExtractBase
    {
        /// <summary>
        /// Read the original Microsoft.ReportingServices.RdlObjectModel.ChartDataPointValues object and create/return our version
        /// </summary>
        public static ICarbonObject Read(ChartDataPointValues originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName, "ChartDataPointValues"));
            
            CreateProperty(carbonObject,
            "End",() => originalObject.End, filterProvider);
            
            CreateProperty(carbonObject,
            "High",() => originalObject.High, filterProvider);
            
            CreateProperty(carbonObject,
            "Low",() => originalObject.Low, filterProvider);
            
            CreateProperty(carbonObject,
            "Mean",() => originalObject.Mean, filterProvider);
            
            CreateProperty(carbonObject,
            "Median",() => originalObject.Median, filterProvider);
            
            CreateProperty(carbonObject,
            "Size",() => originalObject.Size, filterProvider);
            
            CreateProperty(carbonObject,
            "Start",() => originalObject.Start, filterProvider);
            
            CreateProperty(carbonObject,
            "X",() => originalObject.X, filterProvider);
            
            CreateProperty(carbonObject,
            "Y",() => originalObject.Y, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
