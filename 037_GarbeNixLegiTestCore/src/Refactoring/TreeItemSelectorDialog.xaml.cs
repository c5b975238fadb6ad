/*
 * A WPF dialog that shows a tree of items passed in by the caller, with flags that switch check
 * boxes and status icons on or off. It checks its arguments and wraps them in a view model that
 * becomes its DataContext. On the first Loaded event it only swaps the tree view's scroll bar
 * templates for ones from its resources. Callers read the checked items and the selected item
 * through properties backed by that view model.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    /// <summary>
    /// Interaction logic for TreeItemSelectorDialog.xaml.
    /// </summary>
    public partial class TreeItemSelectorDialog : Window
    {
        private readonly TreeItemSelectorDialogViewModel _viewModel;

        public TreeItemSelectorDialog(IList<TreeItem> items, string title, string prompt, bool usingCheckBoxes, bool usingStatusIcons)
        {
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }
            if (string.IsNullOrWhiteSpace(title))
            {
                throw new ArgumentNullException("title");
            }
            if (string.IsNullOrWhiteSpace(prompt))
            {
                throw new ArgumentNullException("prompt");
            }

            InitializeComponent();

            // The items list is handed to the view model as is, along with a new Guid, a
            // dispatcher wrapper and a dialog provider tied to this window and the title. The
            // display flags are passed along unchanged.
            this.DataContext = _viewModel = new TreeItemSelectorDialogViewModel(Guid.NewGuid(), new DispatcherWrapper(this.Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, title), items, title, prompt, usingCheckBoxes, usingStatusIcons);
            this.Loaded += OnLoaded;
        }

        public Func<TreeItem, bool> ItemSelectionValidator
        {
            get { return _viewModel.ItemSelectionValidator; }
            set { _viewModel.ItemSelectionValidator = value; }
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Removing the handler keeps the template swap to a single run.
            this.Loaded -= OnLoaded;
            this.ApplyScrollViewerPart("PART_VerticalScrollBar", "VerticalScrollBar");
            this.ApplyScrollViewerPart("PART_HorizontalScrollBar", "HorizontalScrollBar");
        }

        private void ApplyScrollViewerPart(string part, string resourceKey)
        {
            // The as cast yields null when the named part is missing or is not a ScrollBar, and
            // that null skips the swap below.
            var partScrollBar = (TreeView.ScrollViewer.Template.FindName(part, TreeView.ScrollViewer) as ScrollBar);

            ControlTemplate template;
            try
            {
                // A missing resource key makes FindResource throw. Here it is caught and treated
                // as no template.
                template = FindResource(resourceKey) as ControlTemplate;
            }
            catch (ResourceReferenceKeyNotFoundException)
            {
                template = null;
            }

            if (partScrollBar != null && template != null)
            {
                partScrollBar.Template = template;
            }
        }

        public IEnumerable<TreeItem> CheckedItems
        {
            // Each root item is flattened with all its descendants through Children, and only the
            // checked ones are kept. The query runs again on each enumeration, so it reflects the
            // current check state.
            get { return _viewModel.RootItems.SelectMany(x => x.Flatten(y => y.Children)).Where(x => x.IsChecked); }
        }

        public TreeItem SelectedItem
        {
            get { return _viewModel.SelectedItem; }
        }
    }
}
