/*
 * Maps a comparison item's State to one of five templates that are set from outside. Each item is
 * then drawn as left only, right only, equal or not equal. The not-equal state is split in two by
 * a flag on the item.
 */
namespace GarbeNix.CarbonFramework.UI.Selectors
{
    using System.Windows;
    using System.Windows.Controls;

    using GarbeNix.CarbonFramework.UI.ViewModel;

    /// <summary>
    /// Compares a <see cref="ICarbonObjectWrapper"/> to pick a template based on
    /// the value of <see cref="ICarbonObjectWrapper.State"/>.
    /// </summary>
    public class ComparisonPairDataTemplateSelector : DataTemplateSelector
    {
        public DataTemplate EqualItemTemplate { get; set; }

        public DataTemplate EqualWithNotEqualChildrenItemTemplate { get; set; }

        public DataTemplate LeftOnlyItemTemplate { get; set; }

        public DataTemplate NotEqualItemTemplate { get; set; }

        public DataTemplate RightOnlyItemTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var viewModel = item as ICarbonObjectWrapper;
            if (viewModel != null)
            {
                // States other than these four fall out of the switch and return null. Items that
                // are not wrappers also return null.
                switch (viewModel.State)
                {
                    case PairState.LeftOnly:
                        return this.LeftOnlyItemTemplate;
                    case PairState.RightOnly:
                        return this.RightOnlyItemTemplate;
                    case PairState.Equal:
                        return this.EqualItemTemplate;
                    case PairState.NotEqual:
                        // A NotEqual item is split by its flag. With
                        // IsEqualButIncludesNotEqualChildren true it gets
                        // EqualWithNotEqualChildrenItemTemplate; with the flag false it gets
                        // NotEqualItemTemplate.
                        return viewModel.IsEqualButIncludesNotEqualChildren
                                   ? this.EqualWithNotEqualChildrenItemTemplate
                                   : this.NotEqualItemTemplate;
                }
            }

            return null;
        }
    }
}
