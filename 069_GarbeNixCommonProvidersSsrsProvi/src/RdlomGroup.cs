using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using CF = GarbeNix.CarbonFramework;
using PW = GarbeNix.Common.Providers;
using PWSsrs = GarbeNix.Common.Providers.Ssrs;
using PWTypes = Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomGroup : PWSsrs.RdlomExtractBase
    {
        public static CF.ICarbonObject Read(PWTypes.Group originalObject, CF.ICarbonObject carbonObject, CF.IFilterProvider filterProvider, CF.Providers.IProgressReporter reporter, CF.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Group", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

        		CreateProperty<string>(carbonObject, "DataElementName", () => { return originalObject.DataElementName; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.DataElementOutputTypes>(carbonObject, "DataElementOutput", () => { return originalObject.DataElementOutput; }, filterProvider);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "DocumentMapLabel", () => { return originalObject.DocumentMapLabel; }, filterProvider);
		CreateProperty<string>(carbonObject, "DocumentMapLabelLocID", () => { return originalObject.DocumentMapLabelLocID; }, filterProvider);
		CreateProperty<string>(carbonObject, "DomainScope", () => { return originalObject.DomainScope; }, filterProvider);
		CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.Filter>>(carbonObject, "Filters", () => { return originalObject.Filters; }, RdlomIList_OfFilter.Read, filterProvider, reporter, referenceResolver);
		CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>>(carbonObject, "GroupExpressions", () => { return originalObject.GroupExpressions; }, RdlomIList_OfReportExpression.Read, filterProvider, reporter, referenceResolver);
		CreateProperty<string>(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
		CreateObject<Microsoft.ReportingServices.RdlObjectModel.PageBreak>(carbonObject, "PageBreak", () => { return originalObject.PageBreak; }, RdlomPageBreak.Read, filterProvider, reporter, referenceResolver);
		CreateObject<Microsoft.ReportDesigner.PageBreakProperties>(carbonObject, "PageBreakProperties", () => { return originalObject.PageBreakProperties; }, RdlomPageBreakProperties.Read, filterProvider, reporter, referenceResolver);
		CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "PageName", () => { return originalObject.PageName; }, filterProvider);
		CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>>(carbonObject, "ReGroupExpressions", () => { return originalObject.ReGroupExpressions; }, RdlomIList_OfReportExpression.Read, filterProvider, reporter, referenceResolver);
		CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.Variable>>(carbonObject, "Variables", () => { return originalObject.Variables; }, RdlomIList_OfVariable.Read, filterProvider, reporter, referenceResolver);
        PWSsrs.RdlomExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
