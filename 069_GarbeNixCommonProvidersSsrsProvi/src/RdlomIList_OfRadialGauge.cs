using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomIList_OfRadialGauge : RdlomExtractBase
	{

		public static ICarbonObject Read(IList<global::Microsoft.ReportingServices.RdlObjectModel.RadialGauge> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
		{
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IList_OfRadialGauge", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName ) );

			CreateCollection<global::Microsoft.ReportingServices.RdlObjectModel.RadialGauge, IList<global::Microsoft.ReportingServices.RdlObjectModel.RadialGauge>>(originalObject, carbonObject, RdlomRadialGauge.Read, ( item ) => ((global::Microsoft.ReportingServices.RdlObjectModel.GaugePanelItem)item).Name, filterProvider, reporter, referenceResolver); 

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}


	}
}
