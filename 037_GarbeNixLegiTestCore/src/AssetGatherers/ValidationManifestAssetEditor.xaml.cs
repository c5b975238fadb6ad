using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for ValidationManifestAssetEditor.xaml
    /// </summary>
    public partial class ValidationManifestAssetEditor : AssetEditor<ValidationManifestAsset>, IAssetPickerProvider
    {
        ValidationManifestAssetEditorViewModel _viewModel = null;

        /// <summary>
        /// Creates a new ValidationManifestAssetEditor and initializes its owning Suite.
        /// </summary>
        /// <param name="owningSuite"></param>
        public ValidationManifestAssetEditor(ITestSuite owningSuite)
            : base(owningSuite)
        {
            InitializeComponent();
        }

        /// <summary>
        /// Lets the user pick a grid provider from the suite; returns null when nothing was picked.
        /// </summary>
        public ITestElement ShowAssetPicker(Func<ITestElement, bool> selector, string optionName)
        {
            // The selector is passed both to the option editor and to PickAsset.
            var editor = new TestElementPickerOptionEditor(selector, "Choose Grid Provider");
            ITestElement result;
            // A cancelled or empty pick returns null, so callers must check for null.
            return editor.PickAsset(Suite, selector, out result) ? result : null;
        }

        /// <summary>
        /// Commits the current edits to the <see cref="AssetEditor{T}.Asset"/>.
        /// Called by the public implementation of <see cref="AssetEditor.CommitEdit()"/>.
        /// </summary>
        protected override void CommitTypedAsset()
        {
            // Relies on SetTypedAsset having run; before that _viewModel is null.
            _viewModel.CommitValidationManifest();
        }

        /// <summary>
        /// Sets the data context of the current editor to an instance of type <see cref="ValidationManifestAssetEditorViewModel"/>.
        /// </summary>
        /// <param name="asset"></param>
        protected override void SetTypedAsset(ValidationManifestAsset asset)
        {
            // A new view model with a fresh Guid replaces the old one on every asset change, so
            // state such as CanSelectGridProvider or GridColumns set earlier is lost and must be
            // applied again after this call.
            DataContext = _viewModel = new ValidationManifestAssetEditorViewModel(Guid.NewGuid(),
                new DispatcherWrapper(Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, Strings.ValidationManifestAssetEditor_SetTypedAsset_Validation_Manifest_Asset_Editor), asset, this,
                    () =>
                    {
                        // The callback repeats the same guard as the other editors, so changes
                        // made while the view model loads do not request a commit.
                        if (Asset != null && Suite != null)
                            RaiseCommitRequired();
                    });
        }

        /// <summary>
        /// Disables picking new grid providers.
        /// </summary>
        public void DisableGridPicking()
        {
            // Only affects the current view model; calling before SetTypedAsset fails because
            // _viewModel is still null.
            _viewModel.CanSelectGridProvider = false;
        }

        /// <summary>
        /// Replaces the view model's columns with the given ones; existing ones are removed first
        /// so repeated calls do not accumulate.
        /// </summary>
        public void SetColumns(IEnumerable<GridColumn> columns)
        {
            _viewModel.GridColumns.Clear();
            columns.Each(_viewModel.GridColumns.Add);
        }
    }
}
