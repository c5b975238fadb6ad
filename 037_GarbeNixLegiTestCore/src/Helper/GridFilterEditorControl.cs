using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Edits a grid filter action: the grid to filter, whether it is disk based, and the filter expression.
    /// Binds to the DataContext's GridResourceKey, DiskBased, FilterExpression and SelectGridCommand.
    /// </summary>
    public class GridFilterEditorControl : UserControl
    {
        public GridFilterEditorControl()
        {
            var panel = new StackPanel { Margin = new Thickness(4) };

            panel.Children.Add(new TextBlock { Text = "Grid" });
            var gridRow = new DockPanel();
            var selectButton = new Button { Content = "...", MinWidth = 24, Margin = new Thickness(4, 0, 0, 0) };
            selectButton.SetBinding(Button.CommandProperty, new Binding("SelectGridCommand"));
            DockPanel.SetDock(selectButton, Dock.Right);
            gridRow.Children.Add(selectButton);
            var gridKey = new TextBox { IsReadOnly = true };
            gridKey.SetBinding(TextBox.TextProperty, new Binding("GridResourceKey") { Mode = BindingMode.OneWay });
            gridRow.Children.Add(gridKey);
            panel.Children.Add(gridRow);

            var diskBased = new CheckBox { Content = "Disk based", Margin = new Thickness(0, 4, 0, 4) };
            diskBased.SetBinding(CheckBox.IsCheckedProperty, new Binding("DiskBased"));
            panel.Children.Add(diskBased);

            panel.Children.Add(new TextBlock { Text = "Filter expression" });
            var expression = new TextBox { AcceptsReturn = true, MinHeight = 60, TextWrapping = TextWrapping.Wrap };
            expression.SetBinding(TextBox.TextProperty, new Binding("FilterExpression") { UpdateSourceTrigger = UpdateSourceTrigger.LostFocus });
            panel.Children.Add(expression);

            Content = panel;
        }
    }
}
