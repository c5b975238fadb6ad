using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomIList_OfSortExpression : RdlomExtractBase
	{

		public static ICarbonObject Read(IList<global::Microsoft.ReportingServices.RdlObjectModel.SortExpression> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
		{
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : IList_OfSortExpression", (carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName ) );

			int ItemIndex = 0; CreateCollection<global::Microsoft.ReportingServices.RdlObjectModel.SortExpression, IList<global::Microsoft.ReportingServices.RdlObjectModel.SortExpression>>(originalObject, carbonObject, RdlomSortExpression.Read, ( item ) => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver); 

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}


	}
}
