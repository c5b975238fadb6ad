/*
 * Reads the five image settings of a TopImage into a carbon object: hue colour, MIME type, source,
 * transparent colour and value. These are the same members, with the same types and order, as in
 * RdlomTickMarkImage, so changes to the image mapping need to be made in both places. The calls
 * sit between start and finish log lines.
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
	public class RdlomTopImage : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
	{
		public static ICarbonObject Read(TopImage originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			// With parent "Gauge1" and object "Top" this logs "Gauge1.Top : TopImage". With no
			// parent it logs ".Top".
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TopImage", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			
				
            // Passes each getter as a lambda to CreateProperty along with the filter provider.
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "HueColor", () => originalObject.HueColor, filterProvider);
				
            CreateProperty<ReportExpression>(carbonObject, "MIMEType", () => originalObject.MIMEType, filterProvider);
				
            CreateProperty<ReportExpression<SourceType>>(carbonObject, "Source", () => originalObject.Source, filterProvider);
				
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "TransparentColor", () => originalObject.TransparentColor, filterProvider);
				
            CreateProperty<ReportExpression>(carbonObject, "Value", () => originalObject.Value, filterProvider);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			// Hands the caller's object back.
			return carbonObject;
		}
	}	
}
