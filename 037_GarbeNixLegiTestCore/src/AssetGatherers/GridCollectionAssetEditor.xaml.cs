/*
 * Edits a grid collection asset by handing it to a view model that becomes the control's data
 * context. SetTypedAsset builds a fresh view model for each asset and forwards that model's
 * CommitRequired event as the editor's own commit request. The query and connection pickers copy
 * values from a chosen suite asset into the view model. Focusing the query editor loads a schema
 * when the provider is SqlClient. CommitTypedAsset copies nothing itself, because edits flow
 * through the view model that was built around the asset.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for GridCollectionAssetEditor.xaml
    /// </summary>
    public partial class GridCollectionAssetEditor
    {
        /// <summary>
        /// This field is null until SetTypedAsset runs, and the pick and focus handlers dereference
        /// it, so they rely on that call having happened first.
        /// </summary>
        private GridCollectionAssetEditorViewModel _viewModel;

        public GridCollectionAssetEditor(ITestSuite owningSuite) :
            base(owningSuite)
        {
            InitializeComponent();
        }


        #region AssetEditor

        protected override void CommitTypedAsset()
        {
        }

        protected override void SetTypedAsset(GridCollectionAsset asset)
        {
            // The model gets a new Guid, a dispatcher wrapper and a dialog provider titled for
            // this editor, along with the asset. The single assignment sets both the field and the
            // binding context.
            DataContext = _viewModel =
                new GridCollectionAssetEditorViewModel(
                    Guid.NewGuid(),
                    new DispatcherWrapper(Dispatcher),
                    VsDialogProviderFactory.CreateDialogProvider(this, Strings.GridCollectionAssetEditor_SetTypedAsset_Grid_Collection_Asset_Editor),
                    asset);

            // Relays the view model's change notice through OnCommitRequired as this editor's
            // commit request.
            _viewModel.CommitRequired += OnCommitRequired;
        }

        #endregion

        private void OnCommitRequired(object sender, EventArgs e)
        {
            RaiseCommitRequired();
        }

        private void ChooseQueryAsset(object sender, RoutedEventArgs e)
        {
            ITestAsset asset;
            // The picker is limited to the Queries group; only a true result leads to an update.
            if (TestAssetPickerOptionEditor.PickAsset(Suite, null, Strings.GridCollectionAssetEditor_ChooseQueryAsset_the_query, new[] { CoreAssetGroups.Queries }, out asset))
            {
                // The picked asset is used only if it is a StringAsset, and its Value becomes the
                // query text; any other type is ignored.
                var stringAsset = asset as StringAsset;
                if (stringAsset != null)
                {
                    _viewModel.Query = stringAsset.Value;
                }
            }
        }

        private void ChooseConnectionAsset(object sender, RoutedEventArgs e)
        {
            ITestAsset asset;
            if (TestAssetPickerOptionEditor.PickAsset(Suite, null, Strings.GridCollectionAssetEditor_ChooseConnectionAsset_the_connection, new[] { CoreAssetGroups.Connections }, out asset))
            {
                var connectionAsset = asset as ConnectionAsset;
                if (connectionAsset != null)
                {
                    // Both the connection string and the provider invariant name are copied, so
                    // the later focus handler can check the provider before loading a schema.
                    _viewModel.ConnectionString = connectionAsset.ConnectionString;
                    _viewModel.ProviderName = connectionAsset.ProviderInvariantName;
                }
            }

        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Is called from XAML")]
        private void QueryEditorOnGotFocus(object sender, RoutedEventArgs e)
        {
            // The schema is loaded only for the SqlClient invariant name, compared ignoring case;
            // other providers get no schema load.
            if (string.Equals(_viewModel.ProviderName, "System.Data.SqlClient", StringComparison.OrdinalIgnoreCase))
            {
                QueryEditor.Broker.LoadSchema(_viewModel.ConnectionString, false);
            }
        }
    }
}
