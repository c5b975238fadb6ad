/*
 * View model for one side of an interactive comparison, holding the query, connection,
 * grid-loading action and its editor, the displayed grid and the raw source grid. Setting
 * Connection keeps the shared shadow test in step: it registers the data provider as an asset and,
 * for providers that need no query, places an execute action in the test's first execution track
 * and hands it to a new editor. Changes to the query, the connection or any property of the
 * current action set IsDirty, and nothing here resets it. Replacing SourceGrid records, by column
 * name, which columns moved to another index.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.RowStoreGrid.UI;
using StringComparer = System.StringComparer;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    public class ComparisonSide : ViewModelBase
    {
        private const string QueryPropertyName = "Query";
        private string _query;

        private const string ConnectionPropertyName = "Connection";
        private ConnectionWrapper _connection;

        private const string ExecuteActionPropertyName = "ExecuteAction";
        private ITestStepAction _executeAction;

        private const string ExecuteActionEditorPropertyName = "ExecuteActionEditor";
        private ElementEditorControl _executeActionEditor;

        private const string IsDirtyPropertyName = "IsDirty";
        private bool _isDirty;

        private const string GridPropertyName = "Grid";
        private IAugmentedGrid _grid;
        private IGrid _sourceGrid;

        /// <summary>
        /// Test edited as connections change: its assets gain data providers, and its first
        /// execution track holds the current action.
        /// </summary>
        private readonly ITest _shadowTest;

        /// <summary>
        /// UniqueId used to find an existing action in the shadow test before a newly created one
        /// is used.
        /// </summary>
        private readonly Guid _gridLoaderId;

        public ComparisonSide(ITest shadowTest, Guid gridLoaderId)
        {
            if (shadowTest == null)
                throw new ArgumentNullException("shadowTest");

            _shadowTest = shadowTest;

            _gridLoaderId = gridLoaderId;
            IndexChanges = new List<ColumnIndexChange>();
        }

        #region Properties

        public string Query
        {
            get { return _query; }
            set
            {
                // An unchanged value raises no notification and does not mark the side dirty.
                if (_query == value) return;

                _query = value;

                RaisePropertyChanged(QueryPropertyName);

                IsDirty = true;
            }
        }

        public ConnectionWrapper Connection
        {
            get { return _connection; }
            set
            {
                if (_connection == value)
                    return;

                _connection = value;

                RaisePropertyChanged(ConnectionPropertyName);
                IsDirty = true;

                // Removes the current action from the first track before the replacement is
                // decided; it is added back further down if the provider still needs no query.
                if(ExecuteAction != null)
                    _shadowTest.ExecutionTracks.First().Steps.Remove(ExecuteAction);

                // A provider is added to the assets once, matched by UniqueId, so switching back
                // to a connection does not duplicate it.
                if (_connection?.DataProvider != null &&
                    _shadowTest.Assets.None(x => x.UniqueId == _connection.DataProvider.UniqueId))
                {
                    _shadowTest.Assets.Add(_connection.DataProvider);
                }

                // A null connection or provider counts as requiring a query, which drops the
                // action and editor; clearing ExecuteAction also unsubscribes its change handler.
                if (_connection?.DataProvider?.RequiresQuery ?? true)
                {
                    ExecuteActionEditor = null;
                    ExecuteAction = null;
                }
                else
                {
                    ExecuteActionEditor = new ElementEditorControl();
                    // Created first to learn which action type the provider uses; it is kept only
                    // when nothing reusable is found.
                    var newExecuteAction = Connection.DataProvider.CreateExecuteGridAction();
                    // An existing action of the same type is kept with its settings. Otherwise an
                    // action with _gridLoaderId and that type is taken from the shadow test, or
                    // failing that the new one. For example, switching between two providers that
                    // create the same action type keeps the configured action.
                    if (ExecuteAction == null ||
                        ExecuteAction.GetType() != newExecuteAction.GetType())
                    {
                        ExecuteAction = _shadowTest.GetAllElements().OfType<ITestStepAction>()
                                                   .FirstOrDefault(x => x.UniqueId == _gridLoaderId && x.GetType() == newExecuteAction.GetType())
                                        ?? newExecuteAction;
                    }

                    // Guarantees that a track exists for the First calls.
                    if (_shadowTest.ExecutionTracks.Count == 0)
                    {
                        _shadowTest.ExecutionTracks.Add(new TestExecutionTrack());
                    }

                    // The provider prepares the action before it joins the track and the editor.
                    Connection?.DataProvider?.PrepareActionForEdit(ExecuteAction);
                    _shadowTest.ExecutionTracks.First().Steps.Add(ExecuteAction);

                    ExecuteActionEditor.SetElement(ExecuteAction);
                }
            }
        }

        public ITestStepAction ExecuteAction
        {
            get { return _executeAction; }
            set
            {
                if (_executeAction == value)
                    return;

                // The handler moves from the old action to the new one, so only the current action
                // marks this side dirty.
                if (_executeAction != null)
                {
                    _executeAction.PropertyChanged -= ExecuteActionOnPropertyChanged;
                }

                _executeAction = value;

                if (_executeAction != null)
                {
                    _executeAction.PropertyChanged += ExecuteActionOnPropertyChanged;
                }
                RaisePropertyChanged(ExecuteActionPropertyName);
            }
        }

        private void ExecuteActionOnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs propertyChangedEventArgs)
        {
            IsDirty = true;
        }

        public ElementEditorControl ExecuteActionEditor
        {
            get { return _executeActionEditor; }
            set
            {
                if (_executeActionEditor == value)
                    return;

                _executeActionEditor = value;
                RaisePropertyChanged(ExecuteActionEditorPropertyName);
            }
        }

        /// <summary>
        /// Raises a notification only on an actual change; edits set it to true, and this class
        /// never clears it.
        /// </summary>
        public bool IsDirty
        {
            get { return _isDirty; }
            set
            {
                if (_isDirty == value)
                    return;

                _isDirty = value;
                RaisePropertyChanged(IsDirtyPropertyName);
            }
        }

        public IAugmentedGrid Grid
        {
            get { return _grid; }
            set
            {
                if (_grid == value)
                    return;

                _grid = value;
                RaisePropertyChanged(GridPropertyName);
            }
        }

        /// <summary>
        /// Has no equality check and raises no notification: every assignment, even of the same
        /// grid or of null, rebuilds IndexChanges.
        /// </summary>
        public IGrid SourceGrid
        {
            get { return _sourceGrid; }
            set
            {
                IndexChanges.Clear();

                // Maps the old grid's column names, case-insensitively, to their indexes; blank
                // names are skipped, and a repeated name keeps its last index.
                Dictionary<string, int> dictionary =
                    new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

                if (_sourceGrid != null)
                {
                    foreach (var typeHandler in _sourceGrid.TypeHandlers.Where(x => !string.IsNullOrWhiteSpace(x.ColumnName)))
                    {
                        dictionary[typeHandler.ColumnName] = typeHandler.ColumnIndex;
                    }
                }

                _sourceGrid = value;

                if (_sourceGrid != null)
                {
                    // A named column present in both grids at different indexes is recorded. E.g.
                    // old Id=0, Name=1 and new name=0, ID=1 give changes 1→0 for name and 0→1 for
                    // ID; columns found in only one grid produce nothing.
                    foreach (var typeHandler in _sourceGrid.TypeHandlers.Where(x => !string.IsNullOrWhiteSpace(x.ColumnName)))
                    {
                        int index;
                        if (dictionary.TryGetValue(typeHandler.ColumnName, out index))
                        {
                            if (index != typeHandler.ColumnIndex)
                            {
                                IndexChanges.Add(new ColumnIndexChange(index, typeHandler.ColumnIndex, typeHandler.ColumnName));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Filled only by the SourceGrid setter; the same list instance is cleared and refilled in
        /// place.
        /// </summary>
        public IList<ColumnIndexChange> IndexChanges { get; }
        
        /// <summary>
        /// Plain settable IDs, not linked to Connection or Query in this class.
        /// </summary>
        public Guid ConnectionId { get; set; }
        public Guid QueryId{ get; set; }
        #endregion
    }
}
