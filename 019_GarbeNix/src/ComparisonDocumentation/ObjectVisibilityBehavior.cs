using System.Windows;
using System.Windows.Interactivity;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using GarbeNix.CarbonFramework.UI.ViewModel;

namespace ComparisonDocumentation
{
    /// <summary>
    /// Shows a context-menu item only for grid rows that match its kind: object rows when
    /// ShowForObjects is true, property rows when it is false.
    /// </summary>
    internal class ObjectVisibilityBehavior : Behavior<RadMenuItem>
    {
        /// <summary>
        /// Determines whether the menu item should be shown for objects, or properties
        /// </summary>
        public bool ShowForObjects { get; set; }

        protected override void OnAttached()
        {
            base.OnAttached();
            AssociatedObject.Loaded += OnMenuItemLoaded;
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();
            AssociatedObject.Loaded -= OnMenuItemLoaded;
        }

        private void OnMenuItemLoaded(object sender, RoutedEventArgs e)
        {
            var radMenu = AssociatedObject.Menu as RadContextMenu;

            if (radMenu != null)
            {
                var gridViewRow = radMenu.GetClickedElement<GridViewRow>();
                if (gridViewRow != null)
                {
                    var cell = gridViewRow.DataContext as ICarbonObjectWrapper;
                    if (cell != null)
                    {
                        // The cell data context is an ICarbonObjectWrapper, so show/hide the menu item
                        // based on if the row represents an object or property

                        if (cell.Property != null)
                            AssociatedObject.Visibility = ShowForObjects ? Visibility.Collapsed : Visibility.Visible;
                        else
                            AssociatedObject.Visibility = ShowForObjects ? Visibility.Visible : Visibility.Collapsed;
                        // Return here so the hide-on-failure fallback below runs only when no
                        // wrapper row was found.
                        return;
                    }
                }
            }

            // Always hide on failure
            AssociatedObject.Visibility = Visibility.Hidden;
        }
    }
}
