using System;
using System.Windows;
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
	///     Sets up a WPF dialog to visually interact with the tree structure of a Carbon object and the items therein;
	///     either all items or a filtered subset.
	/// </summary>
	public partial class TreeItemSelector
	{
		private readonly IExtendedDialogProvider _dialogProvider;
		private readonly DispatcherWrapper _dispatcher;
		private readonly TreeItemSelectorViewModel _viewModel;

		/// <summary>
		///     Constructor
		/// </summary>
		/// <param name="object">The object containing the tree that will be displayed in the item selector.</param>
		public TreeItemSelector(ICarbonObject @object)
			: this()
		{
			DataContext = _viewModel = new TreeItemSelectorViewModel(Guid.NewGuid(), _dispatcher, _dialogProvider, @object);
		}

		/// <summary>
		///     Constructor
		/// </summary>
		/// <param name="browser">A factory for a CarbonBrowseObject containing the tree that will be displayed in the item selector.</param>
		public TreeItemSelector(Func<CarbonBrowseObject> browser)
			: this()
		{
			DataContext = _viewModel = new TreeItemSelectorViewModel(Guid.NewGuid(), _dispatcher, _dialogProvider, browser);
		}

		/// <summary>
		/// Shared setup for both public constructors; it runs first, so _dispatcher and
		/// _dialogProvider are set before either constructor passes them to the view model.
		/// </summary>
		private TreeItemSelector()
		{
			InitializeComponent();
			_dispatcher = new DispatcherWrapper(Dispatcher);
			_dialogProvider = ExtendedDialogProviderFactory.ForWpfObject(this);
			Loaded += OnLoaded;
		}

		/// <summary>
		///     Selected path of item.
		/// </summary>
		public string SelectedPath
		{
			get { return _viewModel.SelectedItemPath; }
		}

		/// <summary>
		/// Always clears the loading indicator; when x is false the item also stops offering
		/// expansion, so a node that turns out to have no children shows no expander and is not
		/// asked again.
		/// </summary>
		private static void FinishLoading(RadTreeViewItem itemContainer, bool x)
		{
			itemContainer.IsLoadingOnDemand = false;
			if (!x)
				itemContainer.IsLoadOnDemandEnabled = false;
		}

		private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
		{
			// Unsubscribing makes ViewLoaded run once, even if the window is loaded again.
			Loaded -= OnLoaded;
			_viewModel.ViewLoaded();
		}

		private void ShowError(string errorMessage)
		{
			_dialogProvider.ShowError(Strings.TreeItemSelector_Error_loading_tree_content, errorMessage);
		}

		private void TreeViewOnItemPrepared(object sender, RadTreeViewItemPreparedEventArgs e)
		{
			var vm = e.PreparedItem.Item as FilterPageObjectNodeModel;
			// Only nodes of this model type that report children get an expander; any other item
			// type never loads on demand.
			e.PreparedItem.IsLoadOnDemandEnabled = vm != null && vm.HasChildren;
		}

		private void TreeViewOnLoadOnDemand(object sender, RadRoutedEventArgs e)
		{
			var itemContainer = e.OriginalSource as RadTreeViewItem;
			// Events from containers whose item is not this model type are ignored, leaving their
			// loading state untouched.
			var model = itemContainer != null ? itemContainer.Item as FilterPageObjectNodeModel : null;
			if (model != null)
			{
				// Both callbacks are marshalled through the dispatcher because LoadChildren may
				// report back off the UI thread, and the tree item containers must only be touched
				// on the UI thread.
				model.LoadChildren(x => _dispatcher.BeginInvoke(() => FinishLoading(itemContainer, x)), x => _dispatcher.BeginInvoke(() => ShowError(x)));
			}
		}
	}
}
