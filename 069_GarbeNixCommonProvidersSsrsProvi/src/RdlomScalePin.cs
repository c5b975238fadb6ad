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
    public class RdlomScalePin : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ScalePin originalObject,
            ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter,
            IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : ScalePin",
                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            //DistanceFromScale
            CreateProperty(carbonObject, "DistanceFromScale", () => originalObject.DistanceFromScale, filterProvider);
            //Enable
            CreateProperty(carbonObject, "Enable", () => originalObject.Enable, filterProvider);
            //EnableGradient
            CreateProperty(carbonObject, "EnableGradient", () => originalObject.EnableGradient, filterProvider);
            //GradientDensity
            CreateProperty(carbonObject, "GradientDensity", () => originalObject.GradientDensity, filterProvider);
            //Hidden
            CreateProperty(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
            //Length
            CreateProperty(carbonObject, "Length", () => originalObject.Length, filterProvider);
            //Location
            CreateProperty(carbonObject, "Location", () => originalObject.Location, filterProvider);
            //PinLabel
                //Microsoft.ReportingServices.RdlObjectModel.PinLabel
            CreateObject(carbonObject, "PinLabel", () => originalObject.PinLabel, RdlomPinLabel.Read, filterProvider, reporter, referenceResolver);
            //Placement
            CreateProperty(carbonObject, "Placement", () => originalObject.Placement, filterProvider);
            //Shape
            CreateProperty(carbonObject, "Shape", () => originalObject.Shape, filterProvider);
            //Style
                //Microsoft.ReportingServices.RdlObjectModel.Style
            CreateObject(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            //TickMarkImage
                //Microsoft.ReportingServices.RdlObjectModel.TickMarkImage
            CreateObject(carbonObject, "TickMarkImage", () => originalObject.TickMarkImage, RdlomTickMarkImage.Read, filterProvider, reporter, referenceResolver);
            //Width
            CreateProperty(carbonObject, "Width", () => originalObject.Width, filterProvider);

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
                carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
