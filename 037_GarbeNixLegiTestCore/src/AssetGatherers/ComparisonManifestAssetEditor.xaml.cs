/*
 * Hosts the WPF editor for a comparison manifest asset and also serves as the asset picker that
 * its view model calls back into. Each time an asset is set, the editor builds a new view model
 * and makes it the DataContext. It then gives the view model's left and right column collections
 * to the column converter resource. Finally, it relays the view model's CommitRequired event as
 * the editor's own commit request.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Converters;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    public partial class ComparisonManifestAssetEditor : AssetEditor<ComparisonManifestAsset>, IAssetPickerProvider
    {
        public ComparisonManifestAssetEditor(ITestSuite owningSuite)
            : base(owningSuite)
        {
            InitializeComponent();
        }

        /// <summary>
        /// Returns the element chosen in the picker dialog, or null when PickAsset reports that no
        /// element was picked.
        /// </summary>
        public ITestElement ShowAssetPicker(Func<ITestElement, bool> selector, string optionName)
        {
            var option = new TestElementPickerOptionEditor(selector, Strings.ComparisonManifestAssetEditor_ShowAssetPicker_Choose_Grid_Provider);

            ITestElement asset;

            return option.PickAsset(
                Suite,
                selector,
                out asset)
                       ? asset
                       : null;
        }

        protected override void CommitTypedAsset()
        {
        }

        private ComparisonManifestAssetEditorViewModel _viewModel;

        protected override void SetTypedAsset(ComparisonManifestAsset asset)
        {
            // The previous view model is unhooked first, so a replaced view model can no longer
            // trigger commits through this editor.
            if (_viewModel != null)
            {
                _viewModel.CommitRequired -= OnCommitRequired;
            }

            DataContext = _viewModel = new ComparisonManifestAssetEditorViewModel(
                Guid.NewGuid(),
                new DispatcherWrapper(Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(this, Strings.ComparisonManifestAssetEditor_SetTypedAsset_Comparison_Manifest_Asset_Editor),
                asset,
                this);

            // The converter is found as a resource and skipped when it is missing or of another
            // type; when found, it receives the same collection instances that the view model
            // fills during gathering.
            var converter = TryFindResource("ColumnEntryConverter") as PairedColumnEntryConverter;

            if (converter != null)
            {
                converter.LeftColumns = _viewModel.LeftColumns;
                converter.RightColumns = _viewModel.RightColumns;
            }

            _viewModel.CommitRequired += OnCommitRequired;
        }

        private void OnCommitRequired(object sender, EventArgs eventArgs)
        {
            RaiseCommitRequired();
        }
    }
}
