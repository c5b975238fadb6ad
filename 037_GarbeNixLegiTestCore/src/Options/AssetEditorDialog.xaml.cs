using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Options
{
    /// <summary>
    /// Provides the dialog the user will use to edit an asset.
    /// </summary>
    public partial class AssetEditorDialog
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AssetEditorDialog" /> class.
        /// </summary>
        /// <param name="targetSuite">The target suite.</param>
        /// <param name="asset">The asset to be edited.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="asset"/> is <see langword="null" />.
        /// </exception>
        public AssetEditorDialog(ITestSuite targetSuite, ITestAsset asset)
        {
            // Only the asset is checked here. A null targetSuite is rejected by the view model's
            // constructor instead.
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            InitializeComponent();
            // Must follow InitializeComponent, because EditorControl exists only after the XAML
            // has loaded.
            DataContext =
                ViewModel = new AssetEditorDialogViewModel(Guid.NewGuid(), new DispatcherWrapper(Dispatcher),
                    VsDialogProviderFactory.CreateDialogProvider(this, Strings.AssetPickerDialog_AssetPickerDialog_Asset_Picker), targetSuite,
                    asset, EditorControl);
        }

        /// <summary>
        /// Gets the view model.
        /// </summary>
        /// <value>The view model.</value>
        public AssetEditorDialogViewModel ViewModel { get; private set; }
    }
}
