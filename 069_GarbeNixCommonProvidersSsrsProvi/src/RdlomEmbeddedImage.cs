using System;
using System.CodeDom.Compiler;
using System.Drawing;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using Microsoft.ReportingServices.RdlObjectModel;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
	public class RdlomEmbeddedImage : RdlomExtractBase
	{
		public static ICarbonObject Read(EmbeddedImage originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : EmbeddedImage", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			ProviderExtractBase.CreateProperty(carbonObject, "Height", () => { return originalObject.Height; }, filterProvider);
			ProviderExtractBase.CreateObject<System.Drawing.Image>(carbonObject, "Image", () => { return originalObject.Image; }, RdlomImage.Read, filterProvider, reporter, referenceResolver);
			ProviderExtractBase.CreateProperty(carbonObject, "ImageData", () => { return originalObject.ImageData; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "MIMEType", () => { return originalObject.MIMEType; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Size", () => { return originalObject.Size; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider);
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}
	}
}
