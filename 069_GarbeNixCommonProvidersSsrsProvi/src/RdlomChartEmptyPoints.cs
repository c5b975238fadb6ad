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
    /// Provides serialization and converstion logic for Microsoft.ReportingServices.RdlObjectModel.ChartEmptyPoints {ChartEmptyPoints}
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartEmptyPoints : RdlomExtractBase
    {
        /// <summary>
        /// Read the original Microsoft.ReportingServices.RdlObjectModel.ChartEmptyPoints object and create/return our version
        /// </summary>
        public static ICarbonObject Read(ChartEmptyPoints originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName, "ChartEmptyPoints"));
            
            CreateObject(carbonObject, "ActionInfo", () => originalObject.ActionInfo as Microsoft.ReportingServices.RdlObjectModel.ActionInfo, converter:RdlomActionInfo.Read, filterProvider:filterProvider, reporter:reporter, referenceResolver:referenceResolver);
            
            CreateProperty(carbonObject,
            "AxisLabel",() => originalObject.AxisLabel, filterProvider);
            
            CreateObject(carbonObject, "ChartDataLabel", () => originalObject.ChartDataLabel as Microsoft.ReportingServices.RdlObjectModel.ChartDataLabel, converter:RdlomChartDataLabel.Read, filterProvider:filterProvider, reporter:reporter, referenceResolver:referenceResolver);
            
            CreateObject(carbonObject, "ChartMarker", () => originalObject.ChartMarker as Microsoft.ReportingServices.RdlObjectModel.ChartMarker, converter:RdlomChartMarker.Read, filterProvider:filterProvider, reporter:reporter, referenceResolver:referenceResolver);
            
            CreateObject(carbonObject, "CustomProperties", () => originalObject.CustomProperties as System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>, converter:RdlomIList_OfCustomProperty.Read, filterProvider:filterProvider, reporter:reporter, referenceResolver:referenceResolver);
            
            CreateProperty(carbonObject,
            "ToolTip",() => originalObject.ToolTip, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
