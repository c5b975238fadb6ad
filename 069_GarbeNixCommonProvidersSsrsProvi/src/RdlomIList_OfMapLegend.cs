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
	public class RdlomIList_OfMapLegend : RdlomExtractBase
	{
		public static ICarbonObject Read(IList<MapLegend> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IList_OfMapLegend", carbonObject.Parent == null ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
			CreateCollection(originalObject, carbonObject, RdlomMapLegend.Read, item => item.Name, filterProvider, reporter, referenceResolver);
			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
			return carbonObject;
		}
	}
}
