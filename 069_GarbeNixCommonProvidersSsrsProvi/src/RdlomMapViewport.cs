/*
 * Transfers a MapViewport onto a carbon node, visiting its twenty-one members in alphabetical
 * order of their names. The margins, coordinate system, projection settings, zoom limits and
 * ZIndex become properties passed with the filter provider. MapLimits, MapLocation, the two
 * grid-line sets, MapSize, MapView and Style go to their own readers with the reporter and
 * reference resolver. Reading a viewport therefore also runs RdlomMapView, RdlomMapSize and the
 * other nested readers before the finish line is logged.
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
	public class RdlomMapViewport : RdlomExtractBase
	{
        public static ICarbonObject Read(MapViewport originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
            // The log prefix is the parent's ObjectName, or empty when Parent is null; the casts
            // require the node and its parent to implement ICarbonObjectNameTree.
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MapViewport", (carbonObject.Parent == null) ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "BottomMargin", delegate { return originalObject.BottomMargin; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "ContentMargin", delegate { return originalObject.ContentMargin; }, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "GridUnderContent", delegate { return originalObject.GridUnderContent; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "LeftMargin", delegate { return originalObject.LeftMargin; }, filterProvider);
            CreateProperty<ReportExpression<MapCoordinateSystems>>(carbonObject, "MapCoordinateSystem", delegate { return originalObject.MapCoordinateSystem; }, filterProvider);
            // Nested objects receive the reporter and reference resolver, while the plain
            // properties around them receive only the filter provider.
            CreateObject<MapLimits>(carbonObject, "MapLimits", delegate { return originalObject.MapLimits; }, RdlomMapLimits.Read, filterProvider, reporter, referenceResolver);
            CreateObject<MapLocation>(carbonObject, "MapLocation", delegate { return originalObject.MapLocation; }, RdlomMapLocation.Read, filterProvider, reporter, referenceResolver);
            // MapMeridians and MapParallels share the type MapGridLines and the reader
            // RdlomMapGridLines.Read; only the name string tells the two children apart, so the
            // two names must stay distinct.
            CreateObject<MapGridLines>(carbonObject, "MapMeridians", delegate { return originalObject.MapMeridians; }, RdlomMapGridLines.Read, filterProvider, reporter, referenceResolver);
            CreateObject<MapGridLines>(carbonObject, "MapParallels", delegate { return originalObject.MapParallels; }, RdlomMapGridLines.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<MapProjections>>(carbonObject, "MapProjection", delegate { return originalObject.MapProjection; }, filterProvider);
            CreateObject<MapSize>(carbonObject, "MapSize", delegate { return originalObject.MapSize; }, RdlomMapSize.Read, filterProvider, reporter, referenceResolver);
            // MapView is read by RdlomMapView.Read, which records Zoom, while MaximumZoom and
            // MinimumZoom are kept as properties of this node.
            CreateObject<MapView>(carbonObject, "MapView", delegate { return originalObject.MapView; }, RdlomMapView.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<double>>(carbonObject, "MaximumZoom", delegate { return originalObject.MaximumZoom; }, filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "MinimumZoom", delegate { return originalObject.MinimumZoom; }, filterProvider);
            // The projection centre is kept as two separate double expressions, one for X and one
            // for Y.
            CreateProperty<ReportExpression<double>>(carbonObject, "ProjectionCenterX", delegate { return originalObject.ProjectionCenterX; }, filterProvider);
            CreateProperty<ReportExpression<double>>(carbonObject, "ProjectionCenterY", delegate { return originalObject.ProjectionCenterY; }, filterProvider);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "RightMargin", delegate { return originalObject.RightMargin; }, filterProvider);
            // SimplificationResolution is taken as a double expression like the zoom and centre
            // values.
            CreateProperty<ReportExpression<double>>(carbonObject, "SimplificationResolution", delegate { return originalObject.SimplificationResolution; }, filterProvider);
            CreateObject<Style>(carbonObject, "Style", delegate { return originalObject.Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "TopMargin", delegate { return originalObject.TopMargin; }, filterProvider);
            CreateProperty<ReportExpression<int>>(carbonObject, "ZIndex", delegate { return originalObject.ZIndex; }, filterProvider);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            // The same node passed in is returned once all twenty-one members have been processed.
            return carbonObject;
		}
	}
}
