/*
 * Chooses a template for a FilterEntry according to which of its two names are filled in.
 */
namespace GarbeNix.CarbonFramework.UI.Selectors
{
    using System.Windows;
    using System.Windows.Controls;

    public class FilterEntryDataTemplateSelector : DataTemplateSelector
    {
        public DataTemplate ObjectFilterTemplate { get; set; }

        public DataTemplate ObjectPropertyFilterTemplate { get; set; }

        public DataTemplate PropertyFilterTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var filterEntry = item as FilterEntry;
            if (filterEntry != null)
            {
                // ObjectTypeName decides first. An entry with only PropertyKeyName set, or with
                // neither name set, gets PropertyFilterTemplate. An entry with both names set gets
                // ObjectPropertyFilterTemplate.
                if (!string.IsNullOrEmpty(filterEntry.ObjectTypeName))
                {
                    if (!string.IsNullOrEmpty(filterEntry.PropertyKeyName))
                    {
                        return this.ObjectPropertyFilterTemplate;
                    }

                    return this.ObjectFilterTemplate;
                }

                return this.PropertyFilterTemplate;
            }

            // Items that are not FilterEntry get no template from this selector.
            return null;
        }
    }
}
