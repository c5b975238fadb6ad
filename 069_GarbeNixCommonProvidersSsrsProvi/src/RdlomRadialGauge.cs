namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Providers.Ssrs;
    using System;
    using CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;
    
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomRadialGauge : RdlomExtractBase
    {
        /// <summary>
        /// Converts an Rdl Object Model RadialGauge to a Carbon Object
        /// </summary>
        /// <param name="originalObject">The original object that will be used to create the carbon object.</param>
        /// <param name="carbonObject">The carbon object that will be populated.</param>
        /// <param name="filterProvider">The filter provider used to populate carbon object.</param>
        /// <param name="reporter">The progress object that reports back to the UI.</param>
        /// <param name="referenceResolver">The reference resolver that is used by the RefToIdresolver.</param>
        /// <param name="itemIndex">The current index in the collection that is being processed.</param>
        /// <param name="itemsCount">The number of items in the collection being processed.</param>
        /// <returns>
        /// Returns the carbon object that was populated.
        /// </returns>
        public static CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.RadialGauge originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RadialGauge", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
                        
			ProviderExtractBase.CreateObject(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "AspectRatio", () => originalObject.AspectRatio, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "BackFrame", () => originalObject.BackFrame, RdlomBackFrame.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "ClipContent", () => originalObject.ClipContent, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "GaugeScales", () => originalObject.GaugeScales, RdlomIList_OfGaugeScale.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "Height", () => originalObject.Height, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Hidden", () => originalObject.Hidden, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Left", () => originalObject.Left, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "ParentItem", () => originalObject.ParentItem, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "PivotX", () => originalObject.PivotX, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "PivotY", () => originalObject.PivotY, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Top", () => originalObject.Top, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "TopImage", () => originalObject.TopImage, RdlomTopImage.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "Width", () => originalObject.Width, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "ZIndex", () => originalObject.ZIndex, filterProvider);

			GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
