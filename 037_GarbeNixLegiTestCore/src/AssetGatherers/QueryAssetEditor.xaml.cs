/*
 * Edits a query asset's text and lets the user choose which connection the query editor uses.
 * SetTypedAsset fills the text and, when a suite exists, fills the connection combo from
 * ConnectionSelectionRegistry. Selection changes then point the query editor at the chosen
 * connection. Two flags separate the phases: while items are added, selection events are ignored
 * entirely. While the default is chosen, the connection is applied but not written back to the
 * registry.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;

using App.Validation;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Wizards.InteractiveComparison;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for QueryAssetEditor.xaml
    /// </summary>
    public partial class QueryAssetEditor
    {
        /// <summary>
        /// True while combo items are being added, so the selection handler returns at once.
        /// </summary>
        private bool _seeding;
        /// <summary>
        /// True while PopulateCombo picks the default item, so that choice is applied to the editor
        /// but not recorded as a user selection.
        /// </summary>
        private bool _settingDefault;
        public QueryAssetEditor(ITestSuite owningSuite) :
            base(owningSuite)
        {
            InitializeComponent();
        }

        #region Event handlers

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Is Xaml event handler.")]
        private void OnTextChanged(object sender, EventArgs e)
        {
            if ((Asset != null) && (Suite != null))
            {
                RaiseCommitRequired();
            }
        }

        #endregion

        #region AssetEditor

        protected override void CommitTypedAsset()
        {
            Asset.Query = QueryEditor.Text;
        }

        protected override void SetTypedAsset(QueryAsset asset)
        {
            QueryEditor.Text = (asset != null) ? asset.Query : string.Empty;
            if ((asset != null) && (Suite != null))
            {
                // The combo is only filled when both an asset and a suite exist; a null asset just
                // clears the text.
                PopulateCombo(ConnectionSelectionRegistry.GetConnectionSelection(Suite, asset));
            }
        }

        #endregion

        private void PopulateCombo(ConnectionSelector list)
        {
            _seeding = true;

            ConnectionsComboBox.Items.Clear();

            foreach (ConnectionWrapper wrapper in list.ConnectionWrappers)
            {
                ConnectionsComboBox.Items.Add(new ComboBoxItem { Content = wrapper.Name, Tag = wrapper });
            }

            _seeding = false;
            _settingDefault = true;

            // An out-of-range SelectableIndex, e.g. -1, or 5 with three items, falls back to the
            // first item; an empty list selects nothing.
            if ((list.SelectableIndex >= 0) && (list.SelectableIndex < ConnectionsComboBox.Items.Count))
            {
                ConnectionsComboBox.SelectedItem = ConnectionsComboBox.Items[list.SelectableIndex];
            }
            else if (ConnectionsComboBox.Items.Count > 0)
            {
                ConnectionsComboBox.SelectedItem = ConnectionsComboBox.Items[0];
            }

            _settingDefault = false;
        }

        private void ConnectionsComboOnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (_seeding)
            {
                return;
            }

            // If nothing is selected or the item's tag is not a ConnectionWrapper, the result is
            // null and the editor's connection stays unchanged.
            ConnectionWrapper wrapper = (ConnectionsComboBox.SelectedItem as ComboBoxItem)?.Tag as ConnectionWrapper;

            if (wrapper != null)
            {
                QueryEditor.Connection = wrapper;
                // Only user choices are stored, keyed by this asset's unique id and the wrapper's
                // connection asset id, and only when an asset is set.
                if (!_settingDefault)
                {
                    if (Asset != null) ConnectionSelectionRegistry.SetConnectionSelection(Asset.UniqueId, wrapper.ConnectionAssetId);
                }
            }
        }
    }
}
