using System.Windows;
using GarbeNix.Common.Providers.Ssrs.ViewModels;

namespace SsrsMonitoringConsole
{
    /// <summary>
    /// The console's one window: the reporting dashboard and the report mover as tabs, whose selection the
    /// MainWindowViewModel keeps (saving the profile on each change).
    /// </summary>
    public partial class MainWindow : Window
    {
        private readonly MainWindowViewModel _viewModel;

        public MainWindow()
        {
            InitializeComponent();
            DataContext = _viewModel = new MainWindowViewModel();
            Loaded += OnLoaded;
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // The view model restores the last used report database and web servers only the first time.
            _viewModel.LoadedCommand.Execute(null);
        }
    }
}
