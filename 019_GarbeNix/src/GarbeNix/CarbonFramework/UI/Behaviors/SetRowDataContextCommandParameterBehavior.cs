/*
 * Sets a context menu item's command parameter to the data context of the grid view row the menu
 * was opened on, so a bound command receives that row's item. The handler runs on each Loaded
 * event while the behavior is attached.
 */
using System.Windows;
using System.Windows.Interactivity;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace GarbeNix.CarbonFramework.UI.Behaviors
{
    public class SetRowDataContextCommandParameterBehavior : Behavior<RadMenuItem>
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
            // A menu that is not a RadContextMenu leaves the command parameter unchanged, so it
            // may still hold the item from an earlier opening.
            var radMenu = AssociatedObject.Menu as RadContextMenu;

            if (radMenu != null)
            {
                var row = radMenu.GetClickedElement<GridViewRow>();
                if (row != null)
                {
                    AssociatedObject.CommandParameter = row.DataContext;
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
