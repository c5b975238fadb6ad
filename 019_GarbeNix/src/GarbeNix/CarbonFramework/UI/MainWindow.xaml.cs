namespace GarbeNix.CarbonFramework.UI
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;

    using ComparisonDocumentation;

    using Telerik.Windows.Controls;
    using Telerik.Windows.Controls.GridView;
    using Telerik.Windows.Controls.TreeListView;

    using GarbeNix.CarbonFramework.UI.ViewModel;

    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        /// <summary>
        /// For some reason, the tree view is making calls to the expanded/collapsed events whenever it is refreshed.  
        /// Even though the row is already the desired state the methods are called.  By adding a boolean we can put a 
        /// check in to stop the <see cref="TreeViewRowIsExpandedChanged"/> method from trying to swap templates. 
        /// </summary>
        private bool _suppressExpansionEvents;

        public MainWindow()
        {
            this.InitializeComponent();

            // Double-click is wired in code rather than in XAML, so ClearItemsSource can detach it
            // along with the other tree handlers.
            this.radTreeView1.MouseDoubleClick += RadTreeViewMouseDoubleClick;
        }

        /// <summary>
        /// Empties the tree from the leaves up, then detaches the tree's bindings and handlers.
        /// After this call the view no longer reacts to data loads or double-clicks.
        /// </summary>
        public void ClearItemsSource()
        {
            // peel off of the root to appease the gods of cleanup 
            var viewModel = this.DataContext as MainViewModel;
            if (viewModel != null)
            {
                RemoveChildren(viewModel.Root);
            }

            this.radTreeView1.ItemsSource = null;
            this.radTreeView1.DataContext = null;
            this.radTreeView1.DataLoaded -= this.TreeViewDataLoaded;
            this.radTreeView1.DataLoading -= this.TreeViewDataLoading;
            this.radTreeView1.MouseDoubleClick -= RadTreeViewMouseDoubleClick;
            this.DataContext = null;
        }

        private static void RadTreeViewMouseDoubleClick(object sender, MouseButtonEventArgs mouseButtonEventArgs)
        {
            // Find the row that was double clicked and toggle its expansion state.

            var dependencyObject = mouseButtonEventArgs.OriginalSource as FrameworkElement;
            if (dependencyObject != null)
            {
                var row = dependencyObject.ParentOfType<TreeListViewRow>();
                if (row != null)
                {
                    // Toggling IsExpanded raises RowIsExpandedChanged, so a double-click also
                    // swaps the row style.
                    row.IsExpanded = !row.IsExpanded;
                }
            }
        }

        /// <summary>
        /// Children are cleared before their parent collection, depth first; a null child
        /// collection ends that branch.
        /// </summary>
        private static void RemoveChildren(System.Collections.Generic.ICollection<ICarbonObjectWrapper> root)
        {
            if (root == null)
            {
                return;
            }

            foreach (var node in root)
            {
                // recursively peel off tree
                RemoveChildren(node.Children);
            }

            root.Clear();
        }

        private void TreeViewDataLoaded(object sender, System.EventArgs e)
        {
            // DataLoading and DataLoaded bracket a refresh. Expansion changes raised between them
            // are ignored, so refreshes do not alter the set of expanded nodes.
            this._suppressExpansionEvents = false;
        }

        private void TreeViewDataLoading(object sender, GridViewDataLoadingEventArgs e)
        {
            this._suppressExpansionEvents = true;
        }

        private void TreeViewRowIsExpandedChanged(object sender, RowEventArgs e)
        {
            if (this._suppressExpansionEvents)
            {
                return;
            }

            // swap template
            var row = e.Row as TreeListViewRow;
            // The selector is looked up by resource key, so renaming treeRowStyleSelector in XAML
            // silently turns off style swapping.
            var styleSelector = this.TryFindResource("treeRowStyleSelector") as TreeRowStyleSelector;
            var item = e.Row.Item as ICarbonObjectWrapper;
            if (row != null && item != null && styleSelector != null)
            {
                if (row.IsExpanded)
                {
                    styleSelector.NodeExpanded(item);
                }
                else
                {
                    styleSelector.NodeCollapsed(item);
                }
            }
        }
    }
}
