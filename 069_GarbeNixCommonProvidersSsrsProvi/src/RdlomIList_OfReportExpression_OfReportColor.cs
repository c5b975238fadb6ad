using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomIList_OfReportExpression_OfReportColor : RdlomExtractBase
	{

		public static ICarbonObject Read(IList<global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportColor>> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
		{
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IList_OfReportExpression_OfReportColor", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName ) );

			int ItemIndex = 0;
			CarbonObject itemsCarbonObject = new CarbonObject("Item", typeof(global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportColor>));
			carbonObject.Add(itemsCarbonObject);
			foreach(var item in originalObject) {
				ItemIndex++;
				itemsCarbonObject.Properties.Set(new CarbonProperty(string.Format("Item Value {0}", ItemIndex), typeof(global::Microsoft.ReportingServices.RdlObjectModel.ReportExpression<global::Microsoft.ReportingServices.RdlObjectModel.ReportColor>), (Convert.ToString(item, CultureInfo.CurrentCulture))));
			}
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}


	}
}
