using System.Windows;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.LegiTest.Ssrs
{
    public partial class ExecuteReportEditor
    {
        /// <summary>
        /// A tree view's selection can't be bound, so the item picked in ExecuteReportEditor.xaml's tree is handed to
        /// the view model here.
        /// </summary>
        private void ItemsTreeViewOnSelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            ViewModel.SelectedItem = e.NewValue as SsrsCatalogItem;
        }
    }
}
