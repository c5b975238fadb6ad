/*
 * Hosts a WPF editor for a delimited file reference asset. Each time an asset is set, a fresh view
 * model is built around it and bound as the data context. Its commit requests are relayed through
 * the base editor's own commit notification.
 */
using System;
using System.ComponentModel.Composition;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

#pragma warning disable 1591
namespace GarbeNix.LegiTest.Core.AssetGatherers

{
    /// <summary>
    /// Interaction logic for DelimitedFileReferenceAssetEditor.xaml
    /// </summary>
    public partial class DelimitedFileReferenceAssetEditor : AssetEditor<DelimitedFileReferenceAsset>
    {
        /// <summary>
        /// Null until the first SetTypedAsset call; replaced on every later call.
        /// </summary>
        DelimitedFileReferenceAssetEditorViewModel _viewModel;

        public DelimitedFileReferenceAssetEditor(ITestSuite owningSuite)
            : base(owningSuite)
        {
            InitializeComponent();
        }

        protected override void CommitTypedAsset()
        {
        }

        protected override void SetTypedAsset(DelimitedFileReferenceAsset asset)
        {
            if (_viewModel != null)
            {
                // Detach the previous view model so a replaced model can no longer raise commits
                // through this editor.
                _viewModel.CommitRequired -= OnCommitRequired;
            }
            // Each call gets a new Guid and a dialog provider tied to this control.
            DataContext = _viewModel = new DelimitedFileReferenceAssetEditorViewModel(Guid.NewGuid(), new DispatcherWrapper(Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, Strings.DelimitedFileReferenceAssetEditor_SetTypedAsset_Delimited_File_Reference_Asset_Editor), asset);
            _viewModel.CommitRequired += OnCommitRequired;
        }

        void OnCommitRequired(object sender, EventArgs eventArgs)
        {
            // Relays the view model's request unchanged.
            RaiseCommitRequired();
        }
    }
}
#pragma warning restore 1591
