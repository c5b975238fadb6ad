/*
 * WPF dialog code-behind that makes a PublishAssemblyDialogViewModel its DataContext, built from
 * the window's dispatcher, a dialog provider owned by this window, and the given suite and
 * configuration names. Callers read the chosen target through TargetConfiguration after the dialog
 * closes.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Windows;
using GarbeNix.LegiTest.Core.Publishing;
using GarbeNix.LegiTest.VsExtension.ViewModels;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.VsExtension.Views
{
    /// <summary>
    /// Interaction logic for PublishAssemblyDialog.xaml
    /// </summary>
    [ComVisible(false)]
    public partial class PublishAssemblyDialog
    {
        private readonly PublishAssemblyDialogViewModel _viewModel;

        public PublishAssemblyDialog(IList<string> legiTestFileNames, IEnumerable<string> configurationNames)
        {
            InitializeComponent();
            DataContext = _viewModel = new PublishAssemblyDialogViewModel(new DispatcherWrapper(Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, VsExtension.Resources.NewItemWizardDialog_NewItemWizardDialog_Add_Test_Suite), legiTestFileNames, configurationNames);
            Loaded += OnLoaded;
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Detaching first makes the view model's OnLoaded run once, even if WPF raises Loaded
            // again.
            Loaded -= OnLoaded;
            _viewModel.OnLoaded();
        }

        public PublishTargetConfiguration TargetConfiguration
        {
            get { return _viewModel.Target; }
        }
    }
}
