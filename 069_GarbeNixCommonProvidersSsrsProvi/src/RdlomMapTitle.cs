/*
 * Transfers a MapTitle onto a carbon node in one pass over its seventeen members, in alphabetical
 * order of their names. Plain values such as Angle, the margins, Hidden, Position, Text and ZIndex
 * become properties passed with the filter provider. ActionInfo, MapLocation, MapSize and Style go
 * to their own readers together with the reporter and reference resolver. The same node comes back
 * to the caller once every member has been handled.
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
	public class RdlomMapTitle : RdlomExtractBase
	{
        public static ICarbonObject Read(MapTitle originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
            // With parent Map1 and node Title1 this logs "Began Processing Object Map1.Title1 :
            // MapTitle".
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MapTitle", (carbonObject.Parent == null) ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            // Each CreateObject call pairs a name with a delegate that fetches the child and the
            // reader that fills it in; fetching the child is left to the base helper through the
            // delegate.
            CreateObject<ActionInfo>(carbonObject, "ActionInfo", delegate { return originalObject.ActionInfo; }, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<double>>(carbonObject, "Angle", delegate { return originalObject.Angle; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "BottomMargin", delegate { return originalObject.BottomMargin; }, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "DockOutsideViewport", delegate { return originalObject.DockOutsideViewport; }, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Hidden", delegate { return originalObject.Hidden; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "LeftMargin", delegate { return originalObject.LeftMargin; }, filterProvider);
            CreateObject<MapLocation>(carbonObject, "MapLocation", delegate { return originalObject.MapLocation; }, RdlomMapLocation.Read, filterProvider, reporter, referenceResolver);
            // MapSize is read by RdlomMapSize.Read, the same reader MapViewport uses, so a change
            // there affects both.
            CreateObject<MapSize>(carbonObject, "MapSize", delegate { return originalObject.MapSize; }, RdlomMapSize.Read, filterProvider, reporter, referenceResolver);
            // Name is the only member here taken as a plain String rather than as a
            // ReportExpression.
            CreateProperty<String>(carbonObject, "Name", delegate { return originalObject.Name; }, filterProvider);
            CreateProperty<ReportExpression<MapPositions>>(carbonObject, "Position", delegate { return originalObject.Position; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "RightMargin", delegate { return originalObject.RightMargin; }, filterProvider);
            CreateObject<Style>(carbonObject, "Style", delegate { return originalObject.Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            // Text and ToolTip use the non-generic ReportExpression, unlike the typed members
            // around them.
            CreateProperty<ReportExpression>(carbonObject, "Text", delegate { return originalObject.Text; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "TextShadowOffset", delegate { return originalObject.TextShadowOffset; }, filterProvider);
            CreateProperty<ReportExpression>(carbonObject, "ToolTip", delegate { return originalObject.ToolTip; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "TopMargin", delegate { return originalObject.TopMargin; }, filterProvider);
            CreateProperty<ReportExpression<int>>(carbonObject, "ZIndex", delegate { return originalObject.ZIndex; }, filterProvider);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            // The node returned is the one passed in, not a new object.
            return carbonObject;
		}
	}
}
