using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace CarbonCompare
{
    /// <summary>
    /// The program's window: the comparison view (MainWindow) under a menu that saves the results and generates
    /// documentation. As the licence manager's window does for its view model, it hands the view model a dispatcher
    /// wrapper and a dialog provider over itself; it shows the errors that the view model reports and starts the
    /// comparison once it is loaded.
    /// </summary>
    public class ComparisonWindow : Window
    {
        private readonly MainViewModel _viewModel;

        public ComparisonWindow(MainViewModel viewModel)
        {
            _viewModel = viewModel;
            Title = viewModel.Manifest.ComparisonName;
            Width = 1000;
            Height = 700;
            viewModel.Dispatcher = new DispatcherWrapper(Dispatcher);
            viewModel.DialogProvider = ExtendedDialogProviderFactory.ForWpfObject(this);
            viewModel.ErrorEncountered += (s, e) => viewModel.Dispatcher.BeginInvoke(
                () => viewModel.DialogProvider.ShowException(e.GetException(), "comparing " + Title, false, typeof(ComparisonWindow).Assembly));

            var saveResults = new MenuItem { Header = "Save results…" };
            saveResults.Click += (s, e) => SaveResults();
            var generateDocumentation = new MenuItem { Header = "Generate documentation…" };
            generateDocumentation.Click += (s, e) => viewModel.GenerateDocument();

            // Both need a finished comparison: its result manifest and its root pair.
            var menu = new Menu { IsEnabled = false };
            menu.Items.Add(saveResults);
            menu.Items.Add(generateDocumentation);
            viewModel.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == "ResultsPageVisibility")
                {
                    viewModel.Dispatcher.BeginInvoke(() => menu.IsEnabled = viewModel.ResultsPageVisibility == Visibility.Visible);
                }
            };

            var view = new GarbeNix.CarbonFramework.UI.MainWindow { DataContext = viewModel };
            DockPanel.SetDock(menu, Dock.Top);
            var panel = new DockPanel();
            panel.Children.Add(menu);
            panel.Children.Add(view);
            Content = panel;
            Loaded += OnLoaded;
        }

        /// <summary>
        /// Shows a window for the view model and runs until it is closed.
        /// </summary>
        public static void Run(MainViewModel viewModel)
        {
            new Application().Run(new ComparisonWindow(viewModel));
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            Loaded -= OnLoaded;
            _viewModel.StartProcess.Execute(null);
        }

        private void SaveResults()
        {
            string fileName;
            if (_viewModel.DialogProvider.GetSaveFileName(out fileName, "xml", "Comparison results (*.xml)|*.xml", "Save results", _viewModel.Manifest.ComparisonName, null)
                && _viewModel.ExportResults.CanExecute(fileName))
            {
                _viewModel.ExportResults.Execute(fileName);
            }
        }
    }
}
