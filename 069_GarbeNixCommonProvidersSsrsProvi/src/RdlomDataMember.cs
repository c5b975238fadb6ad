using System;
using System.Globalization;
using System.CodeDom.Compiler;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    /// <summary>
    /// Class for RDL.ObjectModel.DataMember
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomDataMember : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.DataMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataMember", (carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>>(
                    carbonObject,
                    "CustomProperties",
                    () => originalObject.CustomProperties,
                    RdlomIList_OfCustomProperty.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.DataMember>>(
                    carbonObject,
                    "DataMembers",
                    () => originalObject.DataMembers,
                    RdlomIList_OfDataMember.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.Group>(
                    carbonObject,
                    "Group",
                    () => originalObject.Group,
                    RdlomGroup.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.SortExpression>>(
                    carbonObject,
                    "SortExpressions",
                    () => originalObject.SortExpressions,
                    RdlomIList_OfSortExpression.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
