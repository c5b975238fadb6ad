/*
 * Reads the five image settings of a TickMarkImage into a carbon object as expression-typed
 * properties: hue colour, transparent colour, MIME type, source and value. RdlomTickMarkStyle
 * passes this Read to CreateObject as the reader for its TickMarkImage member, so this signature
 * has to keep matching the delegate that CreateObject expects.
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
	public class RdlomTickMarkImage : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
	{
		public static ICarbonObject Read(TickMarkImage originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			// With parent "Ticks" and object "Img" this logs "Ticks.Img : TickMarkImage". With no
			// parent it logs ".Img".
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TickMarkImage", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			
				
            // The colour members are typed ReportExpression<ReportColor>, while MIMEType and Value
            // use the untyped ReportExpression.
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "HueColor", () => originalObject.HueColor, filterProvider);
				
            CreateProperty<ReportExpression>(carbonObject, "MIMEType", () => originalObject.MIMEType, filterProvider);
				
            CreateProperty<ReportExpression<SourceType>>(carbonObject, "Source", () => originalObject.Source, filterProvider);
				
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "TransparentColor", () => originalObject.TransparentColor, filterProvider);
				
            CreateProperty<ReportExpression>(carbonObject, "Value", () => originalObject.Value, filterProvider);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
	}	
}
