using System.Runtime.InteropServices;
using System.Windows;
using Telerik.Windows.Controls;

namespace GarbeNix.LegiTest.VsExtension.Behaviors
{
    /// <summary>
    /// Correctly sets the clicked element for a list box command parameter on a 
    /// menu and list box item within a list box item template.
    /// </summary>
    [ComVisible(false)]
    public class SetRowDataContextCommandParameterBehavior : System.Windows.Interactivity.Behavior<RadMenuItem>
    {
        #region overrides

        /// <summary>
        /// Called after the behavior is attached to an AssociatedObject.
        /// </summary>
        /// <remarks>
        /// Override this to hook up functionality to the AssociatedObject.
        /// </remarks>
        protected override void OnAttached()
        {
            base.OnAttached();
            // Hooked to Loaded so the clicked element is read each time the menu item loads.
            AssociatedObject.Loaded += OnMenuItemLoaded;
        }

        /// <summary>
        /// Called when the behavior is being detached from its AssociatedObject, but before it has
        /// actually occurred.
        /// </summary>
        /// <remarks>
        /// Override this to unhook functionality from the AssociatedObject.
        /// </remarks>
        protected override void OnDetaching()
        {
            base.OnDetaching();
            AssociatedObject.Loaded -= OnMenuItemLoaded;
        }

        #endregion

        #region event handling

        private void OnMenuItemLoaded(object sender, RoutedEventArgs e)
        {
            // Does nothing when the menu item is not inside a RadContextMenu.
            var contextMenu = AssociatedObject.Menu as RadContextMenu;
            if (contextMenu != null)
            {
                var listBoxItem = contextMenu.GetClickedElement<RadListBoxItem>();

                if (listBoxItem != null)
                {
                    // The command then gets the data item of the row that was clicked.
                    AssociatedObject.CommandParameter = listBoxItem.DataContext;
                }
                else
                {
                    // Closes the menu when the click did not land on a list box item, so no
                    // command can run without a row.
                    contextMenu.IsOpen = false;
                }
            }
        }

        #endregion
    } // SetRowDataContextCommandParameterBehavior
} // GarbeNix.LegiTest.VsExtension.Behaviors
