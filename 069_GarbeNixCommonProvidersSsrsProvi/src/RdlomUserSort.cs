/*
 * Copies a UserSort's sort expression, its scope and its target onto a carbon object with three
 * CreateProperty calls, between start and finish log lines.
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
	public class RdlomUserSort : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
	{
		public static ICarbonObject Read(UserSort originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			// For parent "Hdr" and object "Sort" this logs "Hdr.Sort : UserSort".
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : UserSort", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			
				
            // The sort expression is a ReportExpression, while the scope and target below are
            // plain strings.
            CreateProperty<ReportExpression>(carbonObject, "SortExpression", () => originalObject.SortExpression, filterProvider);
				
            CreateProperty<String>(carbonObject, "SortExpressionScope", () => originalObject.SortExpressionScope, filterProvider);
				
            CreateProperty<String>(carbonObject, "SortTarget", () => originalObject.SortTarget, filterProvider);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			// Returns the same instance that was passed in.
			return carbonObject;
		}
	}	
}
