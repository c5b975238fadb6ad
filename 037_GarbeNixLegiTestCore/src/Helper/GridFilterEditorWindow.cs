using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// A dialog that edits the filter expression of an action; <see cref="FilterExpression"/> holds the
    /// result, unchanged when the dialog is cancelled.
    /// </summary>
    public class GridFilterEditorWindow : Window
    {
        private readonly TextBox _expressionBox;

        public GridFilterEditorWindow(ITestElement element, ITestSuite suite, string filterExpression)
        {
            Element = element;
            Suite = suite;
            FilterExpression = filterExpression;

            Title = Strings.GridFilterEditorWindow_GridFilterEditorWindow_Edit_Filter;
            Width = 500;
            Height = 300;
            ShowInTaskbar = false;

            var root = new DockPanel { Margin = new Thickness(8) };
            var buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 8, 0, 0) };
            var ok = new Button { Content = "OK", IsDefault = true, MinWidth = 75 };
            ok.Click += (s, e) =>
            {
                FilterExpression = _expressionBox.Text;
                DialogResult = true;
            };
            var cancel = new Button { Content = "Cancel", IsCancel = true, MinWidth = 75, Margin = new Thickness(8, 0, 0, 0) };
            buttons.Children.Add(ok);
            buttons.Children.Add(cancel);
            DockPanel.SetDock(buttons, Dock.Bottom);
            root.Children.Add(buttons);

            _expressionBox = new TextBox { Text = filterExpression ?? string.Empty, AcceptsReturn = true, TextWrapping = TextWrapping.Wrap };
            root.Children.Add(_expressionBox);
            Content = root;
        }

        public ITestElement Element { get; private set; }

        public ITestSuite Suite { get; private set; }

        public string FilterExpression { get; private set; }
    }
}
