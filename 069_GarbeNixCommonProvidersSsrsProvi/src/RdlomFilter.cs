using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
	public class RdlomFilter : RdlomExtractBase
	{
		public static ICarbonObject Read(Filter originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Filter", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			ProviderExtractBase.CreateProperty(carbonObject, "FilterExpression", () => { return originalObject.FilterExpression; }, filterProvider);
			ProviderExtractBase.CreateObject<IList<ReportExpression>>(carbonObject, "FilterValues", () => { return originalObject.FilterValues; }, RdlomIList_OfReportExpression.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty(carbonObject, "Operator", () => { return originalObject.Operator; }, filterProvider);
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}
	}
}
