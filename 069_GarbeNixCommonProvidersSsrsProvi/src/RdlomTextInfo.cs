/*
 * Copies nine values from a TextInfo onto a carbon object supplied by the caller: code pages,
 * culture name, LCID, list separator and two flags. Each value goes through one CreateProperty
 * call, and the calls sit between a start log line and a finish log line. Every value is passed as
 * a lambda, so the getter is not read here but left to CreateProperty, together with the filter
 * provider.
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
	public class RdlomTextInfo : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
	{
		/// <summary>
		/// Has the same shape as the readers that other Rdlom classes pass to CreateObject. No
		/// nested object is read here, so only filterProvider is passed on.
		/// </summary>
		public static ICarbonObject Read(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
		{
			// Qualifies the name with the parent's name when there is a parent. A parent "Body"
			// and an object "Tx" log "Body.Tx : TextInfo", and with no parent the empty string
			// gives ".Tx : TextInfo".
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TextInfo", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			
				
            CreateProperty<Int32>(carbonObject, "ANSICodePage", () => originalObject.ANSICodePage, filterProvider);
				
            CreateProperty<String>(carbonObject, "CultureName", () => originalObject.CultureName, filterProvider);
				
            CreateProperty<Int32>(carbonObject, "EBCDICCodePage", () => originalObject.EBCDICCodePage, filterProvider);
				
            CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
				
            CreateProperty<Boolean>(carbonObject, "IsRightToLeft", () => originalObject.IsRightToLeft, filterProvider);
				
            CreateProperty<Int32>(carbonObject, "LCID", () => originalObject.LCID, filterProvider);
				
            CreateProperty<String>(carbonObject, "ListSeparator", () => originalObject.ListSeparator, filterProvider);
				
            CreateProperty<Int32>(carbonObject, "MacCodePage", () => originalObject.MacCodePage, filterProvider);
				
            CreateProperty<Int32>(carbonObject, "OEMCodePage", () => originalObject.OEMCodePage, filterProvider);
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			// Returns the same instance the caller passed in.
			return carbonObject;
		}
	}	
}
