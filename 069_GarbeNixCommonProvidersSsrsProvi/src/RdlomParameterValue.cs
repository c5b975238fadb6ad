namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    
    
    /// <summary>
    /// RdlomParameterValue provides extraction methods and types for ParameterValue.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomParameterValue : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        /// <summary>
        /// Reads the given ParameterValue into the CarbonFramework.ICarbonObject.
        /// </summary>
        /// <param name="originalObject"> ParameterValue containing the input data. </param>
        /// <param name="carbonObject"> CarbonFramework.ICarbonObject to fill with the input data. </param>
        /// <param name="filterProvider"> Filters the specific data read from originalObject from being added to the CarbonFramework.ICarbonObject. </param>
        /// <param name="reporter"> Provides the ability to span a sub reporter to keep track of progression independently. </param>
        /// <param name="referenceResolver"> Provides the ability to keep track of references indefinitely. </param>
        /// <param name="itemIndex"> Index for the item in relation to its parent item(s). </param>
        /// <param name="itemsCount"> Total number of instances being processed. </param>
        /// <returns> The CarbonFramework.ICarbonObject that was read from the original object. </returns>
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.ParameterValue originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ParameterValue", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            // property Label of type ReportExpression
            CreateProperty<ReportExpression>(carbonObject, "Label", () => originalObject.Label, filterProvider);
            
            // property LabelLocID of type string
            CreateProperty<string>(carbonObject, "LabelLocID", () => originalObject.LabelLocID, filterProvider);
            
            // property Value of type ReportExpression?
            CreateProperty<ReportExpression?>(carbonObject, "Value", () => originalObject.Value, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }
    }
}
