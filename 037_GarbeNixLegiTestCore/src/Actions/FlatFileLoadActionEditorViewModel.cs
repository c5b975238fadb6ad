/*
 * Backs the editor for a flat-file load action by exposing the chosen file asset, the target
 * resource key, the disk-based flag, a column selection and a row filter. Most changes are written
 * straight into the action and followed by CommitRequired, so the owning editor can persist them.
 * The Columns list is rebuilt from the action's columns on construction and after the asset is
 * picked or edited. Each column's IsSelected change rewrites the action's comma-joined
 * ExcludedColumns and keeps at least one column selected. The commands open dialogs and read their
 * results back into the action.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class FlatFileLoadActionEditorViewModel : ViewModelBase
    {

        /// <summary>
        /// The model
        /// </summary>
        private readonly FlatFileLoadAction _action;

        private readonly IExtendedDialogProvider _dialogProvider;

        /// <summary>
        /// Display text only: the descriptive path of the file asset, never written back to the
        /// action.
        /// </summary>
        private string _connectionName;
        private string _targetResourceKey;
        private bool _diskBased;

        public ObservableCollection<SelectableColumn> Columns { get; } = new ObservableCollection<SelectableColumn>();

        public FlatFileLoadActionEditorViewModel( FlatFileLoadAction action , IExtendedDialogProvider dialogProvider)
        {
            if (action == null)
                throw new ArgumentNullException(nameof(action));

            if(dialogProvider == null)
                throw new ArgumentNullException(nameof(dialogProvider));


            _action = action;
            _dialogProvider = dialogProvider;


            // When no asset matches the stored id, ConnectionName stays null.
            var asset = _action.GetAsset(_action.FileReferenceAssetUniqueId);

            if (asset != null)
            {
                    _connectionName = asset.GetDescriptivePath();
            }


            // Runs after _action is assigned, since it reads the action's excluded and available
            // columns.
            SeedColumns();

            _targetResourceKey = _action.TargetResourceKey;
            _diskBased = _action.DiskBased;

            ChooseConnectionCommand = new RelayCommand(ChooseConnection);

            EditAssetCommand = new RelayCommand(EditAsset);

            EditFilterCommand = new RelayCommand(EditFilter);
        }

        public event EventHandler<EventArgs> CommitRequired;


        /// <summary>
        /// Updates the ignored columns from the excluded Columns
        /// </summary>
        private void SeedColumns()
        {
            // Old columns are unhooked before clearing, so a discarded column no longer updates
            // ExcludedColumns or raises commits.
            foreach( var selectableColumn in Columns)
            {
                selectableColumn.PropertyChanged -= SelectableColumnOnPropertyChanged;
            }

            Columns.Clear();

            // Predicate that tells, for a column name, whether the ExcludedColumns text matches
            // it.
            var allMatchingColumns =
                ColumnSelectionReader.CreateExclusionPredicate(_action.ExcludedColumns);


            var columns = _action.GetColumns(_action.EffectiveOwningSuite());                

            columns.Select(column =>
            {
                var exclude = allMatchingColumns(column.ColumnName);

                // A column starts selected unless the exclusion predicate matches it.
                var selectableColumn = new SelectableColumn(column.ColumnName, !exclude);
                selectableColumn.PropertyChanged += SelectableColumnOnPropertyChanged;

                return selectableColumn;
            })
                .Each(Columns.Add);

            // Runs after every rebuild so the enabled flags match the new list.
            ApplySelectionEnabledToColumns();
        }

        /// <summary>
        /// Applies the selection enabled flag to Columns according to the number selected
        /// </summary>
        private void ApplySelectionEnabledToColumns()
        {

            var selectedColumns = Columns.Count(x => x.IsSelected);

            // A column stays enabled if more than one is selected or it is itself unselected.
            // Example: of A, B and C, only A is selected, so the count is 1 and A is disabled
            // while B and C stay enabled; the last selected column cannot be cleared.
            Columns.Each(x=>x.IsSelectionEnabled = selectedColumns > 1 || !x.IsSelected);
        }

        private void SelectableColumnOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            if (propertyChangedEventArgs.PropertyName != nameof(SelectableColumn.IsSelected))
                return;

            ApplySelectionEnabledToColumns();

            // Example: B and C unselected gives "B,C"; with all selected it is the empty string.
            // The Any check keeps Aggregate from running on an empty sequence.
            _action.ExcludedColumns = Columns.Any(x => !x.IsSelected) ? Columns.Where(x => !x.IsSelected).Select(x=>x.ColumnName).Aggregate((x,y)=>$"{x},{y}") : string.Empty; 
            
            CommitRequired.Raise(this);

        }

        /// <summary>
        /// Edits the File Reference Asset
        /// </summary>
        private void EditAsset()
        {
            var owningSuite = _action.EffectiveOwningSuite();

            // When there is no owning suite, or the id does not resolve to an ITestAsset, nothing
            // opens.
            var testAsset = owningSuite?.FindTestObject(_action.FileReferenceAssetUniqueId) as ITestAsset;

            if (testAsset == null)
                return;

            var dialog = new AssetEditorDialog(owningSuite, testAsset);

            WindowHelper.ShowVsDialog(dialog);

            // as part of editing the asset in the viewer might have added or removed a column we have to rebind the Selected Columns
            SeedColumns();
        }

        /// <summary>
        /// Gets a value indicating whether this instance has an implicit connection.
        /// </summary>
        /// <value><c>True</c> if this instance has an implicit connection; otherwise <c>false</c>.</value>
        public bool HasImplicitConnection => _action.HasImplicitConnection;

        /// <summary>
        /// Gets whether this action has an implicit resource key.
        /// </summary>
        public bool HasImplicitResourceKey => _action.HasImplicitResourceKey;

        /// <summary>
        /// Gets or sets the name of the connection.
        /// </summary>
        /// <value>The name of the connection.</value>
        public string ConnectionName
        {
            get { return _connectionName; }
            set
            {
                // The equality guard skips redundant notifications. This setter neither touches
                // the action nor raises CommitRequired; ChooseConnection does that itself.
                if (_connectionName == value)
                    return;

                _connectionName = value;
                RaisePropertyChanged(nameof(ConnectionName));
            }
        }

        /// <summary>
        /// The Res Key of the target sql connection config
        /// </summary>
        public string TargetResourceKey
        {
            get { return _targetResourceKey; }
            set
            {
                // Writes through to the action and raises CommitRequired before notifying the
                // binding.
                if (_targetResourceKey == value)
                    return;

                _targetResourceKey = value;
                _action.TargetResourceKey = value;

                CommitRequired.Raise(this);

                RaisePropertyChanged(nameof(TargetResourceKey));
            }
        }

        public RelayCommand EditAssetCommand { get; private set; }

        public bool DiskBased
        {
            get { return _diskBased; }
            set
            {
                // Same pattern as TargetResourceKey: no-op on equal value, else write-through,
                // commit, notify.
                if (_diskBased == value)
                    return;

                _diskBased = value;
                _action.DiskBased = value;

                CommitRequired.Raise(this);

                RaisePropertyChanged(nameof(DiskBased));
            }
        }

        /// <summary>
        /// Gets the choose connection command.
        /// </summary>
        public RelayCommand ChooseConnectionCommand { get; private set; }

        /// <summary>
        /// Chooses the connection and updates the connection name in the dialog.
        /// </summary>
        private void ChooseConnection()
        {
            var owningSuite = _action.EffectiveOwningSuite();

            var title = Strings.DelimitedFileLoadActionEditorViewModel_ChooseConnection_Choose_Delimited_File_Reference;

            // The picker is limited to delimited file reference, delimited content and fixed-width
            // file reference assets.
            var types = new[]
            {
                DelimitedFileReferenceAsset.UniqueAssetTypeId,
                DelimitedContentAsset.UniqueAssetTypeId,
                FixedWidthFileReferenceAsset.UniqueAssetTypeId
            };

            ITestAsset asset;

            // When PickAsset returns false, the action, name and columns are left as they were.
            if (!TestAssetPickerOptionEditor.PickAsset(owningSuite, _action, title, types, out asset))
                return;

            // The action, the displayed path and the column list are all updated, then a single
            // commit covers the whole change.
            _action.FileReferenceAssetUniqueId = asset.UniqueId;
            ConnectionName = asset.GetDescriptivePath();
            SeedColumns();

            CommitRequired.Raise(this);
        }

        /// <summary>
        /// Gets the edit filter command.
        /// </summary>
        public RelayCommand EditFilterCommand { get; private set; }

        /// <summary>
        /// Edits the filter.
        /// </summary>
        private void EditFilter()

        {
            var suite = _action.EffectiveOwningSuite();

            // Without an owning suite no filter editor is shown.
            if ( suite == null )
                return;

            var editor = new GridFilterEditorWindow(
                _action,
                suite,
                _action.FilterExpression);

            // The editor's owner is set through the dialog provider before it is shown.
            _dialogProvider.ApplyOwner(editor);

            WindowHelper.ShowVsDialog(editor);

            // CommitRequired is raised only if the editor's expression differs from the action's
            // current one.
            if (_action.FilterExpression == editor.FilterExpression)
                return;     
            
            _action.FilterExpression = editor.FilterExpression;
            CommitRequired.Raise(this);
        }
    }
}
