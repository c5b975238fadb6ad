namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomMapColorScale : RdlomExtractBase
    {
        public static ICarbonObject Read(
            MapColorScale originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : MapColorScale",
                    carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                    ((ICarbonObjectNameTree) carbonObject).ObjectName));
            CreateObject(
                carbonObject,
                "ActionInfo",
                () => originalObject.ActionInfo,
                RdlomActionInfo.Read,
                filterProvider,
                reporter,
                referenceResolver);
            CreateProperty(
                carbonObject,
                "BottomMargin",
                () => originalObject.BottomMargin,
                filterProvider);
            CreateProperty(
                carbonObject,
                "ColorBarBorderColor",
                () => originalObject.ColorBarBorderColor,
                filterProvider);
            CreateProperty(
                carbonObject,
                "DockOutsideViewport",
                () => originalObject.DockOutsideViewport,
                filterProvider);
            CreateProperty(
                carbonObject,
                "Hidden",
                () => originalObject.Hidden,
                filterProvider);
            CreateProperty(
                carbonObject,
                "HideEndLabels",
                () => originalObject.HideEndLabels,
                filterProvider);
            CreateProperty(
                carbonObject,
                "LabelBehavior",
                () => originalObject.LabelBehavior,
                filterProvider);
            CreateProperty(
                carbonObject,
                "LabelFormat",
                () => originalObject.LabelFormat,
                filterProvider);
            CreateProperty(
                carbonObject,
                "LabelInterval",
                () => originalObject.LabelInterval,
                filterProvider);
            CreateProperty(
                carbonObject,
                "LabelPlacement",
                () => originalObject.LabelPlacement,
                filterProvider);
            CreateProperty(
                carbonObject,
                "LeftMargin",
                () => originalObject.LeftMargin,
                filterProvider);
            CreateObject(
                carbonObject,
                "MapColorScaleTitle",
                () => originalObject.MapColorScaleTitle,
                RdlomMapColorScaleTitle.Read,
                filterProvider,
                reporter,
                referenceResolver);
            CreateObject(
                carbonObject,
                "MapLocation",
                () => originalObject.MapLocation,
                RdlomMapLocation.Read,
                filterProvider,
                reporter,
                referenceResolver);
            CreateObject(
                carbonObject,
                "MapSize",
                () => originalObject.MapSize,
                RdlomMapSize.Read,
                filterProvider,
                reporter,
                referenceResolver);
            CreateProperty(
                carbonObject,
                "NoDataText",
                () => originalObject.NoDataText,
                filterProvider);
            CreateProperty(
                carbonObject,
                "Position",
                () => originalObject.Position,
                filterProvider);
            CreateProperty(
                carbonObject,
                "RangeGapColor",
                () => originalObject.RangeGapColor,
                filterProvider);
            CreateProperty(
                carbonObject,
                "RightMargin",
                () => originalObject.RightMargin,
                filterProvider);
            CreateObject(
                carbonObject,
                "Style",
                () => originalObject.Style,
                RdlomStyle.Read,
                filterProvider,
                reporter,
                referenceResolver);
            CreateProperty(
                carbonObject,
                "TickMarkLength",
                () => originalObject.TickMarkLength,
                filterProvider);
            CreateProperty(
                carbonObject,
                "ToolTip",
                () => originalObject.ToolTip,
                filterProvider);
            CreateProperty(
                carbonObject,
                "TopMargin",
                () => originalObject.TopMargin,
                filterProvider);
            CreateProperty(
                carbonObject,
                "ZIndex",
                () => originalObject.ZIndex,
                filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree) carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
