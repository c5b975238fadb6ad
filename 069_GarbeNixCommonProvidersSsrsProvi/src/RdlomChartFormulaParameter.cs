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
    /// Provides serialization and converstion logic for Microsoft.ReportingServices.RdlObjectModel.ChartFormulaParameter {ChartFormulaParameter}
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartFormulaParameter : RdlomExtractBase
    {
        /// <summary>
        /// Read the original Microsoft.ReportingServices.RdlObjectModel.ChartFormulaParameter object and create/return our version
        /// </summary>
        public static ICarbonObject Read(ChartFormulaParameter originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName, "ChartFormulaParameter"));
            
            CreateProperty(carbonObject,
            "Name",() => originalObject.Name, filterProvider);
            
            CreateProperty(carbonObject,
            "Source",() => originalObject.Source, filterProvider);
            
            CreateProperty(carbonObject,
            "Value",() => originalObject.Value, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
