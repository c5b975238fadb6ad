/*
 * A WPF dialog that checks its arguments and builds a view model from a tree-item factory, a title
 * and a prompt, then makes that view model its DataContext. The tree is loaded only when the
 * window first raises Loaded. At that point the tree view's scroll bars are also given templates
 * from the window's resources. Callers read the checked items and the selected item back through
 * properties that query the same view model.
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
    /// Interaction logic for ConnectionSelectorDialog.xaml.
    /// </summary>
    public partial class ConnectionSelectorDialog : Window
    {
        private readonly ConnectionSelectorDialogViewModel _viewModel;

        public ConnectionSelectorDialog(Func<TreeItem[]> treeItemFactory, string title, string prompt)
        {
            if (treeItemFactory == null)
            {
                throw new ArgumentNullException("treeItemFactory");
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

            // The view model gets a fresh Guid, a dispatcher wrapper for this window and a dialog
            // provider built from this window and the title. The same instance is kept in
            // _viewModel so the properties below read the state the bindings change.
            this.DataContext = _viewModel = new ConnectionSelectorDialogViewModel(Guid.NewGuid(), new DispatcherWrapper(this.Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, title), treeItemFactory, title, prompt);
            this.Loaded += OnLoaded;
        }

        public Func<TreeItem, bool> ItemSelectionValidator
        {
            get { return _viewModel.ItemSelectionValidator; }
            set { _viewModel.ItemSelectionValidator = value; }
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Unsubscribing first means the tree load and the template swap run once per window,
            // even if Loaded is raised again.
            this.Loaded -= OnLoaded;
            // The factory is only invoked here, after loading, not in the constructor.
            _viewModel.LoadConnectionExtractTree();
            this.ApplyScrollViewerPart("PART_VerticalScrollBar", "VerticalScrollBar");
            this.ApplyScrollViewerPart("PART_HorizontalScrollBar", "HorizontalScrollBar");
        }

        private void ApplyScrollViewerPart(string part, string resourceKey)
        {
            // FindName looks the named part up inside the ScrollViewer's own template. The as cast
            // gives null when the part is absent or is not a ScrollBar.
            var partScrollBar = (TreeView.ScrollViewer.Template.FindName(part, TreeView.ScrollViewer) as ScrollBar);

            ControlTemplate template;
            try
            {
                // FindResource throws when the key cannot be found. Catching that exception turns
                // a missing resource into a skipped swap.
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
            // If the view model or its tree is null, this returns an empty sequence. Otherwise
            // each root and all its descendants are flattened through Children, and only the
            // checked items are kept, evaluated each time the result is enumerated.
            get { return _viewModel?.TreeItems?.SelectMany(x => x.Flatten(y => y.Children)).Where(x => x.IsChecked) ?? Enumerable.Empty<TreeItem>(); }
        }

        public TreeItem SelectedItem
        {
            get { return _viewModel.SelectedItem; }
        }
    }
}
