/*
 * Hosts the license manager view: sets the theme, binds a new view model given a fresh token, this
 * window's dispatcher and a dialog provider, and loads licenses once on Loaded.
 */
using System;
using System.Windows;
using LicenseManager.ViewModel;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Telerik.Windows.Controls;

namespace LicenseManager
{   
    public partial class LicenseManagerWindow : Window
    {
        private readonly LicenseManagerViewModel _viewModel;

        public LicenseManagerWindow()
        {
            StyleManager.ApplicationTheme = new Windows8Theme();
            InitializeComponent();
            DataContext = _viewModel = new LicenseManagerViewModel(Guid.NewGuid(), new DispatcherWrapper(Dispatcher), ExtendedDialogProviderFactory.ForWpfObject(this));
            Loaded += OnLoaded;
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            _viewModel.Load();
            // Unsubscribing keeps Load to a single run even if Loaded fires again.
            Loaded -= OnLoaded;
        }
    }
}
