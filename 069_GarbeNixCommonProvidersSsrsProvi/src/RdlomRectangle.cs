namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Providers.Ssrs;
    using System;
    using CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;
    
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomRectangle : RdlomExtractBase
    {
        /// <summary>
        /// Converts an Rdl Object Model Rectangle to a Carbon Object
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
        public static CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.Rectangle originalObject, CarbonFramework.ICarbonObject carbonObject, CarbonFramework.IFilterProvider filterProvider, CarbonFramework.Providers.IProgressReporter reporter, CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Rectangle", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
                        
			ProviderExtractBase.CreateObject(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "AllowInHeaderFooter", () => originalObject.AllowInHeaderFooter, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Bookmark", () => originalObject.Bookmark, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "ContainedReportItems", () => originalObject.ContainedReportItems, RdlomIEnumerable_OfReportItem.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateObject(carbonObject, "CustomProperties", () => originalObject.CustomProperties, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "DataElementName", () => originalObject.DataElementName, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "DataElementOutput", () => originalObject.DataElementOutput, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "DocumentMapLabel", () => originalObject.DocumentMapLabel, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "DocumentMapLabelLocID", () => originalObject.DocumentMapLabelLocID, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Height", () => originalObject.Height, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "KeepTogether", () => originalObject.KeepTogether, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Left", () => originalObject.Left, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "LinkToChild", () => originalObject.LinkToChild, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "OmitBorderOnPageBreak", () => originalObject.OmitBorderOnPageBreak, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "PageBreak", () => originalObject.PageBreak, RdlomPageBreak.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "PageName", () => originalObject.PageName, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "RepeatWith", () => originalObject.RepeatWith, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "ReportItems", () => originalObject.ReportItems, RdlomIList_OfReportItem.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateObject(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "ToolTipLocID", () => originalObject.ToolTipLocID, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "Top", () => originalObject.Top, filterProvider);
            ProviderExtractBase.CreateObject(carbonObject, "Visibility", () => originalObject.Visibility, RdlomVisibility.Read, filterProvider, reporter, referenceResolver);
            ProviderExtractBase.CreateProperty(carbonObject, "Width", () => originalObject.Width, filterProvider);
            ProviderExtractBase.CreateProperty(carbonObject, "ZIndex", () => originalObject.ZIndex, filterProvider);

			GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
