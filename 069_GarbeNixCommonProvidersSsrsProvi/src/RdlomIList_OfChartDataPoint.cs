using System;
using System.Collections.Generic;
using System.Data.Odbc;
using Microsoft.ReportingServices.RdlObjectModel;
using System.Collections;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using System.CodeDom.Compiler;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfChartDataPoint : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<ChartDataPoint> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfChartDataPoint", carbonObject.Parent == null ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
            Int32 ItemIndex = 0;
            ProviderExtractBase.CreateCollection<ChartDataPoint, IList<ChartDataPoint>>(originalObject, carbonObject, RdlomChartDataPoint.Read, item => { return ProviderExtractBase.CreateLabel("Item", ref ItemIndex); }, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture,"Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
