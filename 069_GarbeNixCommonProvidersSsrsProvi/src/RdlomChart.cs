namespace GarbeNix.Common.Providers.SsrsProviderShell.Models {
    using System;
    using System.Collections.Generic;
    using GarbeNix.Common.Providers.Ssrs;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomChart : RdlomExtractBase {
        public static GarbeNix.CarbonFramework.ICarbonObject Read(
                            Microsoft.ReportingServices.RdlObjectModel.Chart originalObject,
                            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                            GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                            GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                            GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                            int itemIndex,
                            int itemsCount) {
            Logger.Info(
                        String.Format(
                                    CultureInfo.CurrentCulture,
                                    "Began Processing Object {0}.{1} : Chart",
                                    carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName
                                  )
                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ActionInfo>(carbonObject, "ActionInfo",
                            () => { return originalObject.ActionInfo; },
                            RdlomActionInfo.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<System.Collections.Generic.IEnumerable<Microsoft.ReportingServices.RdlObjectModel.Group>>(carbonObject, "AllGroups",
                            () => { return originalObject.AllGroups; },
                            RdlomIEnumerable_OfGroup.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateProperty<Boolean>(carbonObject, "AllowInHeaderFooter", () => { return originalObject.AllowInHeaderFooter; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "Bookmark", () => { return originalObject.Bookmark; }, filterProvider
                                        );
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartArea>>(carbonObject, "ChartAreas",
                            () => { return originalObject.ChartAreas; },
                            RdlomIList_OfChartArea.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartBorderSkin>(carbonObject, "ChartBorderSkin",
                            () => { return originalObject.ChartBorderSkin; },
                            RdlomChartBorderSkin.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartCategoryHierarchy>(carbonObject, "ChartCategoryHierarchy",
                            () => { return originalObject.ChartCategoryHierarchy; },
                            RdlomChartCategoryHierarchy.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ReportColor>>>(carbonObject, "ChartCustomPaletteColors",
                            () => { return originalObject.ChartCustomPaletteColors; },
                            RdlomIList_OfReportExpression_OfReportColor.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartData>(carbonObject, "ChartData",
                            () => { return originalObject.ChartData; },
                            RdlomChartData.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartLegend>>(carbonObject, "ChartLegends",
                            () => { return originalObject.ChartLegends; },
                            RdlomIList_OfChartLegend.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartTitle>(carbonObject, "ChartNoDataMessage",
                            () => { return originalObject.ChartNoDataMessage; },
                            RdlomChartTitle.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.ChartSeriesHierarchy>(carbonObject, "ChartSeriesHierarchy",
                            () => { return originalObject.ChartSeriesHierarchy; },
                            RdlomChartSeriesHierarchy.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.ChartTitle>>(carbonObject, "ChartTitles",
                            () => { return originalObject.ChartTitles; },
                            RdlomIList_OfChartTitle.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<System.Collections.Generic.IEnumerable<Microsoft.ReportingServices.RdlObjectModel.ReportItem>>(carbonObject, "ContainedReportItems",
                            () => { return originalObject.ContainedReportItems; },
                            RdlomIEnumerable_OfReportItem.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.CustomProperty>>(carbonObject, "CustomProperties",
                            () => { return originalObject.CustomProperties; },
                            RdlomIList_OfCustomProperty.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateProperty<string>(carbonObject, "DataElementName", () => { return originalObject.DataElementName; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.DataElementOutputTypes>(carbonObject, "DataElementOutput", () => { return originalObject.DataElementOutput; },
                                        filterProvider
                                        );
            CreateProperty<string>(carbonObject, "DataSetName", () => { return originalObject.DataSetName; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.Chart.DesignerModes>(carbonObject, "DesignerMode", () => { return originalObject.DesignerMode; },
                                        filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "DocumentMapLabel", () => { return originalObject.DocumentMapLabel; },
                                        filterProvider
                                        );
            CreateProperty<string>(carbonObject, "DocumentMapLabelLocID", () => { return originalObject.DocumentMapLabelLocID; },
                                        filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "DynamicHeight", () => { return originalObject.DynamicHeight; },
                                        filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ReportSize>>(carbonObject, "DynamicWidth", () => { return originalObject.DynamicWidth; },
                                        filterProvider
                                        );
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.Filter>>(carbonObject, "Filters",
                            () => { return originalObject.Filters; },
                            RdlomIList_OfFilter.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Height", () => { return originalObject.Height; }, filterProvider
                                        );
            CreateProperty<Boolean>(carbonObject, "KeepTogether", () => { return originalObject.KeepTogether; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Left", () => { return originalObject.Left; }, filterProvider
                                        );
            CreateProperty<string>(carbonObject, "Name", () => { return originalObject.Name; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "NoRowsMessage", () => { return originalObject.NoRowsMessage; },
                                        filterProvider
                                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.PageBreak>(carbonObject, "PageBreak",
                            () => { return originalObject.PageBreak; },
                            RdlomPageBreak.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "PageName", () => { return originalObject.PageName; },
                                        filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartPalettes>>(carbonObject, "Palette", () => { return originalObject.Palette; },
                                        filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression<Microsoft.ReportingServices.RdlObjectModel.ChartPaletteHatchBehaviorTypes>>(carbonObject, "PaletteHatchBehavior", () => { return originalObject.PaletteHatchBehavior; },
                                        filterProvider
                                        );
            CreateProperty<string>(carbonObject, "RepeatWith", () => { return originalObject.RepeatWith; }, filterProvider
                                        );
            CreateObject<System.Collections.Generic.IList<Microsoft.ReportingServices.RdlObjectModel.SortExpression>>(carbonObject, "SortExpressions",
                            () => { return originalObject.SortExpressions; },
                            RdlomIList_OfSortExpression.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.Style>(carbonObject, "Style",
                            () => { return originalObject.Style; },
                            RdlomStyle.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportExpression>(carbonObject, "ToolTip", () => { return originalObject.ToolTip; }, filterProvider
                                        );
            CreateProperty<string>(carbonObject, "ToolTipLocID", () => { return originalObject.ToolTipLocID; }, filterProvider
                                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Top", () => { return originalObject.Top; }, filterProvider
                                        );
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.Visibility>(carbonObject, "Visibility",
                            () => { return originalObject.Visibility; },
                            RdlomVisibility.Read,
                            filterProvider,
                            reporter,
                            referenceResolver
                        );
            CreateProperty<Microsoft.ReportingServices.RdlObjectModel.ReportSize>(carbonObject, "Width", () => { return originalObject.Width; }, filterProvider
                                        );
            CreateProperty<int>(carbonObject, "ZIndex", () => { return originalObject.ZIndex; }, filterProvider
                                        );

            Logger.Info(
                        string.Format(
                                        CultureInfo.CurrentCulture,
                                        "Finished Processing Object {0}",
                                        carbonObject.ObjectName
                                    )
                        );
            return carbonObject;
        }
    }
}
