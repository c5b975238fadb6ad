/*
 * Copies the one InitialState expression of a ToggleImage onto a carbon object, between start and
 * finish log lines.
 */
namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
	using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;				
	using GarbeNix.Common.Providers.Ssrs;
using System.Globalization;
using System.Data.SqlTypes;
using Microsoft.ReportingServices.RdlObjectModel;
	
	[global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomToggleImage : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
	{
		public static ICarbonObject Read(ToggleImage originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			// For parent "Row1" and object "Tg", this logs "Row1.Tg : ToggleImage".
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ToggleImage", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			
				
            // Typed ReportExpression<Boolean>, the member's own type, not a plain bool. The value
            // is passed as a lambda.
            CreateProperty<ReportExpression<Boolean>>(carbonObject, "InitialState", () => originalObject.InitialState, filterProvider);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			// Returns the instance it was given.
			return carbonObject;
		}
	}	
}
