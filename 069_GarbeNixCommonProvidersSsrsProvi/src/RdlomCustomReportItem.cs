using System;
using System.Globalization;
using System.CodeDom.Compiler;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    /// <summary>
    /// Class for RDL.ObjectModel.CustomReportItem
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomCustomReportItem : RdlomExtractBase
    {
        public static ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.CustomReportItem originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CustomReportItem", (carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));

            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ActionInfo>(
                    carbonObject,
                    "ActionInfo",
                    () => originalObject.ActionInfo,
                    RdlomActionInfo.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateProperty<Boolean>(
                    carbonObject,
                    "AllowInHeaderFooter",
                    () => originalObject.AllowInHeaderFooter,
                    filterProvider);
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.AltReportItem>(
                    carbonObject,
                    "AltReportItem",
                    () => originalObject.AltReportItem,
                    RdlomAltReportItem.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(
                    carbonObject,
                    "Bookmark",
                    () => originalObject.Bookmark,
                    filterProvider);
            CreateObject<System.Collections.Generic.IEnumerable<Microsoft.ReportingServices.RdlObjectModel.ReportItem>>(
                    carbonObject,
                    "ContainedReportItems",
                    () => originalObject.ContainedReportItems,
                    RdlomIEnumerable_OfReportItem.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.CustomData>(
                    carbonObject,
                    "CustomData",
                    () => originalObject.CustomData,
                    RdlomCustomData.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>>(
                    carbonObject,
                    "CustomProperties",
                    () => originalObject.CustomProperties,
                    RdlomIList_OfCustomProperty.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateProperty<String>(
                    carbonObject,
                    "DataElementName",
                    () => originalObject.DataElementName,
                    filterProvider);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.DataElementOutputTypes>(
                    carbonObject,
                    "DataElementOutput",
                    () => originalObject.DataElementOutput,
                    filterProvider);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(
                    carbonObject,
                    "DocumentMapLabel",
                    () => originalObject.DocumentMapLabel,
                    filterProvider);
            CreateProperty<String>(
                    carbonObject,
                    "DocumentMapLabelLocID",
                    () => originalObject.DocumentMapLabelLocID,
                    filterProvider);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(
                    carbonObject,
                    "Height",
                    () => originalObject.Height,
                    filterProvider);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(
                    carbonObject,
                    "Left",
                    () => originalObject.Left,
                    filterProvider);
            CreateProperty<String>(
                    carbonObject,
                    "Name",
                    () => originalObject.Name,
                    filterProvider);
            CreateProperty<String>(
                    carbonObject,
                    "RepeatWith",
                    () => originalObject.RepeatWith,
                    filterProvider);
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.Style>(
                    carbonObject,
                    "Style",
                    () => originalObject.Style,
                    RdlomStyle.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(
                    carbonObject,
                    "ToolTip",
                    () => originalObject.ToolTip,
                    filterProvider);
            CreateProperty<String>(
                    carbonObject,
                    "ToolTipLocID",
                    () => originalObject.ToolTipLocID,
                    filterProvider);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(
                    carbonObject,
                    "Top",
                    () => originalObject.Top,
                    filterProvider);
            CreateProperty<String>(
                    carbonObject,
                    "Type",
                    () => originalObject.Type,
                    filterProvider);
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.Visibility>(
                    carbonObject,
                    "Visibility",
                    () => originalObject.Visibility,
                    RdlomVisibility.Read,
                    filterProvider,
                    reporter,
                    referenceResolver);
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(
                    carbonObject,
                    "Width",
                    () => originalObject.Width,
                    filterProvider);
            CreateProperty<Int32>(
                    carbonObject,
                    "ZIndex",
                    () => originalObject.ZIndex,
                    filterProvider);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    }
}
