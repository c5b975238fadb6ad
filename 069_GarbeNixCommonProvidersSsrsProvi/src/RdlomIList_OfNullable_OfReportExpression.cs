using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;

using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomIList_OfNullable_OfReportExpression : RdlomExtractBase
	{
		public static ICarbonObject Read(IList<ReportExpression?> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IList_OfNullable_OfReportExpression", carbonObject.Parent == null ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			var count = 0;
			CarbonObject collectionObject;
			carbonObject.Add(collectionObject = new CarbonObject(
				"Item",
				typeof(ReportExpression?)));
			foreach(var item in originalObject)
			{
				++count;
				collectionObject.Properties.Set(new CarbonProperty(
					String.Format("Item Value {0}", count),
					typeof(ReportExpression?),
					Convert.ToString(item, System.Globalization.CultureInfo.CurrentCulture)));
			}
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
			return carbonObject;
		}
	}
}
