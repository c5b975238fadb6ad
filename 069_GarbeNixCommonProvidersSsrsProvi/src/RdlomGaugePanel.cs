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
    /// A RdlomGaugePanel holds all the values of a GaugePanel Object.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomGaugePanel : RdlomExtractBase
    {
        /// <summary>
        /// Read all the properties and objects of a GaugePanel object.
        /// </summary>
        /// <param name="originalObject">The GaugePanel runtime object.</param>
        /// <param name="carbonObject">A "blank" carbon object to fill with values.</param>
        /// <param name="filterProvider">The filter provider to exclude any objects.</param>
        /// <param name="reporter">The reporter in which to report status and progress to.</param>
        /// <param name="referenceResolver">The reference resolver to find/store reference objects.</param>
        /// <param name="itemIndex">The index of the object being processed in relation to the total number of objects.</param>
        /// <param name="itemsCount">The total number of objects being processed.</param>
        /// <returns>The completed CarbonObject that represents the original GaugePanel object.</returns>
        public static ICarbonObject Read(GaugePanel originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : GaugePanel", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            CreateObject(carbonObject, "ActionInfo", () => originalObject.ActionInfo, RdlomActionInfo.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "AllGroups", () => originalObject.AllGroups, RdlomIEnumerable_OfGroup.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "AllowInHeaderFooter", () => originalObject.AllowInHeaderFooter, filterProvider);
            CreateProperty(carbonObject, "AntiAliasing", () => originalObject.AntiAliasing, filterProvider);
            CreateProperty(carbonObject, "AutoLayout", () => originalObject.AutoLayout, filterProvider);
            CreateObject(carbonObject, "BackFrame", () => originalObject.BackFrame, RdlomBackFrame.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "Bookmark", () => originalObject.Bookmark, filterProvider);
            CreateObject(carbonObject, "ContainedReportItems", () => originalObject.ContainedReportItems, RdlomIEnumerable_OfReportItem.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "CustomProperties", () => originalObject.CustomProperties, RdlomIList_OfCustomProperty.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "DataElementName", () => originalObject.DataElementName, filterProvider);
            CreateProperty(carbonObject, "DataElementOutput", () => originalObject.DataElementOutput, filterProvider);
            CreateProperty(carbonObject, "DataSetName", () => originalObject.DataSetName, filterProvider);
            CreateProperty(carbonObject, "DocumentMapLabel", () => originalObject.DocumentMapLabel, filterProvider);
            CreateProperty(carbonObject, "DocumentMapLabelLocID", () => originalObject.DocumentMapLabelLocID, filterProvider);
            CreateObject(carbonObject, "Filters", () => originalObject.Filters, RdlomIList_OfFilter.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "GaugeImages", () => originalObject.GaugeImages, RdlomIList_OfGaugeImage.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "GaugeLabels", () => originalObject.GaugeLabels, RdlomIList_OfGaugeLabel.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "GaugeMember", () => originalObject.GaugeMember, RdlomGaugeMember.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "Height", () => originalObject.Height, filterProvider);
            CreateProperty(carbonObject, "KeepTogether", () => originalObject.KeepTogether, filterProvider);
            CreateProperty(carbonObject, "Left", () => originalObject.Left, filterProvider);
            CreateObject(carbonObject, "LinearGauges", () => originalObject.LinearGauges, RdlomIList_OfLinearGauge.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
            CreateProperty(carbonObject, "NoRowsMessage", () => originalObject.NoRowsMessage, filterProvider);
            CreateObject(carbonObject, "NumericIndicators", () => originalObject.NumericIndicators, RdlomIList_OfNumericIndicator.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "PageBreak", () => originalObject.PageBreak, RdlomPageBreak.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "PageName", () => originalObject.PageName, filterProvider);
            CreateObject(carbonObject, "RadialGauges", () => originalObject.RadialGauges, RdlomIList_OfRadialGauge.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "RepeatWith", () => originalObject.RepeatWith, filterProvider);
            CreateProperty(carbonObject, "ShadowIntensity", () => originalObject.ShadowIntensity, filterProvider);
            CreateObject(carbonObject, "SortExpressions", () => originalObject.SortExpressions, RdlomIList_OfSortExpression.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "StateIndicators", () => originalObject.StateIndicators, RdlomIList_OfStateIndicator.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "Style", () => originalObject.Style, RdlomStyle.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "TextAntiAliasingQuality", () => originalObject.TextAntiAliasingQuality, filterProvider);
            CreateProperty(carbonObject, "ToolTip", () => originalObject.ToolTip, filterProvider);
            CreateProperty(carbonObject, "ToolTipLocID", () => originalObject.ToolTipLocID, filterProvider);
            CreateProperty(carbonObject, "Top", () => originalObject.Top, filterProvider);
            CreateObject(carbonObject, "TopImage", () => originalObject.TopImage, RdlomTopImage.Read, filterProvider, reporter, referenceResolver);
            CreateObject(carbonObject, "Visibility", () => originalObject.Visibility, RdlomVisibility.Read, filterProvider, reporter, referenceResolver);
            CreateProperty(carbonObject, "Width", () => originalObject.Width, filterProvider);
            CreateProperty(carbonObject, "ZIndex", () => originalObject.ZIndex, filterProvider);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
