/*
 * Hosts an interactive editor that runs an expected query and an actual query, compares the two
 * result grids under an editable comparison manifest and shows the counts and the pass state. Both
 * sides load on a background task, then their mappings are re-indexed and checked against the
 * loaded columns before a grid pair is built; UI-bound state changes go back through BeginDispatch
 * or Dispatch. Column context-menu commands and the Ignore/IncludeEqualRows settings edit the
 * view-model mapping collections or the Manifest and then call ReloadRequired. That either reruns
 * the comparison at once or only marks it out of date. CreateDataComparisonInfo packs the edited
 * state with the IDs kept from the info given to the constructor.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.RowStoreGrid.UI;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    /// View model for the interactive comparison editor. It builds on ComparisonManifestEditorBase,
    /// which supplies the Manifest, the key, comparison and aggregate mapping collections,
    /// LeftColumns and RightColumns, IsBusy and the dispatch helpers. Left always means the
    /// Expected side and right means the Actual side. Edits usually touch both a view-model
    /// collection and the matching Manifest list. After each run, UpdateViewModelMappings rebuilds
    /// the view-model collections from the Manifest, so the Manifest is the copy that survives a
    /// run.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Is complex, moderate maintainability ok.")]
    public class InteractiveComparisonControlViewModel : ComparisonManifestEditorBase
    {
        /// <summary>
        /// The info passed to the constructor, possibly null. It is kept for values the editor
        /// never changes: query IDs, grid loader IDs, assertion and manifest IDs, timeouts, the
        /// shadow test and the connection factory. Every read uses null-conditional access, so a
        /// null value gives Guid.Empty, a 30 timeout or null.
        /// </summary>
        private readonly DataComparisonInfo _originalDataComparisonInfo;

        /// <summary>
        /// The side and column last passed to SetContextMenuColumn. The column-menu commands read
        /// these, so SetContextMenuColumn has to run before any of those commands executes.
        /// </summary>
        private ComparisonSide _contextMenuSide;
        private int _contextMenuColumnIndex;
        /// <summary>
        /// Set by ReloadRequired when auto reload is off, and cleared at the start of
        /// RunComparisonCore.
        /// </summary>
        private bool _comparisonOutOfDate;
        private bool _isPassedComparison;
        private bool _isPassedComparisonVisible;
        private InteractiveComparisonControlSubpage _subpage;
        private InteractiveComparisonControlResultsPage _resultsPage;
        private bool _canAutoMapComparisonColumns;
        private bool _includeEqualRows = true;
        private bool _ignoreExpectedOnlyRows;
        private bool _ignoreActualOnlyRows;
        private bool _ignoreDifferentRows;
        private bool _ignoreAggregatesOutOfTolerance;
        private bool _isDiskBased;
        private bool _autoReloadComparison = true;
        /// <summary>
        /// Passed as the row limit to AugmentedGridPairFactory.Create on each run. Changing it does
        /// not trigger a reload.
        /// </summary>
        private int _rowLimit = 100000;
        private GridHighlightColors _highlightColors = new GridHighlightColors();
        private string _resultsText = @"Comparison not yet run";

        public ObservableCollection<ConnectionWrapper> AvailableConnections { get; } = new ObservableCollection<ConnectionWrapper>();

        public ObservableCollection<AggregationResultWrapper> AggregationResults { get; } = new ObservableCollection<AggregationResultWrapper>();

        /// <summary>
        /// The base receives the result of Manifest?.Clone() rather than the manifest object
        /// itself, together with the expected and actual column lists. A null dataComparisonInfo is
        /// allowed: every access is null-conditional, and SetInitialValues returns at once.
        /// </summary>
        public InteractiveComparisonControlViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, DataComparisonInfo dataComparisonInfo)
            : base(Guid.NewGuid(), dispatcher, dialogProvider, dataComparisonInfo?.Manifest?.Clone(), dataComparisonInfo?.Expected?.Columns, dataComparisonInfo?.Actual?.Columns)
        {
            _originalDataComparisonInfo = dataComparisonInfo;
            // The can-execute check reads IsBusy, so OnBusyChanged re-queries this command
            // whenever busy state flips.
            RunComparisonCommand = new RelayCommand(() => RunComparison(), () => !IsBusy);
            ShowKeysSubpageCommand = new RelayCommand(() => Subpage = InteractiveComparisonControlSubpage.Keys);
            ShowComparisonsSubpageCommand = new RelayCommand(() => Subpage = InteractiveComparisonControlSubpage.Comparisons);
            ShowAggregatesSubpageCommand = new RelayCommand(() => Subpage = InteractiveComparisonControlSubpage.Aggregates);
            ShowConfigurationSubpageCommand = new RelayCommand(() => Subpage = InteractiveComparisonControlSubpage.Configuration);
            AutoMapComparisonColumnsCommand = new RelayCommand(AutoMapComparisonColumns);
            ShowSummaryResultsPageCommand = new RelayCommand(() => ResultsPage = InteractiveComparisonControlResultsPage.Summary);
            ShowAggregatesResultsPageCommand = new RelayCommand(() => ResultsPage = InteractiveComparisonControlResultsPage.Aggregates);

            // The six column-menu commands are enabled by flags that SetContextMenuColumn computes
            // for the right-clicked column.
            SetColumnAsKeyCommand = new RelayCommand(SetColumnAsKey, () => CanSetColumnAsKey);
            AddColumnToKeysCommand = new RelayCommand(AddColumnToKeys, () => CanAddColumnToKeys);
            RemoveColumnFromKeysCommand = new RelayCommand(RemoveColumnFromKeys, () => CanRemoveColumnFromKeys);
            AddColumnToComparisonCommand = new RelayCommand(AddColumnToComparison, () => CanAddColumnToComparison);
            EditColumnComparisonCommand = new RelayCommand(EditColumnComparison, () => CanEditColumnComparison);
            RemoveColumnFromComparisonCommand = new RelayCommand(RemoveColumnFromComparison, () => CanRemoveColumnFromComparison);

            // Both sides share one test object, either the supplied shadow test or a placeholder.
            // A missing grid loader ID becomes Guid.Empty.
            var shadowTest = GetShadowTest(dataComparisonInfo);
            Actual = new ComparisonSide(shadowTest, dataComparisonInfo?.ActualGridLoaderId ?? Guid.Empty);
            Expected = new ComparisonSide(shadowTest, dataComparisonInfo?.ExpectedGridLoaderId ?? Guid.Empty);

            SetDefaultPage(ComparisonManifestEditorPage.MainEdit);
            // Runs after Expected and Actual exist, because it writes connection and query values
            // into them.
            SetInitialValues(dataComparisonInfo);
        }

        /// <summary>
        /// Returns the supplied shadow test when there is one. Otherwise it builds a placeholder
        /// Suite, Group and Test chain with one execution track and returns the innermost test, so
        /// ComparisonSide always gets a test that sits inside a suite and a group.
        /// </summary>
        private static ITest GetShadowTest(DataComparisonInfo dataComparisonInfo)
        {
            if (dataComparisonInfo?.ShadowTest != null)
                return dataComparisonInfo.ShadowTest;

            var wrapperSuite = new TestSuite { Name = "Suite" };
            var wrapperGroup = new TestGroup { Name = "Group" };
            var wrapperTest = new Test { Name = "Test" };
            wrapperTest.ExecutionTracks.Add(new TestExecutionTrack());

            wrapperGroup.Tests.Add(wrapperTest);
            wrapperSuite.TestGroups.Add(wrapperGroup);

            return wrapperTest;
        }

        /// <summary>
        /// Records the clicked column and derives every column-menu flag from the side's current
        /// grid. Key and faded index sets fall back to empty sets when there is no grid. Working
        /// through the boolean logic, the key and add-to-comparison flags come out true only for a
        /// faded, non-key column. Example: with keys {0} and faded {2}, column 2 enables
        /// SetColumnAsKey, AddColumnToComparison and AddColumnToKeys. Column 1 enables edit and
        /// remove of its comparison. Column 0 enables only RemoveColumnFromKeys.
        /// </summary>
        public void SetContextMenuColumn(ComparisonSide side, int columnIndex)
        {
            if (side == null)
                throw new ArgumentNullException(nameof(side));
            _contextMenuSide = side;
            _contextMenuColumnIndex = columnIndex;
            var keys = side.Grid?.KeyIndexes ?? new HashSet<int>();
            var faded = side.Grid?.FadedIndexes ?? new HashSet<int>();
            var isKeyOnSide = keys.Contains(columnIndex);
            var isColumnAvailable = !keys.Contains(columnIndex) && !faded.Contains(columnIndex);
            CanAddColumnToComparison = CanSetColumnAsKey = !isKeyOnSide && !isColumnAvailable;
            // Adding to existing keys needs at least one key already, so an empty key set offers
            // only SetColumnAsKey.
            CanAddColumnToKeys = CanSetColumnAsKey && keys.Count > 0;
            CanRemoveColumnFromKeys = isKeyOnSide;
            CanEditColumnComparison = CanRemoveColumnFromComparison = isColumnAvailable;
        }

        #region Column Menu Support

        public bool CanSetColumnAsKey { get; set; }

        /// <summary>
        /// Replaces every key with the clicked column. Both key lists are cleared first, then
        /// AddColumnToKeys builds and validates the single new mapping. If that validation fails,
        /// the old keys are already gone.
        /// </summary>
        private void SetColumnAsKey()
        {
            KeyColumnMappings.Clear();
            Manifest.KeyColumnMappings.Clear();
            AddColumnToKeys();
        }

        public bool CanAddColumnToKeys { get; set; }

        /// <summary>
        /// Builds a key mapping with the expected index on the left and the actual index on the
        /// right. It first looks on the opposite side for a column with exactly the same name (an
        /// ordinal, case-sensitive match). Example: right-clicking actual column "Id" at index 3,
        /// with expected "Id" at index 1, gives left 1 and right 3. When no name matches, the
        /// name-and-index constructor is used instead.
        /// </summary>
        private void AddColumnToKeys()
        {
            var selectedColumnName = GetColumnSideActualName();
            var columnSideActualIndex = GetColumnSideActualIndex();
            KeyColumnMapping comparison;
            if (_contextMenuSide == Actual)
            {
                var target = Expected.SourceGrid?
                    .TypeHandlers
                    .FirstOrDefault(x => String.Equals(x.ColumnName, selectedColumnName));
                if (target != null)
                    comparison = new KeyColumnMapping(new GridSortKey(target.ColumnIndex, false, target.ColumnName), new GridSortKey(columnSideActualIndex, false, selectedColumnName));
                else
                    comparison = new KeyColumnMapping(selectedColumnName, columnSideActualIndex);
            }
            else if (_contextMenuSide == Expected)
            {
                var target = Actual.SourceGrid?
                    .TypeHandlers
                    .FirstOrDefault(x => String.Equals(x.ColumnName, selectedColumnName));
                if (target != null)
                    comparison = new KeyColumnMapping(new GridSortKey(columnSideActualIndex, false, selectedColumnName), new GridSortKey(target.ColumnIndex, false, target.ColumnName));
                else
                    comparison = new KeyColumnMapping(selectedColumnName, columnSideActualIndex);
            }
            else
                return;
            // Each index must fall within its own side's loaded column count. Taking the example
            // above, that needs an expected count above 1 and an actual count above 3. A side with
            // no grid fails this check, and an error dialog is shown.
            var contains = Actual.SourceGrid != null && Actual.SourceGrid.ColumnCount > comparison.RightColumnIndex;
            if (!contains || !(Expected.SourceGrid != null && Expected.SourceGrid.ColumnCount > comparison.LeftColumnIndex))
            {
                DialogProvider.ShowError(Strings.InteractiveComparisonControlViewModel_AddColumnToKeys_Cannot_add_column_to_keys, Strings.InteractiveComparisonControlViewModel_AddColumnToKeys_The_column_index_selected_is_not_available_on_both_sides_of_the_comparison__Please_use_the_keys_tab_below_to_enter_custom_mappings_between_different_indexes_on_each_side_of_the_comparison_);
                return;
            }

            // The mapping goes into both the view-model list and the Manifest. The Manifest copy
            // is the one that survives the next UpdateViewModelMappings.
            KeyColumnMappings.Add(comparison);
            Manifest.KeyColumnMappings.Add(comparison);
            ReloadRequired();
        }

        public bool CanRemoveColumnFromKeys { get; set; }

        /// <summary>
        /// Removes the first key mapping that the side matcher accepts from each list, then
        /// reloads. When nothing matches, nothing is removed, but a reload still happens.
        /// </summary>
        private void RemoveColumnFromKeys()
        {
            var matcher = GetColumnSideMatcher();
            KeyColumnMappings.Remove(KeyColumnMappings.FirstOrDefault(x => matcher(x)));
            Manifest.KeyColumnMappings.Remove(Manifest.KeyColumnMappings.FirstOrDefault(x => matcher(x)));
            ReloadRequired();
        }

        /// <summary>
        /// Picks which index of a paired entry to compare against the clicked column:
        /// RightColumnIndex for the Actual side, LeftColumnIndex otherwise. An unresolved column
        /// (-1) gives a matcher that accepts nothing.
        /// </summary>
        private Func<IPairedColumnEntry, bool> GetColumnSideMatcher()
        {
            var index = GetColumnSideActualIndex();
            if (index < 0)
                return x => false;
            Func<IPairedColumnEntry, bool> matcher = x => x.LeftColumnIndex == index;
            if (_contextMenuSide == Actual)
                matcher = x => x.RightColumnIndex == index;
            return matcher;
        }

        /// <summary>
        /// Finds the type handler whose ColumnIndex equals the clicked column index. The result is
        /// null when there is no context side, no source grid or no such handler; the two helpers
        /// below then return -1 and an empty name.
        /// </summary>
        private ITypeHandler ContextMenuSelectedTypeHandler => _contextMenuSide?.SourceGrid?.TypeHandlers.FirstOrDefault(x => x.ColumnIndex == _contextMenuColumnIndex);

        private int GetColumnSideActualIndex() => ContextMenuSelectedTypeHandler?.ColumnIndex ?? -1;

        private string GetColumnSideActualName() => ContextMenuSelectedTypeHandler?.ColumnName ?? string.Empty;

        public bool CanAddColumnToComparison { get; set; }

        /// <summary>
        /// Pairs the clicked column with the same index on the other side, using NotEqual and empty
        /// comparer data. Example: index 4 needs both grids to have at least 5 columns; otherwise
        /// an error asks for a custom mapping on the comparisons tab.
        /// </summary>
        private void AddColumnToComparison()
        {
            var columnSideActualIndex = GetColumnSideActualIndex();
            var selectedColumnName = GetColumnSideActualName();
            var contains = Actual.SourceGrid != null && Actual.SourceGrid.ColumnCount > columnSideActualIndex;
            if (!contains || !(Expected.SourceGrid != null && Expected.SourceGrid.ColumnCount > columnSideActualIndex))
            {
                DialogProvider.ShowError(Strings.InteractiveComparisonControlViewModel_AddColumnToComparison_Cannot_add_column_to_comparison, Strings.InteractiveComparisonControlViewModel_AddColumnToComparison_The_column_index_selected_is_not_available_on_both_sides_of_the_comparison__Please_use_the_comparisons_tab_below_to_enter_custom_mappings_between_different_indexes_on_each_side_of_the_comparison_);
                return;
            }
            var comparison = new ComparisonColumnMapping(columnSideActualIndex, columnSideActualIndex, ValueComparisonType.NotEqual, string.Empty, selectedColumnName, selectedColumnName);
            ComparisonColumnMappings.Add(comparison);
            Manifest.ComparisonColumnMappings.Add(comparison);
            ReloadRequired();
        }

        public bool CanEditColumnComparison { get; set; }

        /// <summary>
        /// Selects the first comparison mapping on the clicked side's index and hands it to the
        /// base's edit command. When no mapping matches, the method does nothing.
        /// </summary>
        private void EditColumnComparison()
        {
            var matcher = GetColumnSideMatcher();
            var comparison = ComparisonColumnMappings.FirstOrDefault(x => matcher(x));
            if (comparison == null)
                return;
            SelectedComparisonColumnMapping = comparison;
            EditComparisonColumnCommand.Execute(null);
        }

        public bool CanRemoveColumnFromComparison { get; set; }

        /// <summary>
        /// Works like RemoveColumnFromKeys, but on the comparison mappings.
        /// </summary>
        private void RemoveColumnFromComparison()
        {
            var matcher = GetColumnSideMatcher();
            ComparisonColumnMappings.Remove(ComparisonColumnMappings.FirstOrDefault(x => matcher(x)));
            Manifest.ComparisonColumnMappings.Remove(Manifest.ComparisonColumnMappings.FirstOrDefault(x => matcher(x)));
            ReloadRequired();
        }
        #endregion

        /// <summary>
        /// The single path every edit uses to react to a change. With auto reload on, it reruns at
        /// once as an automatic refresh, which reloads only dirty sides and skips nothing else.
        /// With it off, it only raises the ComparisonOutOfDate flag.
        /// </summary>
        private void ReloadRequired()
        {
            // Unlike the command path, this path calls RunComparison and so still runs
            // PreValidate. A missing connection or query shows an error dialog on every edit.
            if (AutoReloadComparison)
                RunComparison(true);
            else
                ComparisonOutOfDate = true;
        }

        /// <summary>
        /// Each setter in this class returns early when the value is unchanged. That avoids
        /// redundant change events and, for the properties that call ReloadRequired, a needless
        /// rerun.
        /// </summary>
        public bool ComparisonOutOfDate
        {
            get { return _comparisonOutOfDate; }
            set
            {
                if (_comparisonOutOfDate == value)
                    return;
                _comparisonOutOfDate = value;
                RaisePropertyChanged(nameof(ComparisonOutOfDate));
            }
        }

        /// <summary>
        /// Changing this setting reruns or marks the comparison stale, because the value goes into
        /// AugmentedGridPairFactory.Create.
        /// </summary>
        public bool IncludeEqualRows
        {
            get { return _includeEqualRows; }
            set
            {
                if (_includeEqualRows == value)
                    return;
                _includeEqualRows = value;
                RaisePropertyChanged(nameof(IncludeEqualRows));
                ReloadRequired();
            }
        }

        /// <summary>
        /// Only affects later calls to ReloadRequired. Switching it on does not rerun a comparison
        /// that is already out of date.
        /// </summary>
        public bool AutoReloadComparison
        {
            get { return _autoReloadComparison; }
            set
            {
                if (_autoReloadComparison == value)
                    return;
                _autoReloadComparison = value;
                RaisePropertyChanged(nameof(AutoReloadComparison));
            }
        }

        public int RowLimit
        {
            get { return _rowLimit; }
            set
            {
                if (_rowLimit == value)
                    return;
                _rowLimit = value;
                RaisePropertyChanged(nameof(RowLimit));
            }
        }

        /// <summary>
        /// A null value is replaced by a new default GridHighlightColors, so the colours passed to
        /// the grids are never null.
        /// </summary>
        public GridHighlightColors HighlightColors
        {
            get { return _highlightColors; }
            set
            {
                if (_highlightColors == value)
                    return;
                _highlightColors = value ?? new GridHighlightColors();
                RaisePropertyChanged(nameof(HighlightColors));
            }
        }

        /// <summary>
        /// Sets the backing fields of the ignore flags directly, not through the setters, so
        /// construction neither raises change events nor triggers a reload. Connections are copied
        /// first because SetComparisonSideValues looks connections up in AvailableConnections.
        /// </summary>
        private void SetInitialValues(DataComparisonInfo dataComparisonInfo)
        {
            if (dataComparisonInfo == null)
                return;
            dataComparisonInfo.AvailableConnections.Each(AvailableConnections.Add);
            SetComparisonSideValues(dataComparisonInfo.Expected, Expected);
            SetComparisonSideValues(dataComparisonInfo.Actual, Actual);
            _ignoreActualOnlyRows = dataComparisonInfo.IgnoreActualOnlyRows;
            _ignoreAggregatesOutOfTolerance = dataComparisonInfo.IgnoreAggregatesOutOfTolerance;
            _ignoreDifferentRows = dataComparisonInfo.IgnoreDifferentRows;
            _ignoreExpectedOnlyRows = dataComparisonInfo.IgnoreExpectedOnlyRows;
        }

        private void SetComparisonSideValues(DataComparisonSourceInfo source, ComparisonSide target)
        {
            if (source == null)
                return;
            // Matches on ConnectionAssetId. When no wrapper matches, Connection is null while
            // ConnectionId still keeps the source ID, and PreValidate will then report a missing
            // connection.
            target.Connection = AvailableConnections.FirstOrDefault(x => x.ConnectionAssetId == source.ConnectionId);
            target.ConnectionId = source.ConnectionId;
            // A null query is stored as an empty string.
            target.Query = source.Query ?? string.Empty;
            target.QueryId = source.QueryId;
        }

        /// <summary>
        /// Packs the current editor state into a new info object. The manifest, connections,
        /// queries, columns, execute actions and flags come from this editor; IDs, the shadow test,
        /// the connection factories and the timeouts come from the original info.
        /// </summary>
        public DataComparisonInfo CreateDataComparisonInfo()
        {
            var manifest = Manifest;
            var wrappers = AvailableConnections;
            // The column lists are LeftColumns and RightColumns as filled by the last run. A run
            // clears them at its start and refills them later through the dispatcher.
            var expected = new DataComparisonSourceInfo(LeftColumns, Expected.Query, Expected.Connection)
            {
                QueryId = _originalDataComparisonInfo?.Expected?.QueryId ?? Guid.Empty,
                Action = Expected.ExecuteAction
            };
            var actual = new DataComparisonSourceInfo(RightColumns, Actual.Query, Actual.Connection)
            {
                QueryId = _originalDataComparisonInfo?.Actual?.QueryId ?? Guid.Empty,
                Action = Actual.ExecuteAction
            };
            return new DataComparisonInfo(manifest, wrappers, expected, actual, _originalDataComparisonInfo?.CreateNewConnection, _originalDataComparisonInfo?.ConnectionFactories)
            {
                ActualGridLoaderId = _originalDataComparisonInfo?.ActualGridLoaderId ?? Guid.Empty,
                ExpectedGridLoaderId = _originalDataComparisonInfo?.ExpectedGridLoaderId ?? Guid.Empty,
                ComparisonAssertionId = _originalDataComparisonInfo?.ComparisonAssertionId ?? Guid.Empty,
                ComparisonManifestId = _originalDataComparisonInfo?.ComparisonManifestId ?? Guid.Empty,
                IgnoreActualOnlyRows = IgnoreActualOnlyRows,
                IgnoreAggregatesOutOfTolerance = IgnoreAggregatesOutOfTolerance,
                IgnoreDifferentRows = IgnoreDifferentRows,
                IgnoreExpectedOnlyRows = IgnoreExpectedOnlyRows,
                IsDiskBased = IsDiskBased,
                ShadowTest = _originalDataComparisonInfo?.ShadowTest,
                ExpectedTimeout = _originalDataComparisonInfo?.ExpectedTimeout ?? 30,
                ActualTimeout = _originalDataComparisonInfo?.ActualTimeout ?? 30
            };
        }

        /// <summary>
        /// Guarded entry point for the command and for ReloadRequired. A failed PreValidate shows
        /// an error and starts nothing.
        /// </summary>
        private void RunComparison(bool isAutomaticRefresh = false)
        {
            if (!PreValidate())
                return;
            RunComparisonCore(isAutomaticRefresh);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled.")]
        private void RunComparisonCore(bool isAutomaticRefresh)
        {
            ComparisonOutOfDate = false;
            IsBusy = true;
            LeftColumns.Clear();
            RightColumns.Clear();
            AggregationResults.Clear();
            // Stays false until CreateView, OnCommitRequired or AutoMapComparisonColumns sets it
            // again.
            CanAutoMapComparisonColumns = false;

            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {
                    // Blocks this background task until both side loads finish and the mapping
                    // indexes are remapped. The error check and the pair creation therefore see
                    // the new grids and the new indexes.
                    ReloadGridsIfRequired(isAutomaticRefresh);
                    if (Expected.SourceGrid != null && Actual.SourceGrid != null)
                    {
                        // When a mapping names a column missing from a grid, no pair is built.
                        // Only the column lists are refilled, which lets the user fix the
                        // mappings, and the old grids stay in place.
                        if (!CheckForComparisonErrors(Manifest, Expected, Actual))
                        {
                            var pair = AugmentedGridPairFactory.Create(Manifest, Expected.SourceGrid, Actual.SourceGrid,
                                HighlightColors, RowLimit, IncludeEqualRows, IgnoreExpectedOnlyRows, IgnoreActualOnlyRows,
                                IgnoreDifferentRows);
                            // Building the pair runs on the background task. Only the view update
                            // runs through the dispatcher.
                            BeginDispatch(() => CreateView(pair));
                        }
                        else
                        {
                            BeginDispatch(() =>
                            {
                                Expected.SourceGrid.TypeHandlers
                                    .Select((x, i) => new GridColumn(i, x.ColumnName, x.ColumnType.FullName))
                                    .Each(LeftColumns.Add);
                                Actual.SourceGrid.TypeHandlers
                                    .Select((x, i) => new GridColumn(i, x.ColumnName, x.ColumnType.FullName))
                                    .Each(RightColumns.Add);
                            });
                        }
                    }
                    else if (Expected.SourceGrid != null)
                        BeginDispatch(() => SetSingleGrid(Expected, Actual, LeftColumns));
                    else if (Actual.SourceGrid != null)
                        BeginDispatch(() => SetSingleGrid(Actual, Expected, RightColumns));
                    else
                    {
                        BeginDispatch(() =>
                        {
                            ResultsText = Strings.InteractiveComparisonControlViewModel_RunComparisonCore_Comparison_not_valid;
                            IsPassedComparisonVisible = false;
                            CreateView(null);
                        });
                    }
                }
                catch (Exception e)
                {
                    // The exception is shown through Dispatch. The finally block below still
                    // resets busy state and the mappings.
                    Dispatch(() => DialogProvider.ShowException(e, Strings.InteractiveComparisonControlViewModel_RunComparisonCore_comparing_grids, true, typeof(InteractiveComparisonControlViewModel).Assembly));
                }
                finally
                {
                    Dispatch(() =>
                    {
                        UpdateViewModelMappings();
                        IsBusy = false;
                    });
                }
            });
        }

        /// <summary>
        /// Returns true when at least one key, comparison or aggregate mapping names a column that
        /// the loaded grids no longer have. In that case it also queues one error dialog joining
        /// all the messages with new lines. It returns false when either side has no type handlers,
        /// because there is then nothing to check against.
        /// </summary>
        private bool CheckForComparisonErrors(ComparisonManifest manifest, ComparisonSide expected, ComparisonSide actual)
        {
            if (expected?.SourceGrid?.TypeHandlers == null || actual?.SourceGrid?.TypeHandlers == null)
                return false;
            var messages = new List<string>();
            ScanMappings(expected, actual, manifest.KeyColumnMappings, messages, Strings.InteractiveComparisonControlViewModel_CheckForComparisonErrors_key_mapping);
            ScanMappings(expected, actual, manifest.ComparisonColumnMappings, messages, Strings.InteractiveComparisonControlViewModel_CheckForComparisonErrors_comparison_mapping);
            ScanMappings(expected, actual, manifest.AggregateComparisonColumnMappings, messages, Strings.InteractiveComparisonControlViewModel_CheckForComparisonErrors_aggregate_mapping);
            if (messages.Any())
            {
                BeginDispatch(() => DialogProvider.ShowError(Strings.InteractiveComparisonControlViewModel_CheckForComparisonErrors_Comparison_no_longer_exists_, messages.Aggregate((x, y) => x + Environment.NewLine + y)));
                return true;
            }
            return false;
        }

        /// <summary>
        /// Checks each mapping by column name, ignoring case. An empty or whitespace name is never
        /// flagged, so unnamed mappings always count as valid. Example: a left name "Total" with no
        /// expected column named "total" in any case flags the mapping and adds a message showing
        /// both names and indexes. The IsInvalid flags are set later through the dispatcher, not
        /// here on the background thread.
        /// </summary>
        private void ScanMappings(ComparisonSide expected, ComparisonSide actual, IEnumerable<IPairedColumnEntry> mappings, ICollection<string> messages, string typeName)
        {
            var validMappings = new List<IPairedColumnEntry>();
            var invalidMappings = new List<IPairedColumnEntry>();
            foreach (var comparison in mappings)
            {
                var leftMatch = !string.IsNullOrWhiteSpace(comparison.LeftColumnName) && expected.SourceGrid.TypeHandlers.None(x => String.Equals(x.ColumnName, comparison.LeftColumnName, StringComparison.OrdinalIgnoreCase));
                var rightMatch = !string.IsNullOrWhiteSpace(comparison.RightColumnName) && actual.SourceGrid.TypeHandlers.None(x => String.Equals(x.ColumnName, comparison.RightColumnName, StringComparison.OrdinalIgnoreCase));
                if (leftMatch || rightMatch)
                {
                    // Placeholders 0 and 1 hold the left name and index, 2 and 3 the right name
                    // and index, and 4 the mapping kind; the kind appears twice in the sentence.
                    var message = string.Format(CultureInfo.CurrentCulture, @"The {4} between {0} at index {1} and {2} at index {3} no longer exists. Please edit or delete the {4}.", GetColumnReadableName(comparison.LeftColumnName), comparison.LeftColumnIndex, GetColumnReadableName(comparison.RightColumnName), comparison.RightColumnIndex, typeName);
                    invalidMappings.Add(comparison);
                    messages.Add(message);
                }
                else
                    validMappings.Add(comparison);
            }
            BeginDispatch(() =>
            {
                validMappings.Each(x => x.IsInvalid = false);
                invalidMappings.Each(x => x.IsInvalid = true);
            });
        }

        /// <summary>
        /// Replaces a missing or whitespace name with the localized unnamed-column label, so
        /// messages never show a blank name.
        /// </summary>
        private static string GetColumnReadableName(string columnName)
        {
            if (!string.IsNullOrWhiteSpace(columnName))
                return columnName;
            return Strings.InteractiveComparisonControlViewModel_GetColumnReadableName_Unnamed_Column;
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Ownership is transferred.")]
        private void SetSingleGrid(ComparisonSide targetSide, ComparisonSide emptySide, ICollection<GridColumn> targetColumnsCollection)
        {
            AugmentedGrid grid = null;
            try
            {
                grid = new AugmentedGrid(targetSide.SourceGrid, HighlightColors);
                SetGrid(targetSide, grid);
                grid = null;
            }
            catch
            {
                grid?.Dispose();
                throw;
            }
            SetGrid(emptySide, null);
            targetSide.SourceGrid.TypeHandlers
                .Select((x, i) => new GridColumn(i, x.ColumnName, x.ColumnType.FullName))
                .Each(targetColumnsCollection.Add);
            ResultsText = Strings.InteractiveComparisonControlViewModel_RunComparisonCore_Comparison_not_valid;
            IsPassedComparisonVisible = false;
        }

        /// <summary>
        /// Uses the "Ignored" wording only when the count is ignored and above zero. Example:
        /// ignore true with count 3 gives the ignored form, while ignore true with count 0 gives
        /// the plain form.
        /// </summary>
        private static string FormatResultLine(string header, long count, bool ignore)
        {
            if (ignore && count > 0)
                return string.Format(CultureInfo.CurrentCulture, Strings.InteractiveComparisonControlViewModel_FormatResultLine__0____1___Ignored_, header, count);
            return string.Format(CultureInfo.CurrentCulture, Strings.InteractiveComparisonControlViewModel_FormatResultLine__0____1_, header, count);
        }

        /// <summary>
        /// A manual run (isAutomaticRefresh false) reloads both sides. An automatic refresh reloads
        /// only sides marked IsDirty. The loads run in parallel, and this method waits for both.
        /// </summary>
        private void ReloadGridsIfRequired(bool isAutomaticRefresh)
        {
            var runningTasks = new List<System.Threading.Tasks.Task>();
            if (Expected.IsDirty || !isAutomaticRefresh)
                runningTasks.Add(System.Threading.Tasks.Task.Factory.StartNew(() => LoadComparisonSide(Expected, Strings.InteractiveComparisonControlViewModel_ReloadGridsIfRequired_expected)));
            if (Actual.IsDirty || !isAutomaticRefresh)
                runningTasks.Add(System.Threading.Tasks.Task.Factory.StartNew(() => LoadComparisonSide(Actual, Strings.InteractiveComparisonControlViewModel_ReloadGridsIfRequired_actual)));
            if (runningTasks.Any())
            {
                System.Threading.Tasks.Task.WaitAll(runningTasks.ToArray());
                // The Expected side's IndexChanges move the left index of every mapping kind, and
                // the Actual side's IndexChanges move the right index. The aggregate mappings use
                // the local Change helpers at the end of the class.
                ColumnIndexChange.RemapColumnEntries(Manifest.KeyColumnMappings, Expected.IndexChanges, x => x.LeftColumnIndex, KeyColumnMapping.ChangeLeftIndex);
                ColumnIndexChange.RemapColumnEntries(Manifest.ComparisonColumnMappings, Expected.IndexChanges, x => x.LeftColumnIndex, ComparisonColumnMapping.ChangeLeftIndex);
                ColumnIndexChange.RemapColumnEntries(Manifest.AggregateComparisonColumnMappings, Expected.IndexChanges, x => x.LeftColumnIndex, ChangeAggregateLeftIndex);
                ColumnIndexChange.RemapColumnEntries(Manifest.KeyColumnMappings, Actual.IndexChanges, x => x.RightColumnIndex, KeyColumnMapping.ChangeRightIndex);
                ColumnIndexChange.RemapColumnEntries(Manifest.ComparisonColumnMappings, Actual.IndexChanges, x => x.RightColumnIndex, ComparisonColumnMapping.ChangeRightIndex);
                ColumnIndexChange.RemapColumnEntries(Manifest.AggregateComparisonColumnMappings, Actual.IndexChanges, x => x.RightColumnIndex, ChangeAggregateRightIndex);
                // Clearing after the remap means each recorded change is applied only once. A
                // later run without a reload will not shift indexes again.
                Expected.IndexChanges.Clear();
                Actual.IndexChanges.Clear();
            }
        }

        /// <summary>
        /// Rebuilds the three view-model collections from the Manifest lists. This runs after every
        /// run, so anything added only to the view-model collections is dropped at that point.
        /// </summary>
        private void UpdateViewModelMappings()
        {
            KeyColumnMappings.Clear();
            ComparisonColumnMappings.Clear();
            AggregateComparisonColumnMappings.Clear();
            Manifest.KeyColumnMappings.Each(KeyColumnMappings.Add);
            Manifest.ComparisonColumnMappings.Each(ComparisonColumnMappings.Add);
            Manifest.AggregateComparisonColumnMappings.Each(AggregateComparisonColumnMappings.Add);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled.")]
        private void LoadComparisonSide(ComparisonSide comparisonSide, string sideName)
        {
            try
            {
                if (CanRunQuery(comparisonSide))
                {
                    var query = comparisonSide.Query;
                    // Parameters and environment variables are expanded only when the data
                    // provider's owning suite yields a parameter provider; otherwise the query
                    // text is run as written.
                    var parameterProvider = comparisonSide.Connection.DataProvider.EffectiveOwningSuite()?.CreateParameterProvider();
                    if (parameterProvider != null)
                    {
                        // Sample values are loaded into the provider only when the original shadow
                        // test has an enabled data target, and this happens before expansion so
                        // that they take part in it.
                        if (_originalDataComparisonInfo?.ShadowTest?.DataTarget?.IsEnabled == true)
                            _originalDataComparisonInfo.ShadowTest.DataTarget.ApplySampleValues(parameterProvider);
                        query = parameterProvider.ExpandParametersAndEnvironmentVariables(query);
                    }
                    comparisonSide.SourceGrid = comparisonSide.Connection.DataProvider.Execute(query, comparisonSide.ExecuteAction, 0, IsDiskBased);
                }
                else
                {
                    comparisonSide.SourceGrid = null;
                }
                // IsDirty is cleared through the dispatcher, so the reset reaches the UI-bound
                // side only after the load has finished.
                BeginDispatch(() => comparisonSide.IsDirty = false);
            }
            catch (Exception e)
            {
                Dispatch(() => DialogProvider.ShowException(e, @"loading data for " + sideName + " grid", true, typeof(InteractiveComparisonControlViewModel).Assembly));
            }
        }

        /// <summary>
        /// True when the side has a connection, and its provider either needs no query or has a
        /// non-blank one. This is the same rule that PreValidate enforces with dialogs.
        /// </summary>
        private static bool CanRunQuery(ComparisonSide side)
        {
            if (side.Connection == null)
                return false;
            return !(side.Connection.DataProvider.RequiresQuery && string.IsNullOrWhiteSpace(side.Query));
        }

        /// <summary>
        /// Marks one side dirty and runs an automatic refresh directly, skipping PreValidate. Only
        /// the dirty side reloads, unless the other side is dirty too. A side without a connection
        /// is simply loaded as null.
        /// </summary>
        public void ExecuteExpectedQuery()
        {
            Expected.IsDirty = true;
            RunComparisonCore(true);
        }

        public void ExecuteActualQuery()
        {
            Actual.IsDirty = true;
            RunComparisonCore(true);
        }

        public RelayCommand SetColumnAsKeyCommand { get; }

        public RelayCommand AddColumnToKeysCommand { get; }

        public RelayCommand RemoveColumnFromKeysCommand { get; }

        public RelayCommand AddColumnToComparisonCommand { get; }

        public RelayCommand EditColumnComparisonCommand { get; }

        public RelayCommand RemoveColumnFromComparisonCommand { get; }

        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = @"AutoMap", Justification = "Is correct.")]
        public RelayCommand AutoMapComparisonColumnsCommand { get; }

        public RelayCommand ShowKeysSubpageCommand { get; }

        public RelayCommand ShowComparisonsSubpageCommand { get; }

        public RelayCommand ShowAggregatesSubpageCommand { get; }

        public RelayCommand ShowConfigurationSubpageCommand { get; }

        public RelayCommand RunComparisonCommand { get; }

        public RelayCommand ShowSummaryResultsPageCommand { get; }

        public RelayCommand ShowAggregatesResultsPageCommand { get; }

        /// <summary>
        /// RunComparisonCommand's can-execute check reads IsBusy, so it has to be re-queried
        /// whenever busy state changes.
        /// </summary>
        protected override void OnBusyChanged()
        {
            base.OnBusyChanged();
            RunComparisonCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Adds NotEqual comparisons between columns whose names match, ignoring case, and whose
        /// types TypeCompatibilityMap accepts as comparable. Left columns whose index is already a
        /// key are skipped, as are columns whose type name Type.GetType cannot resolve, which
        /// returns null there because throwOnError is false. Example: expected "Amount" of
        /// System.Decimal at index 2 and actual "amount" of System.Decimal at index 5 give a
        /// mapping from 2 to 5.
        /// </summary>
        private void AutoMapComparisonColumns()
        {
            foreach (var leftColumn in LeftColumns)
            {
                if (KeyColumnMappings.Any(x => x.LeftColumnIndex == leftColumn.Index))
                    continue;
                var leftType = Type.GetType(leftColumn.TypeName, false);
                if (leftType == null)
                    continue;
                foreach (var rightColumn in RightColumns)
                {
                    if (!string.Equals(rightColumn.ColumnName, leftColumn.ColumnName, StringComparison.OrdinalIgnoreCase))
                        continue;
                    var rightType = Type.GetType(rightColumn.TypeName, false);
                    if (rightType == null || TypeCompatibilityMap.GetComparisonType(leftType, rightType) == null)
                        continue;
                    var comparison = new ComparisonColumnMapping(leftColumn.Index, rightColumn.Index, ValueComparisonType.NotEqual, string.Empty, leftColumn.ColumnName, rightColumn.ColumnName);
                    ComparisonColumnMappings.Add(comparison);
                    Manifest.ComparisonColumnMappings.Add(comparison);
                }
            }
            // The command stays available only when nothing was mapped.
            CanAutoMapComparisonColumns = ComparisonColumnMappings.Count == 0;
            ReloadRequired();
        }

        /// <summary>
        /// Adds a connection built by the original info's factory and selects it for the expected
        /// side. Without a factory, or when it returns null, nothing changes.
        /// </summary>
        public void AddExpectedConnection(IGridDataProvider dataProvider)
        {
            var connection = GetNewConnection(dataProvider);
            if (connection != null)
                Expected.Connection = connection;
        }

        public void AddActualConnection(IGridDataProvider dataProvider)
        {
            var connection = GetNewConnection(dataProvider);
            if (connection != null)
                Actual.Connection = connection;
        }

        /// <summary>
        /// The new connection is renamed to a name that no existing connection in
        /// AvailableConnections already uses, then added there, so that both sides can choose it.
        /// </summary>
        private ConnectionWrapper GetNewConnection(IGridDataProvider dataProvider)
        {
            var connection = _originalDataComparisonInfo?.CreateNewConnection?.Invoke(dataProvider);
            if (connection == null)
                return null;
            connection.Name = connection.GetUniqueName(AvailableConnections, x => x.Name);
            AvailableConnections.Add(connection);
            return connection;
        }

        public string ResultsText
        {
            get { return _resultsText; }
            set
            {
                if (_resultsText == value)
                    return;
                _resultsText = value;
                RaisePropertyChanged(nameof(ResultsText));
            }
        }

        public bool IsPassedComparison
        {
            get { return _isPassedComparison; }
            set
            {
                if (_isPassedComparison == value)
                    return;
                _isPassedComparison = value;
                RaisePropertyChanged(nameof(IsPassedComparison));
            }
        }

        public bool IsPassedComparisonVisible
        {
            get { return _isPassedComparisonVisible; }
            set
            {
                if (_isPassedComparisonVisible == value)
                    return;
                _isPassedComparisonVisible = value;
                RaisePropertyChanged(nameof(IsPassedComparisonVisible));
            }
        }

        /// <summary>
        /// Disposes the side's previous grid before storing the new one, so each side owns exactly
        /// one grid at a time. Passing null disposes and clears.
        /// </summary>
        private static void SetGrid(ComparisonSide side, IAugmentedGrid grid)
        {
            side.Grid?.Dispose();
            side.Grid = grid;
        }

        /// <summary>
        /// With a pair, it fills the aggregation results and both column lists from the source
        /// grids, then writes one result line for each count, in the order expected-only,
        /// actual-only, differing and aggregates. With null, it only disposes and clears both
        /// sides' grids. Either way, it raises change notices for the three mapping collections.
        /// </summary>
        private void CreateView(IAugmentedGridPair pair)
        {
            if (pair != null)
            {
                pair.AggregationPairResults
                    .Select(x => new AggregationResultWrapper(x))
                    .Each(AggregationResults.Add);
                Expected.SourceGrid.TypeHandlers
                    .Select((x, i) => new GridColumn(i, x.ColumnName, x.ColumnType.FullName))
                    .Each(LeftColumns.Add);
                Actual.SourceGrid.TypeHandlers
                    .Select((x, i) => new GridColumn(i, x.ColumnName, x.ColumnType.FullName))
                    .Each(RightColumns.Add);

                var expectedOnlyText = FormatResultLine(Strings.InteractiveComparisonControlViewModel_CreateView_Rows_in_expected_set_only, pair.ExpectedOnlyRows, IgnoreExpectedOnlyRows);
                var actualOnlyText = FormatResultLine(Strings.InteractiveComparisonControlViewModel_CreateView_Rows_in_actual_set_only, pair.ActualOnlyRows, IgnoreActualOnlyRows);
                var rowsDifferText = FormatResultLine(Strings.InteractiveComparisonControlViewModel_CreateView_Rows_that_differ, pair.DifferentRows, IgnoreDifferentRows);
                var aggregatesOutOfTolerance = FormatResultLine(Strings.InteractiveComparisonControlViewModel_CreateView_Aggregates_out_of_tolerance, pair.AggregatesOutOfTolerance, IgnoreAggregatesOutOfTolerance);

                ResultsText = $"{expectedOnlyText}\n{actualOnlyText}\n{rowsDifferText}\n{aggregatesOutOfTolerance}";
                // The pass flag sums only the counts that are not ignored. For example,
                // 2 ignored expected-only rows alone still give a passed result. The ignore flags
                // also change the wording of each line.
                IsPassedComparison = ((IgnoreExpectedOnlyRows ? 0 : pair.ExpectedOnlyRows) + (IgnoreActualOnlyRows ? 0 : pair.ActualOnlyRows) + (IgnoreDifferentRows ? 0 : pair.DifferentRows) + (IgnoreAggregatesOutOfTolerance ? 0 : pair.AggregatesOutOfTolerance)) == 0;
                IsPassedComparisonVisible = true;
                CanAutoMapComparisonColumns = ComparisonColumnMappings.Count == 0;
            }
            SetGrid(Expected, pair?.ExpectedGrid);
            SetGrid(Actual, pair?.ActualGrid);
            RaisePropertyChanged(@"KeyColumnMappings");
            RaisePropertyChanged(@"ComparisonColumnMappings");
            RaisePropertyChanged(@"AggregateComparisonColumnMappings");
        }

        public ComparisonSide Expected { get; }

        public ComparisonSide Actual { get; }

        /// <summary>
        /// The base signals that a mapping edit was committed. The comparison then reruns or is
        /// marked stale, and auto mapping stays available only while there are no comparison
        /// mappings.
        /// </summary>
        protected override void OnCommitRequired()
        {
            ReloadRequired();
            CanAutoMapComparisonColumns = ComparisonColumnMappings.Count == 0;
        }

        public InteractiveComparisonControlSubpage Subpage
        {
            get { return _subpage; }
            set
            {
                if (_subpage == value)
                    return;
                _subpage = value;
                RaisePropertyChanged(nameof(Subpage));
            }
        }

        public InteractiveComparisonControlResultsPage ResultsPage
        {
            get { return _resultsPage; }
            set
            {
                if (_resultsPage == value)
                    return;
                _resultsPage = value;
                RaisePropertyChanged(nameof(ResultsPage));
            }
        }

        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "AutoMap", Justification = "Is correct.")]
        public bool CanAutoMapComparisonColumns
        {
            get { return _canAutoMapComparisonColumns; }
            set
            {
                if (_canAutoMapComparisonColumns == value)
                    return;
                _canAutoMapComparisonColumns = value;
                // The auto-map command is re-queried whenever this flag flips.
                AutoMapComparisonColumnsCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged(nameof(CanAutoMapComparisonColumns));
            }
        }

        /// <summary>
        /// Each ignore flag changes both the wording and the pass calculation in CreateView, so
        /// changing one reruns the comparison or marks it stale.
        /// </summary>
        public bool IgnoreExpectedOnlyRows
        {
            get { return _ignoreExpectedOnlyRows; }
            set
            {
                if (_ignoreExpectedOnlyRows == value)
                    return;
                _ignoreExpectedOnlyRows = value;
                RaisePropertyChanged(nameof(IgnoreExpectedOnlyRows));
                ReloadRequired();
            }
        }

        public bool IgnoreActualOnlyRows
        {
            get { return _ignoreActualOnlyRows; }
            set
            {
                if (_ignoreActualOnlyRows == value)
                    return;
                _ignoreActualOnlyRows = value;
                RaisePropertyChanged(nameof(IgnoreActualOnlyRows));
                ReloadRequired();
            }
        }

        public bool IgnoreDifferentRows
        {
            get { return _ignoreDifferentRows; }
            set
            {
                if (_ignoreDifferentRows == value)
                    return;
                _ignoreDifferentRows = value;
                RaisePropertyChanged(nameof(IgnoreDifferentRows));
                ReloadRequired();
            }
        }

        public bool IgnoreAggregatesOutOfTolerance
        {
            get { return _ignoreAggregatesOutOfTolerance; }
            set
            {
                if (_ignoreAggregatesOutOfTolerance == value)
                    return;
                _ignoreAggregatesOutOfTolerance = value;
                RaisePropertyChanged(nameof(IgnoreAggregatesOutOfTolerance));
                ReloadRequired();
            }
        }

        /// <summary>
        /// Passed to the data provider's Execute on the next load. Changing it does not trigger a
        /// reload.
        /// </summary>
        public bool IsDiskBased
        {
            get { return _isDiskBased; }
            set
            {
                if (_isDiskBased == value)
                    return;
                _isDiskBased = value;
                RaisePropertyChanged(nameof(IsDiskBased));
            }
        }

        /// <summary>
        /// Checks the expected connection, then the expected query, then the actual connection,
        /// then the actual query. It reports only the first failure, in an error dialog, and
        /// returns false there.
        /// </summary>
        private bool PreValidate()
        {
            if (Expected.Connection == null)
            {
                DialogProvider.ShowError(Strings.InteractiveComparisonControlViewModel_PreValidate_No_expected_connection_selected, Strings.InteractiveComparisonControlViewModel_PreValidate_Please_select_a_connection_to_use_for_the_expected_data_);
                return false;
            }
            if (Expected.Connection.DataProvider.RequiresQuery && string.IsNullOrWhiteSpace(Expected.Query))
            {
                DialogProvider.ShowError(Strings.InteractiveComparisonControlViewModel_PreValidate_No_expected_query_entered, Strings.InteractiveComparisonControlViewModel_PreValidate_Please_enter_a_query_to_use_for_the_expected_data_);
                return false;
            }
            if (Actual.Connection == null)
            {
                DialogProvider.ShowError(Strings.InteractiveComparisonControlViewModel_PreValidate_No_actual_connection_selected, Strings.InteractiveComparisonControlViewModel_PreValidate_Please_select_a_connection_to_use_for_the_actual_data_);
                return false;
            }
            if (Actual.Connection.DataProvider.RequiresQuery && string.IsNullOrWhiteSpace(Actual.Query))
            {
                DialogProvider.ShowError(Strings.InteractiveComparisonControlViewModel_PreValidate_No_actual_query_entered, Strings.InteractiveComparisonControlViewModel_PreValidate_Please_enter_a_query_to_use_for_the_actual_data_);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Gathers every problem found into one warning: a missing connection or query on either
        /// side, and no mappings of any kind. The query check runs only when a connection exists.
        /// The method returns true in every case, so the warning is the only effect the checks
        /// have.
        /// </summary>
        public bool Validate()
        {
            var issues = new List<string>();
            if (Expected.Connection == null)
                issues.Add(Strings.InteractiveComparisonControlViewModel_Validate_No_expected_connection_selected___Please_select_a_connection_to_use_for_the_expected_data_);
            else if (Expected.Connection.DataProvider.RequiresQuery && string.IsNullOrWhiteSpace(Expected.Query))
                issues.Add(Strings.InteractiveComparisonControlViewModel_Validate_No_expected_query_entered___Please_enter_a_query_to_use_for_the_expected_data_);
            if (Actual.Connection == null)
                issues.Add(Strings.InteractiveComparisonControlViewModel_Validate_No_actual_connection_selected___Please_select_a_connection_to_use_for_the_actual_data_);
            else if (Actual.Connection.DataProvider.RequiresQuery && string.IsNullOrWhiteSpace(Actual.Query))
                issues.Add(Strings.InteractiveComparisonControlViewModel_Validate_No_actual_query_entered___Please_enter_a_query_to_use_for_the_actual_data_);
            // Counts all three Manifest lists. One key, one comparison or one aggregate is enough
            // to pass this check.
            if (Manifest.KeyColumnMappings.Count + Manifest.ComparisonColumnMappings.Count + Manifest.AggregateComparisonColumnMappings.Count == 0)
                issues.Add(Strings.InteractiveComparisonControlViewModel_Validate_No_comparisons_configured___Please_configure_at_least_one_key__comparison_or_aggregate_);
            if (issues.Any())
                DialogProvider.ShowWarning(Strings.InteractiveComparisonControlViewModel_Validate_Configuration_is_incomplete, string.Format(CultureInfo.CurrentCulture, Strings.InteractiveComparisonControlViewModel_Validate_, issues.Aggregate((x, y) => x + Environment.NewLine + y)));
            return true;
        }

        // DataComparison's aggregated mapping has no ChangeLeftIndex/ChangeRightIndex (unlike the key and
        // comparison mappings): these copy a mapping with one side moved to a new column.
        private static AggregatedComparisonColumnMapping ChangeAggregateLeftIndex(AggregatedComparisonColumnMapping existing, int newIndex, string newColumnName)
        {
            // Keeps the comparison type, comparer data, aggregation type and right side, and
            // replaces only the left index and name.
            return new AggregatedComparisonColumnMapping(newIndex, existing.RightColumnIndex, existing.ComparisonType, existing.ComparerData, existing.AggregationType, newColumnName, existing.RightColumnName);
        }

        private static AggregatedComparisonColumnMapping ChangeAggregateRightIndex(AggregatedComparisonColumnMapping existing, int newIndex, string newColumnName)
        {
            // The mirror of the method above: it replaces only the right index and name.
            return new AggregatedComparisonColumnMapping(existing.LeftColumnIndex, newIndex, existing.ComparisonType, existing.ComparerData, existing.AggregationType, existing.LeftColumnName, newColumnName);
        }
    }
}
