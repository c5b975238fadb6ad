/*
 * Adds a grid column whose cells each show a button: a button already in the cell is reused, and
 * otherwise one is built from Content and the CommandParameter command.
 */
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using System.Windows;
using System.Windows.Input;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views
{
    public class GridButton : GridViewColumn
    {
        public ICommand CommandParameter { get; set; }

        public string Content { get; set; }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            var radButton = cell.Content as RadButton;
            if (radButton == null)
            {
                radButton = new RadButton
                    {
                        Content = Content,
                        Command = CommandParameter
                    };
            }

            // Set on reused buttons too, so the command always receives the cell's current row
            // item.
            radButton.CommandParameter = dataItem;

            return radButton;
        }
    }
}
