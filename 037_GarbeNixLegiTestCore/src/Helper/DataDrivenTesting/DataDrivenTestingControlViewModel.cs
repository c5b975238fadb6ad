/*
 * Backs a control for editing and running a data-driven test's source query and connection.
 * SetSource copies the target's action, query and matching connection into a ComparisonSide held
 * in Data, then subscribes to Data's changes. Each change is written back to the target through
 * ApplyValuesToSource. RunQuery checks the configuration and executes the query on a background
 * task, with suite parameters expanded. Back on the dispatcher, it wraps the result in a
 * highlighted grid and writes the columns to the target. IsBusy is true from the start of a run
 * until the task ends.
 */
using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Core.Wizards.InteractiveComparison;
using ComparisonSide = GarbeNix.LegiTest.Core.Wizards.InteractiveComparison.ComparisonSide;
using GarbeNix.RowStoreGrid.UI;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GridColumn = GarbeNix.Common.Sql.RowStoreGrid.GridColumn;

namespace GarbeNix.LegiTest.Core.Helper.DataDrivenTesting
{
    public class DataDrivenTestingControlViewModel : MessengerViewModel
    {
        #region Fields

        private DataDrivenTestSource _source;
        private IDataDrivenDataTarget _target;
        private bool _isBusy;
        private ComparisonSide _data;
        private GridHighlightColors _highlightColors = new GridHighlightColors();

        #endregion

        #region Constructors

        public DataDrivenTestingControlViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider)
            : base(Guid.NewGuid(), dispatcher, dialogProvider)
        {
            ExecuteCommand = new RelayCommand(RunQuery);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Pass complete as true only after a query has run. Column data is then copied from the
        /// source grid and Data is marked clean. Otherwise only the action, query and provider id
        /// are written.
        /// </summary>
        private void ApplyValuesToSource(bool complete)
        {
            if (Data == null || Target == null)
                return;

            // Write the values back to source
            Target.Action = Data.ExecuteAction;
            Target.Query = Data.Query;
            // With no connection, e.g. a saved provider id that matched none, the id stays as saved.
            if (Data.Connection != null)
                Target.GridDataProviderId = Data.Connection.DataProvider.UniqueId;

            if (complete)
            {
                Target.SetColumnData(Data.SourceGrid);
                Data.IsDirty = false;
            }
        }

        /// <summary>
        /// Builds a throwaway suite, group and test so that ComparisonSide has an owning test. When
        /// the target has an owning suite, that suite's parameters are merged in. The Test itself
        /// is returned.
        /// </summary>
        private static ITest GetShadowTest(IDataDrivenDataTarget dataTarget)
        {
            var testSuite = new TestSuite {Name = "Suite"};
            var testGroup = new TestGroup {Name = "Group"};
            var test = new Test {Name = "Test"};
            test.ExecutionTracks.Add(new TestExecutionTrack());
            testGroup.Tests.Add(test);
            testSuite.TestGroups.Add(testGroup);

            ITestSuiteParameterSet parameterSet = dataTarget.OwningTest?.OwningGroup?.OwningSuite?.Parameters;
            if (parameterSet != null)
                testSuite.Parameters.MergeFrom(parameterSet, true);

            return test;
        }

        /// <summary>
        /// Runs on the dispatcher. The previous grid is disposed and replaced. The local variable
        /// is set to null once Data owns the new grid, so the catch disposes the grid only if the
        /// failure came before that handoff.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Ownership is transferred.")]
        private void SetGrid()
        {
            AugmentedGrid grid = null;

            try
            {
                grid = new AugmentedGrid(Data.SourceGrid, HighlightColors);

                Data.Grid?.Dispose();
                Data.Grid = grid;

                grid = null;

                ApplyValuesToSource(true);
            }
            catch
            {
                grid?.Dispose();
                throw;
            }
        }

        /// <summary>
        /// Runs on the background task. Parameters and environment variables are expanded only when
        /// the target yields an effective suite; otherwise the raw query runs. RunQuery has already
        /// ensured through CanRunQuery that Data.Connection is not null.
        /// </summary>
        private void LoadGrid()
        {
            var query = Data.Query;
            var testSuite = _target.EffectiveOwningSuite();
            if (testSuite != null)
                query = testSuite.CreateParameterProvider().ExpandParametersAndEnvironmentVariables(query);

            // The timeout is passed as zero and the grid is held in memory.
            Data.SourceGrid = Data.Connection.DataProvider.Execute(query, Data.ExecuteAction, 0, false);
        }

        #endregion

        #region Public Properties

        public IDataDrivenDataTarget Target
        {
            get { return _target; }
            set
            {
                if (_target == value)
                    return;

                _target = value;

                RaisePropertyChanged(nameof(Target));
            }
        }

        public ObservableCollection<ConnectionWrapper> AvailableConnections { get; } =
            new ObservableCollection<ConnectionWrapper>();

        public RelayCommand ExecuteCommand { get; }

        /// <summary>
        /// A null source clears the source, the target and Data, and detaches the change handler
        /// first.
        /// </summary>
        public void SetSource(DataDrivenTestSource source)
        {
            if (source == null)
            {
                _source = null;
                Target = null;

                if (Data != null)
                    Data.PropertyChanged -= DataOnPropertyChanged;

                Data = null;

                return;
            }

            _source = source;
            Target = _source.Target;

            var testGroup = GetShadowTest(Target);

            Data = new ComparisonSide(testGroup, Guid.Empty);

            // The connection list is rebuilt from the source, and then the saved provider id
            // selects the matching entry, or null if none matches.
            AvailableConnections.Clear();
            _source.AvailableConnections.Each(AvailableConnections.Add);

            Data.ExecuteAction = Target.Action;

            Data.Connection = AvailableConnections.FirstOrDefault(x => x.ConnectionAssetId == Target.GridDataProviderId);

            // The action is configured with the connection's asset id only when both an action and
            // a connection exist.
            if (Data.ExecuteAction != null && Data.Connection != null)
            {
                Data.Connection.DataProvider.ApplyExecuteGridActionProperties(Data.ExecuteAction,
                    Data.Connection.ConnectionAssetId, Guid.Empty, 30, false, "TargetResource");
            }

            Data.Query = Target.Query ?? string.Empty;

            // Data is reset to clean after all the assignments above, and the handler is attached
            // last. Because of this order, the initial load does not write back to the target.
            Data.IsDirty = false;

            Data.PropertyChanged += DataOnPropertyChanged;
        }

        /// <summary>
        /// Any property change writes the action, query and id back to the target. A change to the
        /// dirty flag sets RequiresUpdate when Data is dirty or when an enabled target has no
        /// columns. A change of connection clears the target's column data.
        /// </summary>
        private void DataOnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs propertyChangedEventArgs)
        {
            if (propertyChangedEventArgs.PropertyName == nameof(ComparisonSide.IsDirty))
            {
                Target.RequiresUpdate = Data.IsDirty || (Target.IsEnabled && !Target.Columns.Any());
            }
            else if (propertyChangedEventArgs.PropertyName == nameof(ComparisonSide.Connection))
            {
                Target.SetColumnData(null);
            }

            ApplyValuesToSource(complete: false);
        }

        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                if (_isBusy == value)
                    return;

                _isBusy = value;

                RaisePropertyChanged(nameof(IsBusy));
            }
        }

        public GridHighlightColors HighlightColors
        {
            get { return _highlightColors; }
            set
            {
                if (_highlightColors == value)
                    return;

                // A null value is replaced by default colors, so the getter never returns null.
                _highlightColors = value ?? new GridHighlightColors();

                RaisePropertyChanged(nameof(HighlightColors));
            }
        }

        /// <summary>
        /// If the configuration is incomplete, an error is shown and nothing starts. LoadGrid runs
        /// off the UI thread, while SetGrid, error display and the IsBusy reset go through the
        /// dispatcher. A failure in LoadGrid skips SetGrid.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is marshalled.")]
        public void RunQuery()
        {
            if (Data == null)
                return;

            if (!CanRunQuery)
            {
                DialogProvider.ShowError(Strings.DataDrivenTestingControlViewModel_ApplyValues_Configuration_incomplete, Strings.DataDrivenTestingControlViewModel_ApplyValues_Please_complete_the_configuration_of_the_data_source_in_order_to_set_up_data_driven_testing_);
                return;
            }

            IsBusy = true;
            Task.Factory.StartNew(() =>
            {
                try
                {
                    LoadGrid();
                    BeginDispatch(SetGrid);
                }
                catch (Exception e)
                {
                    Dispatch(() => DialogProvider.ShowException(e, "loading grid", false, GetType().Assembly));
                }
                finally
                {
                    Dispatch(() => { IsBusy = false; });
                }
            });
        }

        /// <summary>
        /// Returns false when there is no connection, or when the provider requires a query and the
        /// query is blank or whitespace.
        /// </summary>
        private bool CanRunQuery
        {
            get
            {
                if (Data.Connection == null)
                    return false;

                if (Data.Connection.DataProvider.RequiresQuery && string.IsNullOrWhiteSpace(Data.Query))
                    return false;

                return true;
            }
        }

        /// <summary>
        /// A null provider throws, and the call is ignored while Data is null. The new connection
        /// becomes the selected one, and the change handler then clears the target's column data.
        /// </summary>
        public void AddConnection(IGridDataProvider dataProvider)
        {
            if (dataProvider == null)
                throw new ArgumentNullException(nameof(dataProvider));

            if (Data == null)
                return;

            var connection = new ConnectionWrapper(dataProvider);

            AvailableConnections.Add(connection);
            Data.Connection = connection;
        }

        public ComparisonSide Data
        {
            get { return _data; }
            set
            {
                if (_data == value)
                    return;

                _data = value;

                RaisePropertyChanged(nameof(Data));
            }
        }

        #endregion
    }
}
