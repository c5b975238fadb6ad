using System;
using System.CodeDom.Compiler;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
	public class RdlomFrameImage : RdlomExtractBase
	{
		public static ICarbonObject Read(FrameImage originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : FrameImage", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			ProviderExtractBase.CreateProperty(carbonObject, "ClipImage", () => { return originalObject.ClipImage; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "HueColor", () => { return originalObject.HueColor; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "MIMEType", () => { return ((BaseGaugeImage)originalObject).MIMEType; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Source", () => { return ((BaseGaugeImage)originalObject).Source; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Transparency", () => { return originalObject.Transparency; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "TransparentColor", () => { return ((BaseGaugeImage)originalObject).TransparentColor; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Value", () => { return ((BaseGaugeImage)originalObject).Value; }, filterProvider);
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}
	}
}
