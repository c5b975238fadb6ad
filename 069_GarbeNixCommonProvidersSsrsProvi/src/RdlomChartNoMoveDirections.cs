namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.Common.Providers.Ssrs;
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;

    /// <summary>
    /// Class containing the logic to read a ChartNoMoveDirections Object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChartNoMoveDirections : RdlomExtractBase
    {
        /// <summary>
        /// Reads a ChartNoMoveDirections object.
        /// </summary>
        /// <returns>
        ///  An instance of ICarbonObject.
        /// </returns>
        public static ICarbonObject Read(
                ChartNoMoveDirections originalObject,
                ICarbonObject carbonObject,
                IFilterProvider filterProvider,
                GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                int itemIndex,
                int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ChartNoMoveDirections", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
      
            CreateProperty<ReportExpression<bool>>(carbonObject, "Down", () => originalObject.Down, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "DownLeft", () => originalObject.DownLeft, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "DownRight", () => originalObject.DownRight, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Left", () => originalObject.Left, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Right", () => originalObject.Right, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "Up", () => originalObject.Up, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "UpLeft", () => originalObject.UpLeft, filterProvider);
            CreateProperty<ReportExpression<bool>>(carbonObject, "UpRight", () => originalObject.UpRight, filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
