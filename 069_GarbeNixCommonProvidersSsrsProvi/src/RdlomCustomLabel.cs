namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using System.Linq.Expressions;
    using System.Runtime.CompilerServices;
    using log4net;
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.Common;
    using GarbeNix.Common.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using MASTER = GarbeNix.Common.Providers.Ssrs;

    /// <summary>
    ///	This class extracts data to a SIFCustomLabel
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomCustomLabel : RdlomExtractBase
    {
        /// <summary>
        ///	Reads all properties of object CustomLabel, into a SIFCustomLabel
        /// </summary>
        /// <param name="originalObject">The strogly typed object being parsed</param>
        /// <param name="carbonObject">The parent SIF object</param>
        /// <param name="filterProvider">Contains rules about what to include in the results</param>
        /// <param name="reporter">Reporting for progress UI</param>
        /// <param name="referenceResolver">Allows for linking of outside tables</param>
        public static ICarbonObject Read(CustomLabel originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CustomLabel", (carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName), ((ICarbonObjectNameTree)carbonObject).ObjectName));

            ProviderExtractBase.CreateProperty<ReportExpression<Boolean>>(carbonObject, "AllowUpsideDown", () => originalObject.AllowUpsideDown, filterProvider);

            ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "DistanceFromScale", () => originalObject.DistanceFromScale, filterProvider);

            ProviderExtractBase.CreateProperty<ReportExpression<Double>>(carbonObject, "FontAngle", () => originalObject.FontAngle, filterProvider);

            ProviderExtractBase.CreateProperty<ReportExpression<Boolean>>(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);

            ProviderExtractBase.CreateProperty<ReportExpression<Placements>>(carbonObject, "Placement", () => originalObject.Placement, filterProvider);

            ProviderExtractBase.CreateProperty<ReportExpression<Boolean>>(carbonObject, "RotateLabel", () => originalObject.RotateLabel, filterProvider);

            ProviderExtractBase.CreateObject<Style>(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "Text", () => originalObject.Text, filterProvider);

            ProviderExtractBase.CreateObject<TickMarkStyle>(carbonObject, "TickMarkStyle", () => originalObject.TickMarkStyle, RdlomTickMarkStyle.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<ReportExpression<Boolean>>(carbonObject, "UseFontPercent", () => originalObject.UseFontPercent, filterProvider);

            ProviderExtractBase.CreateProperty<ReportExpression>(carbonObject, "Value", () => originalObject.Value, filterProvider);


            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
