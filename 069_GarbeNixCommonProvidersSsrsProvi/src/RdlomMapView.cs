/*
 * Records the single Zoom value of a MapView as a property on the given carbon node, logging
 * before and after, and returns that same node. It is reached from MapViewport through its MapView
 * member.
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
	public class RdlomMapView : RdlomExtractBase
	{
        public static ICarbonObject Read(MapView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MapView", (carbonObject.Parent == null) ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            // Zoom is kept as ReportExpression<double>, the same type that MapViewport uses for
            // MaximumZoom and MinimumZoom.
            CreateProperty<ReportExpression<double>>(carbonObject, "Zoom", delegate { return originalObject.Zoom; }, filterProvider);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
		}
	}
}
