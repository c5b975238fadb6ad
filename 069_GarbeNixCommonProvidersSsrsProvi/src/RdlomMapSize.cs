/*
 * Records the three sizing values of a MapSize (Height, Unit and Width) as properties on the given
 * carbon node, each read through a delegate and passed with the filter provider, between a start
 * and a finish log line. It creates no child objects.
 */
using System;

using System.Globalization;

using Microsoft.ReportingServices.RdlObjectModel;
using log4net;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.Providers.SsrsProviderShell;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomMapSize : RdlomExtractBase
	{
        public static ICarbonObject Read(MapSize originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
            // With no parent the name part is empty, so a node named Size1 logs "Began Processing
            // Object .Size1 : MapSize"; the node and its parent must implement
            // ICarbonObjectNameTree or the cast throws.
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MapSize", (carbonObject.Parent == null) ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateProperty<ReportExpression<double>>(carbonObject, "Height", delegate { return originalObject.Height; }, filterProvider);
            CreateProperty<ReportExpression<MapUnits>>(carbonObject, "Unit", delegate { return originalObject.Unit; }, filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "Width", delegate { return originalObject.Width; }, filterProvider);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
		}
	}
}
