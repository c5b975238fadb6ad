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
	public class RdlomDefaultValue : RdlomExtractBase
	{
		public static ICarbonObject Read(DefaultValue originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DefaultValue", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			ProviderExtractBase.CreateObject<DataSetReference>(carbonObject, "DataSetReference", () => { return originalObject.DataSetReference; }, RdlomDataSetReference.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateObject<IList<ReportExpression?>>(carbonObject, "Values", () => { return originalObject.Values; }, RdlomIList_OfNullable_OfReportExpression.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}
	}
}
