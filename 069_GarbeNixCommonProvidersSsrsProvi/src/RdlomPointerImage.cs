namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    
    
    /// <summary>
    /// RdlomPointerImage provides extraction methods and types for PointerImage.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomPointerImage : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        /// <summary>
        /// Reads the given PointerImage into the CarbonFramework.ICarbonObject.
        /// </summary>
        /// <param name="originalObject"> PointerImage containing the input data. </param>
        /// <param name="carbonObject"> CarbonFramework.ICarbonObject to fill with the input data. </param>
        /// <param name="filterProvider"> Filters the specific data read from originalObject from being added to the CarbonFramework.ICarbonObject. </param>
        /// <param name="reporter"> Provides the ability to span a sub reporter to keep track of progression independently. </param>
        /// <param name="referenceResolver"> Provides the ability to keep track of references indefinitely. </param>
        /// <param name="itemIndex"> Index for the item in relation to its parent item(s). </param>
        /// <param name="itemsCount"> Total number of instances being processed. </param>
        /// <returns> The CarbonFramework.ICarbonObject that was read from the original object. </returns>
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.PointerImage originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : PointerImage", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            // property HueColor of type ReportExpression<ReportColor>
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "HueColor", () => originalObject.HueColor, filterProvider);
            
            // property MIMEType of type ReportExpression
            CreateProperty<ReportExpression>(carbonObject, "MIMEType", () => originalObject.MIMEType, filterProvider);
            
            // property OffsetX of type ReportExpression<ReportSize>
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "OffsetX", () => originalObject.OffsetX, filterProvider);
            
            // property OffsetY of type ReportExpression<ReportSize>
            CreateProperty<ReportExpression<ReportSize>>(carbonObject, "OffsetY", () => originalObject.OffsetY, filterProvider);
            
            // property Source of type ReportExpression<SourceType>
            CreateProperty<ReportExpression<SourceType>>(carbonObject, "Source", () => originalObject.Source, filterProvider);
            
            // property Transparency of type ReportExpression<double>
            CreateProperty<ReportExpression<double>>(carbonObject, "Transparency", () => originalObject.Transparency, filterProvider);
            
            // property TransparentColor of type ReportExpression<ReportColor>
            CreateProperty<ReportExpression<ReportColor>>(carbonObject, "TransparentColor", () => originalObject.TransparentColor, filterProvider);
            
            // property Value of type ReportExpression
            CreateProperty<ReportExpression>(carbonObject, "Value", () => originalObject.Value, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }
    }
}
