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
    /// Provides serialization and converstion logic for Microsoft.ReportingServices.RdlObjectModel.ChartElementPosition {ChartElementPosition}
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartElementPosition : RdlomExtractBase
    {
        /// <summary>
        /// Read the original Microsoft.ReportingServices.RdlObjectModel.ChartElementPosition object and create/return our version
        /// </summary>
        public static ICarbonObject Read(ChartElementPosition originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName, "ChartElementPosition"));
            
            CreateProperty(carbonObject,
            "Height",() => originalObject.Height, filterProvider);
            
            CreateProperty(carbonObject,
            "Left",() => originalObject.Left, filterProvider);
            
            CreateProperty(carbonObject,
            "Top",() => originalObject.Top, filterProvider);
            
            CreateProperty(carbonObject,
            "Width",() => originalObject.Width, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
