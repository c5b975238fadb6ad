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
	public class RdlomField : RdlomExtractBase
	{
		public static ICarbonObject Read(Field originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Field", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

			ProviderExtractBase.CreateProperty(carbonObject, "Caption", () => { return originalObject.Caption; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "DataField", () => { return originalObject.DataField; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "DefaultAggregateExpression", () => { return originalObject.DefaultAggregateExpression; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "IsCalculatedField", () => { return originalObject.IsCalculatedField; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "TreatAsNumeric", () => { return originalObject.TreatAsNumeric; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "TypeName", () => { return originalObject.TypeName; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "UserDefined", () => { return originalObject.UserDefined; }, filterProvider);
			ProviderExtractBase.CreateProperty(carbonObject, "Value", () => { return originalObject.Value; }, filterProvider);
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}
	}
}
