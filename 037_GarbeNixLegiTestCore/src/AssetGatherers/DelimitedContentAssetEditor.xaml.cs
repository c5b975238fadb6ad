#region Namespace Imports
using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.FileHandling;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.LegiTest.Core.Properties;
using System.Windows;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.UI.Helper;

#endregion

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for DelimitedContentAssetEditor.xaml
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1501:AvoidExcessiveInheritance", Justification = "Is necessary for implementation.")]
    public partial class DelimitedContentAssetEditor
    {
        #region Fields

        /// <summary>
        /// This field is kept so the old CommitRequired handler can be detached when another asset
        /// is loaded.
        /// </summary>
        private DelimitedFileReferenceAssetEditorViewModel _viewModel;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DelimitedContentAssetEditor"/> class.
        /// </summary>
        /// <param name="owningSuite">The parent suite.</param>
        public DelimitedContentAssetEditor(ITestSuite owningSuite)
            : base(owningSuite)
        {
            InitializeComponent();
        }

        #endregion

        #region Overrides of AssetEditor<DelimitedContentAsset>

        /// <summary>
        /// Commits the current edits against the existing asset
        /// </summary>
        protected override void CommitTypedAsset()
        {
        }

        /// <summary>
        /// When implemented in a derived class, sets the asset to be edited
        /// </summary>
        /// <param name="asset">The asset to edit.</param>
        protected override void SetTypedAsset(DelimitedContentAsset asset)
        {
            // Unsubscribing from the previous view model keeps it from raising commits for an
            // asset that is no longer being edited.
            if (_viewModel != null)
            {
                _viewModel.CommitRequired -= OnCommitRequired;
            }

            // Each asset gets a new view model with a fresh id. It becomes the DataContext in the
            // same statement, so bindings and the field always refer to the same instance.
            DataContext = _viewModel = new DelimitedFileReferenceAssetEditorViewModel(Guid.NewGuid(),
                                                                    new DispatcherWrapper(Dispatcher),
                                                                    VsDialogProviderFactory.CreateDialogProvider(this,
                                                                                                                 Strings.DelimitedContentAssetEditor_SetTypedAsset_Delimited_Content_Asset_Editor),
                                                                    asset);

            // Commit requests from the view model are forwarded to the base editor through
            // RaiseCommitRequired.
            _viewModel.CommitRequired += OnCommitRequired;

        }

        private void OnCommitRequired(object sender, EventArgs eventArgs)
        {
            // Commits are driven from the view model, which is why CommitTypedAsset has no body.
            RaiseCommitRequired();
        }



        #endregion
    }
}
