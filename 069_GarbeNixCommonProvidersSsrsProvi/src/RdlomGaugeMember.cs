namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using Microsoft.ReportingServices.RdlObjectModel;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomGaugeMember : RdlomExtractBase
    {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.GaugeMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GaugeMember", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateObject<GaugeMember>(carbonObject, "ChildGaugeMember", () => (originalObject.ChildGaugeMember), Read, filterProvider, reporter, referenceResolver);
            CreateObject<Group>(carbonObject, "Group", () => (((HierarchyMember)originalObject).Group), RdlomGroup.Read, filterProvider, reporter, referenceResolver);
            CreateObject<IList<SortExpression>>(carbonObject, "SortExpressions", () => (originalObject.SortExpressions), RdlomIList_OfSortExpression.Read, filterProvider, reporter, referenceResolver);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
