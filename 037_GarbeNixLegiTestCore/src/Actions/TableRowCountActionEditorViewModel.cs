/*
 * Edits a TableRowCountAction in a form. The user picks a connection asset from the action's
 * owning suite. The table names from that database are loaded on a background task and shown in
 * AvailableTables. The chosen table and resource key are written back into the action, and each
 * such write raises CommitRequiredHandler. SetAction binds the action and must be called first;
 * until then the setters only change the view model's own values.
 */
#region

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

#endregion

namespace GarbeNix.LegiTest.Core.Actions
{
    internal class TableRowCountActionEditorViewModel : MessengerViewModel
    {
        /// <summary>
        /// The action being edited. It stays null until SetAction runs, and while it is null no
        /// edit is written through or committed.
        /// </summary>
        private TableRowCountAction _action;

        private bool _isBusy;

        private string _connectionDescriptivePath;
        private string _selectedTable;
        private string _targetResourceKey;

        public TableRowCountActionEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider)
            : base(token, dispatcher, dialogProvider)
        {
            AvailableTables = new ObservableCollection<string>();

            SelectConnectionAssetCommand = new RelayCommand(SelectConnectionAsset);
        }

        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                if (_isBusy == value) return;

                _isBusy = value;

                RaisePropertyChanged("IsBusy");
            }
        }

        public event EventHandler CommitRequiredHandler;

        public string ConnectionDescriptivePath
        {
            get { return _connectionDescriptivePath; }
            set
            {
                if (_connectionDescriptivePath == value) return;

                _connectionDescriptivePath = value;

                RaisePropertyChanged("ConnectionDescriptivePath");
            }
        }

        public ObservableCollection<string> AvailableTables { get; set; }

        public string SelectedTable
        {
            get { return _selectedTable; }
            set
            {
                if (_selectedTable == value) return;

                _selectedTable = value;

                RaisePropertyChanged("SelectedTable");

                // Without a bound action, only the displayed value changes and no commit is
                // requested.
                if (_action == null) return;

                _action.TargetTableName = value;

                CommitRequiredHandler.Raise(this);
            }
        }

        public string TargetResourceKey
        {
            get { return _targetResourceKey; }
            set
            {
                if (_targetResourceKey == value) return;

                _targetResourceKey = value;

                RaisePropertyChanged("TargetResourceKey");

                if (_action == null) return;

                _action.TargetResourceKey = value;

                CommitRequiredHandler.Raise(this);
            }
        }

        public RelayCommand SelectConnectionAssetCommand { get; private set; }

        public void SetAction(TableRowCountAction action)
        {
            if (action == null) throw new ArgumentNullException("action");

            _action = action;

            // The backing field is assigned directly so that loading the action does not write the
            // value back or raise CommitRequiredHandler.
            _targetResourceKey = action.TargetResourceKey;
            RaisePropertyChanged("TargetResourceKey");

            var asset = ExtractConnectionAsset(action);

            // If the stored asset id cannot be resolved to a connection, the path and tables are
            // left untouched and no database query is made.
            if (asset == null)
            {
                return;
            }

            _connectionDescriptivePath = asset.GetDescriptivePath();
            RaisePropertyChanged("ConnectionDescriptivePath");

            // Restores the saved table by a case-insensitive match against the loaded names, so a
            // stored "orders" selects "Orders". With no match the selection becomes null. The
            // field is again set directly, so no commit is raised.
            SetConnection(asset, tableList =>
            {
                _selectedTable = tableList.FirstOrDefault(x => x.Equals(action.TargetTableName, StringComparison.OrdinalIgnoreCase));
                RaisePropertyChanged("SelectedTable");
            });
        }

        private void SelectConnectionAsset()
        {
            // parentSuit is null both when no action is bound and when the action has no owning
            // suite. Either case reports that no assets are available.
            var parentSuit = (_action == null) ? null : _action.EffectiveOwningSuite();

            if (parentSuit == null)
            {
                DialogProvider.ShowError(Strings.TableRowCountActionEditorViewModel_SelectConnectionAsset_No_assets_available_, Strings.TableRowCountActionEditorViewModel_SelectConnectionAsset_There_are_no_connection_assets_available_for_selection_);
                return;
            }

            ITestAsset asset;

            // The picker offers only the Connections group. A cancelled pick, or an asset that is
            // not a ConnectionAsset, leaves everything unchanged.
            if (TestAssetPickerOptionEditor.PickAsset(parentSuit, null, Strings.TableRowCountActionEditorViewModel_SelectConnectionAsset_the_connection, new[] { CoreAssetGroups.Connections }, out asset))
            {
                var connection = asset as ConnectionAsset;

                if (connection != null)
                {
                    _action.ConnectionAssetId = connection.UniqueId;
                    ConnectionDescriptivePath = connection.GetDescriptivePath();
                    CommitRequiredHandler.Raise(this);
                    // Unlike SetAction, this uses the public setter. The first name in the
                    // unsorted query result is written into the action and a second commit is
                    // requested. An empty result gives a null selection.
                    SetConnection(connection, tableList => SelectedTable = tableList.FirstOrDefault());
                }
            }
        }

        private void SetConnection(ConnectionAsset connection, Action<System.Collections.Generic.IList<string>> afterAction)
        {
            if (connection == null) throw new ArgumentNullException("connection");

            // IsBusy is cleared in GetAvailableTablesTask's finally block through the dispatcher,
            // on both success and failure.
            IsBusy = true;

            Task.Factory
                .StartNew(() => GetAvailableTablesTask(connection))
                .ContinueWith(x =>
                {
                    // GetAvailableTablesTask catches exceptions itself, so a failed query normally
                    // arrives here as an empty list and clears AvailableTables.
                    if (x.IsCanceled || x.IsFaulted) return;

                    SetAvailableTables(x.Result);

                    if (afterAction != null)
                    {
                        // The callback sets bound properties, so it is run through Dispatch rather
                        // than on the worker thread.
                        Dispatch(() => afterAction(x.Result));
                    }
                });
        }

        private void SetAvailableTables(IEnumerable<string> tables)
        {
            // The bound collection is only changed inside Dispatch. It is cleared and then
            // refilled in the default string order.
            Dispatch(() =>
            {
                AvailableTables.Clear();

                tables.OrderBy(x => x).Each(AvailableTables.Add);
            });
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Connection exceptions not predictable")]
        private System.Collections.Generic.IList<string> GetAvailableTablesTask(ConnectionAsset connection)
        {
            try
            {
                return DatabaseHelper.GetTableList(connection.ProviderInvariantName, connection.ConnectionString);
            }
            catch (Exception ex)
            {
                // After the error dialog, execution falls through to return an empty list.
                DialogProvider.ShowException(ex, "getting available tables", false, GetType().Assembly);
            }
            finally
            {
                Dispatch(() => IsBusy = false);
            }

            return Enumerable.Empty<string>().ToList();
        }

        private static ConnectionAsset ExtractConnectionAsset(TableRowCountAction action)
        {
            // Returns null when the action has no owning suite, when no asset carries the stored
            // id, or when the matching asset is not a ConnectionAsset.
            if (action == null) return null;

            var suite = action.EffectiveOwningSuite();

            if (suite == null) return null;

            return suite.GetAllAssets().FirstOrDefault(x => x.UniqueId == action.ConnectionAssetId) as ConnectionAsset;
        }
    }
}
