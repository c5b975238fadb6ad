using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomIList_OfParameterValue : RdlomExtractBase
	{

		public static ICarbonObject Read(IList<global::Microsoft.ReportingServices.RdlObjectModel.ParameterValue> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
		{
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IList_OfParameterValue", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName ) );

			int ItemIndex = 0; CreateCollection<global::Microsoft.ReportingServices.RdlObjectModel.ParameterValue, IList<global::Microsoft.ReportingServices.RdlObjectModel.ParameterValue>>(originalObject, carbonObject, RdlomParameterValue.Read, ( item ) => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver); 

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}


	}
}
