using System;
using System.Globalization;
using System.Resources;
using Microsoft.ReportingServices.RdlObjectModel;
using GarbeNix.CarbonFramework;
using GarbeNix.Common;
using GarbeNix.Common.Providers;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomScaleLabels : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ScaleLabels originalObject,
            ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : ScaleLabels",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            //AllowUpsideDown
            CreateProperty(carbonObject, "AllowUpsideDown", () => originalObject.AllowUpsideDown, filterProvider);
            //DistanceFromScale
            CreateProperty(carbonObject, "DistanceFromScale", () => originalObject.DistanceFromScale, filterProvider);
            //FontAngle
            CreateProperty(carbonObject, "FontAngle", () => originalObject.FontAngle, filterProvider);
            //Hidden
            CreateProperty(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
            //Interval
            CreateProperty(carbonObject, "Interval", () => originalObject.Interval, filterProvider);
            //IntervalOffset
            CreateProperty(carbonObject, "IntervalOffset", () => originalObject.IntervalOffset, filterProvider);
            //Placement
            CreateProperty(carbonObject, "Placement", () => originalObject.Placement, filterProvider);
            //RotateLabels
            CreateProperty(carbonObject, "RotateLabels", () => originalObject.RotateLabels, filterProvider);
            //ShowEndLabels
            CreateProperty(carbonObject, "ShowEndLabels", () => originalObject.ShowEndLabels, filterProvider);
            //Style
                //Microsoft.ReportingServices.RdlObjectModel.Style
            CreateObject(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            //UseFontPercent
            CreateProperty(carbonObject, "UseFontPercent", () => originalObject.UseFontPercent, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
