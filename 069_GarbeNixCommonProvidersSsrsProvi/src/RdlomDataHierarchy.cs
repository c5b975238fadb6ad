using System;
using System.Globalization;
using System.CodeDom.Compiler;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    /// <summary>
    /// Class for RDL.ObjectModel.DataHierarchy
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomDataHierarchy : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.DataHierarchy originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataHierarchy", (carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.DataMember>>(
                    carbonObject,
                    "DataMembers",
                    () => originalObject.DataMembers,
                    RdlomIList_OfDataMember.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
