/*
 * Runs a dialog where the user picks exception types from a type tree, a recent list and search
 * results, and exposes the picked types and the derived-types option to the caller. The
 * constructor checks the title and prompt, builds the view model and sets it as DataContext.
 * Scroll bar templates are swapped and the view model is initialized only on the first Loaded
 * event. Each checkbox handler asks the view model to recompute its checked types. When derived
 * types are included, a checked tree node also disables the nodes beneath it, and the tree
 * handlers keep that enabled state in step.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    public partial class ExceptionSelectorDialog
    {
        /// <summary>
        /// The single source for CheckedItems and IncludeDerivedTypes, and also the DataContext the
        /// XAML bindings read from.
        /// </summary>
        private readonly ExceptionSelectorDialogViewModel _viewModel;

        public ExceptionSelectorDialog(
            string title,
            string prompt,
            ITestElementErrorConfiguration errorConfiguration)
        {
            if (string.IsNullOrWhiteSpace(title))
            {
                // Empty and whitespace-only titles also end up here, reported as
                // ArgumentNullException.
                throw new ArgumentNullException("title");
            }

            if (string.IsNullOrWhiteSpace(prompt))
            {
                throw new ArgumentNullException("prompt");
            }

            InitializeComponent();

            // Each dialog instance gets a fresh Guid, and the title goes both to the dialog
            // provider and to the view model.
            DataContext = _viewModel = new ExceptionSelectorDialogViewModel(
                Guid.NewGuid(),
                new DispatcherWrapper(Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(this, title),
                errorConfiguration,
                title,
                prompt);

            Loaded += OnLoaded;
        }

        public IEnumerable<Type> CheckedItems
        {
            get { return _viewModel.CheckedTypes; }
        }

        public bool IncludeDerivedTypes
        {
            get { return _viewModel.IncludeDerivedTypes; }
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Loaded can fire again when the window is re-added to the visual tree, so
            // unsubscribing keeps template swapping and Initialize to one run.
            Loaded -= OnLoaded;

            // Named template parts exist only once the scroll viewer's template has been applied,
            // which is why this waits for Loaded.
            ApplyScrollViewerPart("PART_VerticalScrollBar", "VerticalScrollBar");
            ApplyScrollViewerPart("PART_HorizontalScrollBar", "HorizontalScrollBar");
            _viewModel.Initialize();
        }

        private void ApplyScrollViewerPart(string part, string resourceKey)
        {
            // Yields null when the part is missing or is not a ScrollBar, and that case is skipped
            // further down.
            var scrollBar = (TreeView.ScrollViewer.Template.FindName(part, TreeView.ScrollViewer) as ScrollBar);

            ControlTemplate scrollBarTemplate;
            try
            {
                // FindResource throws when the key is absent, and the catch turns that into null
                // so the default scroll bar template stays.
                scrollBarTemplate = FindResource(resourceKey) as ControlTemplate;
            }
            catch (ResourceReferenceKeyNotFoundException)
            {
                scrollBarTemplate = null;
            }

            if (scrollBar != null
                && scrollBarTemplate != null)
            {
                scrollBar.Template = scrollBarTemplate;
            }
        }

        private void TreeItem_OnCheckedChanged(object sender, RoutedEventArgs e)
        {
            // Without derived types, checking a node does not change which nodes are enabled.
            if (!_viewModel.IncludeDerivedTypes)
            {
                _viewModel.UpdateCheckedTypes();
                return;
            }

            var checkBox = sender as CheckBox;
            var treeItem = checkBox?.DataContext as TreeItem;

            if (treeItem == null)
            {
                return;
            }

            // Children are set to the opposite of the parent's check state, and the walk goes
            // deeper only below unchecked children. Example: checking A disables child B; if B is
            // itself checked, B's own children are not visited.
            treeItem.Children.Each(child => PerformTreeItemAction(child, x => x.IsEnabled = !treeItem.IsChecked, x => !x.IsChecked));
            _viewModel.UpdateCheckedTypes();
        }

        private void RecentItem_OnCheckedChanged(object sender, RoutedEventArgs e)
        {
            _viewModel.UpdateCheckedTypes();
        }

        private void SearchItem_OnCheckedChanged(object sender, RoutedEventArgs e)
        {
            var checkBox = sender as CheckBox;
            var typeItem = checkBox?.DataContext as TypeItem;

            if (typeItem == null)
            {
                return;
            }

            // Search results pass their type and new state directly instead of having the view
            // model rescan the tree.
            _viewModel.UpdateCheckedTypes(typeItem.Item, typeItem.IsChecked);
        }

        private void IncludeDerivedTypes_CheckedChanged(object sender, RoutedEventArgs e)
        {
            var checkBox = sender as CheckBox;
            // An indeterminate (null) state is ignored.
            if (checkBox == null || checkBox.IsChecked == null)
            {
                return;
            }

            // Every checked node anywhere in the tree has its whole subtree enabled or disabled to
            // match the option, so turning it on disables everything under checked nodes and
            // turning it off re-enables it.
            _viewModel.RootItems.SelectMany(x => x.Flatten(y => y.Children)).Where(x => x.IsChecked).Each(x =>
                x.Children.Each(y => y.SetIsEnabled(!checkBox.IsChecked.Value)));

            _viewModel.UpdateCheckedTypes();
        }

        private static void PerformTreeItemAction(
            TreeItem treeItem,
            Action<TreeItem> action,
            Func<TreeItem, bool> @continue)
        {
            if (treeItem == null)
            {
                throw new ArgumentNullException("treeItem");
            }

            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            if (@continue == null)
            {
                throw new ArgumentNullException("continue");
            }

            action(treeItem);

            if (!@continue(treeItem))
            {
                return;
            }

            treeItem.Children.Each(x => PerformTreeItemAction(x, action, @continue));
        }
    }
}
