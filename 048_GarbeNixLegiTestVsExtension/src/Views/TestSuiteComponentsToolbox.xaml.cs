using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GarbeNix.LegiTest.VsExtension.ViewModels;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.VsExtension.Views
{
    /// <summary>
    /// The content of the components tool window: the actions, assertions or assets that fit the
    /// area selected in the open test suite; a double click adds the item.
    /// </summary>
    [ComVisible(false)]
    public partial class TestSuiteComponentsToolbox : UserControl
    {
        private readonly TestSuiteComponentsToolboxViewModel _viewModel;

        public TestSuiteComponentsToolbox()
        {
            InitializeComponent();
            DataContext = _viewModel = new TestSuiteComponentsToolboxViewModel(
                VsDialogProviderFactory.CreateDialogProvider(this, VsExtension.Resources.TestSuiteComponentsToolbox_TestSuiteComponentsToolbox_Test_Suite_Components));
            Loaded += OnLoaded;
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // The elements are read once, on the first showing of the window.
            Loaded -= OnLoaded;
            _viewModel.LoadAssets();
        }

        private void OnItemDoubleClick(object sender, MouseButtonEventArgs e)
        {
            _viewModel.AddItemCommand.Execute(null);
        }
    }
}
