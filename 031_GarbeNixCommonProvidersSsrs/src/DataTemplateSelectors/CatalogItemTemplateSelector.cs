/*
 * Picks a WPF data template for each CatalogItemCopyInfo by its ReportServicesItemType. Reports,
 * data sources, data sets and folders each map to a template assigned from outside. Unknown and
 * unlisted types get a blank template built in the constructor. Any other object goes to the base
 * selector.
 */
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Providers.Ssrs.Enums;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
    public class CatalogItemTemplateSelector : DataTemplateSelector
    {
        public CatalogItemTemplateSelector()
        {
            EmptyDataTemplate = new DataTemplate();
        }

        /// <summary>
        /// The settable templates stay null until assigned, and SelectTemplate then returns null
        /// for the item types they cover.
        /// </summary>
        public DataTemplate DataSetDataTemplate { get; set; }

        public DataTemplate EmptyDataTemplate { get; private set; }

        public DataTemplate FolderDataTemplate { get; set; }

        public DataTemplate ReportDataTemplate { get; set; }

        public DataTemplate DataSourceDataTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var catalogItemCopyInfo = item as CatalogItemCopyInfo;

            if (catalogItemCopyInfo != null)
            {
                switch (catalogItemCopyInfo.ItemType)
                {
                    case ReportServicesItemType.Unknown:
                        return EmptyDataTemplate;

                    case ReportServicesItemType.Report:
                        return ReportDataTemplate;

                    case ReportServicesItemType.DataSource:
                        return DataSourceDataTemplate;

                    // Plain and shared data sets are drawn with the same template.
                    case ReportServicesItemType.DataSet:
                    case ReportServicesItemType.SharedDataSet:
                        return DataSetDataTemplate;

                    // A Site is displayed exactly like a Folder.
                    case ReportServicesItemType.Folder:
                    case ReportServicesItemType.Site:
                        return FolderDataTemplate;

                    // Any enum value without its own case renders as the blank template rather
                    // than null.
                    default:
                        return EmptyDataTemplate;
                }
            }

            return base.SelectTemplate(item, container);
        }
    }
}
