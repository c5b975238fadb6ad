using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomIList_OfQueryParameter : RdlomExtractBase
	{

		static void PostProcessCarbonObject(ref IList<global::Microsoft.ReportingServices.RdlObjectModel.QueryParameter> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
		{

			carbonObject.UniqueifyChildObjectNamesByIndex();
		
		}

		public static ICarbonObject Read(IList<global::Microsoft.ReportingServices.RdlObjectModel.QueryParameter> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
		{
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IList_OfQueryParameter", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName ) );

			CreateCollection<global::Microsoft.ReportingServices.RdlObjectModel.QueryParameter, IList<global::Microsoft.ReportingServices.RdlObjectModel.QueryParameter>>(originalObject, carbonObject, RdlomQueryParameter.Read, ( item ) => item.Name, filterProvider, reporter, referenceResolver); 

			PostProcessCarbonObject( ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount );

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}
	}
}
