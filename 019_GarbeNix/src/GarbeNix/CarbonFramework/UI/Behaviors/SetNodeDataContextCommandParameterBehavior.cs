/*
 * Sets a context menu item's command parameter to the data context of the tree view item the menu
 * was opened on. The Loaded handler is added in OnAttached and removed in OnDetaching, so it runs
 * only while the behavior is attached.
 */
using System.Windows;
using System.Windows.Interactivity;
using Telerik.Windows.Controls;

namespace GarbeNix.CarbonFramework.UI.Behaviors
{
    public class SetNodeDataContextCommandParameterBehavior : Behavior<RadMenuItem>
    {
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
            // If the item's menu is not a RadContextMenu, nothing is set and the menu stays open.
            var radMenu = AssociatedObject.Menu as RadContextMenu;

            if (radMenu != null)
            {
                var treeViewItem = radMenu.GetClickedElement<RadTreeViewItem>();
                if(treeViewItem != null)
                {
                    AssociatedObject.CommandParameter = treeViewItem.DataContext;
                }
                else
                {
                    // Close the menu if it's opened in empty space
                    radMenu.IsOpen = false;
                }
            }
        }
    }
}
