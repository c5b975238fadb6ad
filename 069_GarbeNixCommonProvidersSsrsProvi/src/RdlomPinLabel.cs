namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    
    
    /// <summary>
    /// RdlomPinLabel provides extraction methods and types for PinLabel.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomPinLabel : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        /// <summary>
        /// Reads the given PinLabel into the CarbonFramework.ICarbonObject.
        /// </summary>
        /// <param name="originalObject"> PinLabel containing the input data. </param>
        /// <param name="carbonObject"> CarbonFramework.ICarbonObject to fill with the input data. </param>
        /// <param name="filterProvider"> Filters the specific data read from originalObject from being added to the CarbonFramework.ICarbonObject. </param>
        /// <param name="reporter"> Provides the ability to span a sub reporter to keep track of progression independently. </param>
        /// <param name="referenceResolver"> Provides the ability to keep track of references indefinitely. </param>
        /// <param name="itemIndex"> Index for the item in relation to its parent item(s). </param>
        /// <param name="itemsCount"> Total number of instances being processed. </param>
        /// <returns> The CarbonFramework.ICarbonObject that was read from the original object. </returns>
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.PinLabel originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PinLabel", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            // property AllowUpsideDown of type ReportExpression<bool>
            CreateProperty<ReportExpression<bool>>(carbonObject, "AllowUpsideDown", () => originalObject.AllowUpsideDown, filterProvider);
            
            // property DistanceFromScale of type ReportExpression<double>
            CreateProperty<ReportExpression<double>>(carbonObject, "DistanceFromScale", () => originalObject.DistanceFromScale, filterProvider);
            
            // property FontAngle of type ReportExpression<double>
            CreateProperty<ReportExpression<double>>(carbonObject, "FontAngle", () => originalObject.FontAngle, filterProvider);
            
            // property Placement of type ReportExpression<Placements>
            CreateProperty<ReportExpression<Placements>>(carbonObject, "Placement", () => originalObject.Placement, filterProvider);
            
            // property RotateLabel of type ReportExpression<bool>
            CreateProperty<ReportExpression<bool>>(carbonObject, "RotateLabel", () => originalObject.RotateLabel, filterProvider);
            
            // property Style of type Style
            CreateObject<Style>(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            
            // property Text of type ReportExpression
            CreateProperty<ReportExpression>(carbonObject, "Text", () => originalObject.Text, filterProvider);
            
            // property UseFontPercent of type ReportExpression<bool>
            CreateProperty<ReportExpression<bool>>(carbonObject, "UseFontPercent", () => originalObject.UseFontPercent, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }
    }
}
