/*
 * Hosts a filter selection tree whose children are loaded on demand. Both constructors build a
 * FilterSelectionPageViewModel as the DataContext and differ only in whether the root is an
 * ICarbonObject or a DynamicCarbonObjectNode. When a tree item is prepared, load-on-demand is
 * turned on only for node models that report children. Expanding such an item asks its model to
 * load children. The success callback and the error callback are both marshalled back through the
 * dispatcher wrapper, either to finish loading the item or to show an error dialog.
 */
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.CarbonFramework.UI.WrapperModels;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Telerik.Windows;
using Telerik.Windows.Controls;

namespace GarbeNix.CarbonFramework.UI.Views
{
    /// <summary>
	/// Interaction logic for FilterSelectionPage.xaml
	/// </summary>
	public partial class FilterSelectionPage : UserControl
    {
        /// <summary>
        /// The dialog provider is kept for ShowError, and the dispatcher wrapper is kept for the
        /// load callbacks; both are also handed to the view model.
        /// </summary>
        private readonly IExtendedDialogProvider _dialogProvider;
        private readonly DispatcherWrapper _dispatcher;

	    public FilterSelectionPage(Guid token, IExtendedDialogProvider dialogProvider, ICarbonObject @object,
            IList<string> excludedTypeNames, IFilterProvider existingFilterProvider)
		{
            // The provider is checked before InitializeComponent, so a missing provider fails
            // before any UI is built.
            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }
		    _dialogProvider = dialogProvider;

            InitializeComponent();

            // The wrapper is built around this control's own dispatcher, so the callbacks queued
            // through it run on the thread that owns the tree.
            _dispatcher = new DispatcherWrapper(Dispatcher);
            DataContext = new FilterSelectionPageViewModel(token, _dispatcher, dialogProvider, @object, excludedTypeNames, existingFilterProvider);
        }

        public FilterSelectionPage(Guid token, IExtendedDialogProvider dialogProvider, DynamicCarbonObjectNode node, 
            IList<string> excludedTypeNames, IFilterProvider existingFilterProvider)
        {
            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }
            _dialogProvider = dialogProvider;

            InitializeComponent();

            _dispatcher = new DispatcherWrapper(Dispatcher);
            DataContext = new FilterSelectionPageViewModel(token, _dispatcher, dialogProvider, node, excludedTypeNames, existingFilterProvider);
        }

        /// <summary>
        /// Clears the loading indicator. If the flag passed by the model's success callback is
        /// false, load-on-demand is also switched off for that item; if it is true, load-on-demand
        /// stays on.
        /// </summary>
        private static void FinishLoading(RadTreeViewItem itemContainer, bool x)
        {
            itemContainer.IsLoadingOnDemand = false;

            // If we don't remove LoadOnDemand after populated, the LoadOnDemand event will be continuting to fire as the tree 
            // continues to expand after we add something. As a result, the progress indicator will never hide.
            if (!x)
                itemContainer.IsLoadOnDemandEnabled = false;
        }

        private void ShowError(string errorMessage)
        {
            _dialogProvider.ShowError(Strings.FilterSelectionPage_Error_loading_filter_tree_content, errorMessage);
        }

        private void TreeViewOnItemPrepared(object sender, RadTreeViewItemPreparedEventArgs e)
        {
            var preparedItem = e.PreparedItem.Item as FilterPageObjectNodeModel;
            // Items that are not FilterPageObjectNodeModel, or that have no children, never raise
            // LoadOnDemand.
            e.PreparedItem.IsLoadOnDemandEnabled = preparedItem != null && preparedItem.HasChildren;
        }

        private void TreeViewOnLoadOnDemand(object sender, RadRoutedEventArgs e)
		{
			RadTreeViewItem itemContainer = e.OriginalSource as RadTreeViewItem;
            // If the source is not a tree item holding a FilterPageObjectNodeModel, nothing
            // happens and IsLoadingOnDemand is not cleared here.
            FilterPageObjectNodeModel nodeModel = itemContainer == null ? null : itemContainer.Item as FilterPageObjectNodeModel;
            if (nodeModel != null)
            {
	            // The item container is captured by both lambdas, and BeginInvoke ensures the
	            // container and the error dialog are touched only on the UI thread.
	            nodeModel.LoadChildren(x => _dispatcher.BeginInvoke(() => FinishLoading(itemContainer, x)),
		            x => _dispatcher.BeginInvoke(() => ShowError(x)));
            }
        }

    }
}
