using System;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.ReportingServices.RdlObjectModel;
using System.Globalization;
using System.CodeDom.Compiler;

// ---------------------
// RDLOM Object Handlers
namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	/// <summary>
	/// Provider: MAPBORDERSKIN - ProviderShell:MAPBORDERSKIN
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomMapBorderSkin : RdlomExtractBase
	{
		public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.MapBorderSkin originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MapBorderSkin", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			CreateProperty(carbonObject, "MapBorderSkinType", () => { return originalObject.MapBorderSkinType; }, filterProvider);
			CreateObject(carbonObject, "Style", () => { return originalObject.Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
	}
}
