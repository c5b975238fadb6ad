namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Globalization;
    using Microsoft.SqlServer.Server;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using ReportItem=Microsoft.ReportingServices.RdlObjectModel.ReportItem;
    using Microsoft.ReportingServices.RdlObjectModel;
    
    
    /// <summary>
    /// Provides serialization and converstion logic for Microsoft.ReportingServices.RdlObjectModel.ChartDerivedSeries {ChartDerivedSeries}
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartDerivedSeries : RdlomExtractBase
    {
        /// <summary>
        /// Read the original Microsoft.ReportingServices.RdlObjectModel.ChartDerivedSeries object and create/return our version
        /// </summary>
        public static ICarbonObject Read(ChartDerivedSeries originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName, "ChartDerivedSeries"));
            
            CreateObject(carbonObject, "ChartFormulaParameters", () => originalObject.ChartFormulaParameters as System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartFormulaParameter>, converter:RdlomIList_OfChartFormulaParameter.Read, filterProvider:filterProvider, reporter:reporter, referenceResolver:referenceResolver);
            
            CreateObject(carbonObject, "ChartSeries", () => originalObject.ChartSeries as Microsoft.ReportingServices.RdlObjectModel.ChartSeries, converter:RdlomChartSeries.Read, filterProvider:filterProvider, reporter:reporter, referenceResolver:referenceResolver);
            
            CreateProperty(carbonObject,
            "DerivedSeriesFormula",() => originalObject.DerivedSeriesFormula, filterProvider);
            
            CreateProperty(carbonObject,
            "SourceChartSeriesName",() => originalObject.SourceChartSeriesName, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
