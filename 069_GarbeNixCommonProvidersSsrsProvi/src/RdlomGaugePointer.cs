namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;

    using Microsoft.ReportingServices.RdlObjectModel;

    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    /// <summary>
    /// A RdlomGaugePointer holds all the values of a GaugePointer Object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomGaugePointer : RdlomExtractBase
    {
        /// <summary>
        /// Read all the properties and objects of a GaugePointer object.
        /// </summary>
        /// <param name="originalObject">The GaugePointer runtime object.</param>
        /// <param name="carbonObject">A "blank" carbon object to fill with values.</param>
        /// <param name="filterProvider">The filter provider to exclude any objects.</param>
        /// <param name="reporter">The reporter in which to report status and progress to.</param>
        /// <param name="referenceResolver">The reference resolver to find/store reference objects.</param>
        /// <param name="itemIndex">The index of the object being processed in relation to the total number of objects.</param>
        /// <param name="itemsCount">The total number of objects being processed.</param>
        /// <returns>The completed CarbonObject that represents the original GaugePointer object.</returns>
        public static ICarbonObject Read(GaugePointer originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GaugePointer", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            CreateObject(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "BarStart", () => originalObject.BarStart, filterProvider);
            CreateProperty(carbonObject, "DistanceFromScale", () => originalObject.DistanceFromScale, filterProvider);
            CreateObject(carbonObject, "GaugeInputValue", () => originalObject.GaugeInputValue, RdlomGaugeInputValue.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
            CreateProperty(carbonObject, "MarkerLength", () => originalObject.MarkerLength, filterProvider);
            CreateProperty(carbonObject, "MarkerStyle", () => originalObject.MarkerStyle, filterProvider);
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
            CreateProperty(carbonObject, "Placement", () => originalObject.Placement, filterProvider);
            CreateObject(carbonObject, "PointerImage", () => originalObject.PointerImage, RdlomPointerImage.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "SnappingEnabled", () => originalObject.SnappingEnabled, filterProvider);
            CreateProperty(carbonObject, "SnappingInterval", () => originalObject.SnappingInterval, filterProvider);
            CreateObject(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
            CreateProperty(carbonObject, "Width", () => originalObject.Width, filterProvider);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
