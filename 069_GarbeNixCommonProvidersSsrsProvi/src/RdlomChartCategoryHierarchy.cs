namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using System.Globalization;
    
    
    using Microsoft.ReportingServices.RdlObjectModel;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartCategoryHierarchy : RdlomExtractBase {
        
        public static ICarbonObject Read(ChartCategoryHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartCategoryHierarchy", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateObject<IList<ChartMember>>(carbonObject, "ChartMembers", () => originalObject.ChartMembers, RdlomIList_OfChartMember.Read, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
