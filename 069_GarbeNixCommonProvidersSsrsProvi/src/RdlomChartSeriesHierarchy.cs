namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssrs;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;

    /// <summary>
    /// Class containing the logic to read a ChartSeriesHierarchy Object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartSeriesHierarchy : RdlomExtractBase
    {
        /// <summary>
        /// Reads a ChartSeriesHierarchy object.
        /// </summary>
        /// <returns>
        ///  An instance of ICarbonObject.
        /// </returns>
        public static ICarbonObject Read(
                ChartSeriesHierarchy originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                int itemIndex,
                int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartSeriesHierarchy", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
      
            CreateObject<IList<ChartMember>>(carbonObject, "ChartMembers", () => originalObject.ChartMembers, RdlomIList_OfChartMember.Read, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
