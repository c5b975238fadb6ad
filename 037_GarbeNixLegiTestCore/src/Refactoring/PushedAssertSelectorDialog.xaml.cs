/*
 * A dialog that shows a test suite as a tree so the user can pick a pushed assert, with most state
 * kept in a view model. The constructor checks the text arguments, builds the view model as
 * DataContext and hooks Loaded. On first load it swaps in custom scroll bar templates and then
 * initializes the view model. The public properties read from or forward to that view model.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    /// <summary>
    /// Interaction logic for PushedAssertSelectorDialog.xaml
    /// </summary>
    public partial class PushedAssertSelectorDialog
    {
        private readonly PushedAssertSelectorDialogViewModel _viewModel;
        
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "2#", Justification = "The client method takes a string parameter")]
        public PushedAssertSelectorDialog(string title, string prompt, ITestSuite suite, Guid selectedAssertId) 
        {
            // Empty or whitespace-only text is rejected as well as null, both with
            // ArgumentNullException.
            if (string.IsNullOrWhiteSpace(title))
            {
                throw new ArgumentNullException("title");
            }
            if (string.IsNullOrWhiteSpace(prompt))
            {
                throw new ArgumentNullException("prompt");
            }

            InitializeComponent();

            // Each dialog gets a new instance id, and the view model receives a dispatcher wrapper
            // and a dialog provider built for this window.
            DataContext = _viewModel = new PushedAssertSelectorDialogViewModel(Guid.NewGuid(), 
                                                                               new DispatcherWrapper(Dispatcher),
                                                                               VsDialogProviderFactory.CreateDialogProvider(this, title),
                                                                               title, 
                                                                               prompt, 
                                                                               suite, 
                                                                               selectedAssertId);

            Loaded += OnLoaded;
        }

        /// <summary>
        /// A predicate that can be used to invalidate invalid tree items based on the application state, 
        /// which the dialog cannot possibly know about.  Typically, this property can be used to limit 
        /// valid selections to certain types 
        /// </summary>
        public Func<TreeItem, bool> ItemSelectionValidator
        {
            get { return _viewModel.ItemSelectionValidator; }
            set { _viewModel.ItemSelectionValidator = value; }
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        { 
            // The handler removes itself first, so template swapping and view model setup run only
            // on the first Loaded event.
            Loaded -= OnLoaded;

            ApplyScrollViewerPart("PART_VerticalScrollBar", "VerticalScrollBar");
            ApplyScrollViewerPart("PART_HorizontalScrollBar", "HorizontalScrollBar");

            _viewModel.Initialize();
        }

        /// <summary>
        /// Looks up a named scroll bar part in the tree view's scroll viewer template and applies
        /// the resource template with the given key.
        /// </summary>
        private void ApplyScrollViewerPart(string part, string resourceKey)
        {
            var scrollBar = TreeView.ScrollViewer.Template.FindName(part, TreeView.ScrollViewer) as ScrollBar;

            ControlTemplate controlTemplate;
            try
            {
                // FindResource throws when the key is missing; the catch turns that into null, so
                // the default scroll bar template stays in place.
                controlTemplate = FindResource(resourceKey) as ControlTemplate;
            }
            catch (ResourceReferenceKeyNotFoundException)
            {
                controlTemplate = null;
            }
            if (scrollBar != null && controlTemplate != null)
            {
                scrollBar.Template = controlTemplate;
            }
        }

        public IEnumerable<TreeItem> CheckedItems
        {
            // All root items are flattened through their children and filtered lazily, so each
            // read reflects the current check marks at any depth.
            get { return _viewModel.RootItems.SelectMany(x => x.Flatten(c => c.Children)).Where(x => x.IsChecked); }
        }

        public TreeItem SelectedItem
        {
            get { return _viewModel.SelectedItem; }
        }
    }
}
