/*
 * Picks the WPF data template for the details area of a CatalogItemCopyInfo by its
 * ReportServicesItemType. Data sources get DataSourceTemplate. Unknown and every other item type
 * get the blank template made in the constructor. Objects that are not CatalogItemCopyInfo go to
 * the base selector.
 */
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Providers.Ssrs.Enums;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
    public class CatalogItemDetailsTemplateSelector : DataTemplateSelector
    {
        public CatalogItemDetailsTemplateSelector()
        {
            // Created here rather than assigned from outside, so unsupported item types always get
            // a real, empty template instead of null.
            EmptyDataTemplate = new DataTemplate();
        }

        public DataTemplate EmptyDataTemplate { get; private set; }

        public DataTemplate DataSourceTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var catalogItemCopyInfo = item as CatalogItemCopyInfo;

            if (catalogItemCopyInfo != null)
            {
                switch (catalogItemCopyInfo.ItemType)
                {
                    case ReportServicesItemType.Unknown:
                        return EmptyDataTemplate;

                    case ReportServicesItemType.DataSource:
                        return DataSourceTemplate;

                    default:
                        return EmptyDataTemplate;
                }
            }

            // Null and non-CatalogItemCopyInfo items fall through to DataTemplateSelector, which
            // by default supplies no template.
            return base.SelectTemplate(item, container);
        }
    }
}
