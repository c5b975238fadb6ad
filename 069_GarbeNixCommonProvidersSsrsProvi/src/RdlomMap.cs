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
	/// Provider: MAP - ProviderShell:MAP
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomMap : RdlomExtractBase
	{
		public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.Map originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Map", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			CreateObject(carbonObject, "ActionInfo", () => { return originalObject.ActionInfo; }, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "AllowInHeaderFooter", () => { return originalObject.AllowInHeaderFooter; }, filterProvider);
			CreateProperty(carbonObject, "AntiAliasing", () => { return originalObject.AntiAliasing; }, filterProvider);
			CreateProperty(carbonObject, "Bookmark", () => { return originalObject.Bookmark; }, filterProvider);
			CreateObject(carbonObject, "ContainedReportItems", () => { return originalObject.ContainedReportItems; }, RdlomIEnumerable_OfReportItem.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "CustomProperties", () => { return originalObject.CustomProperties; }, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "DataElementName", () => { return originalObject.DataElementName; }, filterProvider);
			CreateProperty(carbonObject, "DataElementOutput", () => { return originalObject.DataElementOutput; }, filterProvider);
			CreateProperty(carbonObject, "DocumentMapLabel", () => { return originalObject.DocumentMapLabel; }, filterProvider);
			CreateProperty(carbonObject, "DocumentMapLabelLocID", () => { return originalObject.DocumentMapLabelLocID; }, filterProvider);
			CreateProperty(carbonObject, "Height", () => { return originalObject.Height; }, filterProvider);
			CreateProperty(carbonObject, "Left", () => { return originalObject.Left; }, filterProvider);
			CreateObject(carbonObject, "MapBorderSkin", () => { return originalObject.MapBorderSkin; }, RdlomMapBorderSkin.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "MapColorScale", () => { return originalObject.MapColorScale; }, RdlomMapColorScale.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "MapDataRegions", () => { return originalObject.MapDataRegions; }, RdlomIList_OfMapDataRegion.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "MapDistanceScale", () => { return originalObject.MapDistanceScale; }, RdlomMapDistanceScale.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "MapLayers", () => { return originalObject.MapLayers; }, RdlomIList_OfMapLayer.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "MapLegends", () => { return originalObject.MapLegends; }, RdlomIList_OfMapLegend.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "MapTitles", () => { return originalObject.MapTitles; }, RdlomIList_OfMapTitle.Read, filterProvider, reporter, referenceResolver);
			CreateObject(carbonObject, "MapViewport", () => { return originalObject.MapViewport; }, RdlomMapViewport.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "MaximumSpatialElementCount", () => { return originalObject.MaximumSpatialElementCount; }, filterProvider);
			CreateProperty(carbonObject, "MaximumTotalPointCount", () => { return originalObject.MaximumTotalPointCount; }, filterProvider);
			CreateProperty(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider);
			CreateObject(carbonObject, "PageBreak", () => { return originalObject.PageBreak; }, RdlomPageBreak.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "PageName", () => { return originalObject.PageName; }, filterProvider);
			CreateProperty(carbonObject, "RepeatWith", () => { return originalObject.RepeatWith; }, filterProvider);
			CreateProperty(carbonObject, "ShadowIntensity", () => { return originalObject.ShadowIntensity; }, filterProvider);
			CreateObject(carbonObject, "Style", () => { return originalObject.Style; }, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "TextAntiAliasingQuality", () => { return originalObject.TextAntiAliasingQuality; }, filterProvider);
			CreateProperty(carbonObject, "TileLanguage", () => { return originalObject.TileLanguage; }, filterProvider);
			CreateProperty(carbonObject, "ToolTip", () => { return originalObject.ToolTip; }, filterProvider);
			CreateProperty(carbonObject, "ToolTipLocID", () => { return originalObject.ToolTipLocID; }, filterProvider);
			CreateProperty(carbonObject, "Top", () => { return originalObject.Top; }, filterProvider);
			CreateObject(carbonObject, "Visibility", () => { return originalObject.Visibility; }, RdlomVisibility.Read, filterProvider, reporter, referenceResolver);
			CreateProperty(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider);
			CreateProperty(carbonObject, "ZIndex", () => { return originalObject.ZIndex; }, filterProvider);
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
	}
}
