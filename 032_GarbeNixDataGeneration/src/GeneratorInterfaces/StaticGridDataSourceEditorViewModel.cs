/*
 * Runs a paged editor for a static grid data source. On ConfigureColumns the user lists Columns,
 * on AddColumn one column's name and type are edited through ColumnName and SelectedDataType, and
 * on EditData rows are entered into the Data table. TryCommit advances between these pages and
 * reports success only after non-empty rows have been written back with FillFromDataTable. Cancel
 * leaves only the AddColumn page. The view model owns the DataTable in Data and disposes it in
 * Dispose.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Globalization;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
using GarbeNix.DataGeneration.Properties;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    internal class StaticGridDataSourceEditorViewModel : AlsavioViewModelBase, IDisposable
    {
        #region Private members

        private readonly IDataGenerationSolution _solution;

        /// <summary>
        /// Working column definitions; TryCommit turns them into the columns of a new DataTable
        /// when ConfigureColumns commits.
        /// </summary>
        public ObservableCollection<StaticGridDataSourceEditorColumn> Columns { get; private set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Used in XAML.")]
        public GalaSoft.MvvmLight.Command.RelayCommand AddColumnCommand { get; private set; }

        public GalaSoft.MvvmLight.Command.RelayCommand EditColumnCommand { get; private set; }

        public GalaSoft.MvvmLight.Command.RelayCommand RemoveColumnCommand { get; private set; }

        private const string SelectedColumnPropertyName = "SelectedColumn";
        private StaticGridDataSourceEditorColumn _selectedColumn;

        public StaticGridDataSourceEditorColumn SelectedColumn
        {
            get
            {
                return _selectedColumn;
            }
            set
            {
                if (_selectedColumn == value)
                {
                    return;
                }

                _selectedColumn = value;
                RaisePropertyChanged(SelectedColumnPropertyName);
                EditColumnCommand.RaiseCanExecuteChanged();
                RemoveColumnCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Built once from StaticGridDataSource.SupportedTypes; EditColumn finds an entry by Type
        /// equality.
        /// </summary>
        public List<StaticGridDataSourceEditorType> AvailableDataTypes { get; private set; }

        private const string SelectedDataTypePropertyName = "SelectedDataType";
        private StaticGridDataSourceEditorType _selectedDataType;

        public StaticGridDataSourceEditorType SelectedDataType
        {
            get
            {
                return _selectedDataType;
            }
            set
            {
                if (_selectedDataType == value)
                {
                    return;
                }

                _selectedDataType = value;
                RaisePropertyChanged(SelectedDataTypePropertyName);
            }
        }

        public StaticGridDataSource DataSource { get; private set; }

        private const string ColumnNamePropertyName = "ColumnName";
        private string _columnName;

        public string ColumnName
        {
            get
            {
                return _columnName;
            }
            set
            {
                if (_columnName == value)
                {
                    return;
                }

                _columnName = value;
                RaisePropertyChanged(ColumnNamePropertyName);
            }
        }

        /// <summary>
        /// Null while adding a column; otherwise the existing column being edited, which
        /// ValidateColumnAddition updates in place and skips in its uniqueness check.
        /// </summary>
        private StaticGridDataSourceEditorColumn _editableColumn;

        private const string DataPropertyName = "Data";
        private DataTable _data;

        /// <summary>
        /// Replaced by a fresh, empty table each time ConfigureColumns commits, and disposed by
        /// Dispose.
        /// </summary>
        public DataTable Data
        {
            get
            {
                return _data;
            }
            set
            {
                if (_data == value)
                {
                    return;
                }

                _data = value;
                RaisePropertyChanged(DataPropertyName);
            }
        }

        private void AddColumn()
        {
            ValidationMessage = string.Empty;
            // A null column tells ValidateColumnAddition to append rather than update.
            _editableColumn = null;
            ColumnName = string.Empty;
            SelectedDataType = null;
            Page = StaticGridDataSourceEditorPage.AddColumn;
        }

        private void EditColumn()
        {
            ValidationMessage = string.Empty;
            _editableColumn = SelectedColumn;
            ColumnName = _editableColumn.Name;
            // If the column's type is not among AvailableDataTypes, this stays null and validation
            // will ask for a type.
            SelectedDataType = AvailableDataTypes.FirstOrDefault(x => x.DataType == _editableColumn.DataType);
            Page = StaticGridDataSourceEditorPage.AddColumn;
        }

        private void RemoveColumn()
        {
            // Clearing the selection afterwards disables edit and remove through the
            // SelectedColumn setter.
            Columns.Remove(SelectedColumn);
            SelectedColumn = null;
        }

        private const string PagePropertyName = "Page";
        private StaticGridDataSourceEditorPage _page;

        public StaticGridDataSourceEditorPage Page
        {
            get
            {
                return _page;
            }
            set
            {
                if (_page == value)
                {
                    return;
                }

                _page = value;
                RaisePropertyChanged(PagePropertyName);
            }
        }

        #endregion
        #region Constructor
        /// <summary>
        /// Throws ArgumentNullException for solution or dataSource, and makes the source's name
        /// unique. Columns are copied from outputs that have settings. A source with data is loaded
        /// into Data and opens on EditData. Otherwise, with no usable columns, implicitOutputs seed
        /// them, so implicitOutputs is read only in that case. _page is set through the field, so
        /// no notification fires during construction.
        /// </summary>
        public StaticGridDataSourceEditorViewModel(IDataGenerationSolution solution, StaticGridDataSource dataSource,
            IList<IDataGeneratorOutput> implicitOutputs)
        {
            if (solution == null)
            {
                throw new ArgumentNullException("solution");
            }

            if (dataSource == null)
            {
                throw new ArgumentNullException("dataSource");
            }

            _solution = solution;
            DataSource = dataSource;
            dataSource.EnsureUniqueName(solution);
            _page = StaticGridDataSourceEditorPage.ConfigureColumns;
            Columns = new ObservableCollection<StaticGridDataSourceEditorColumn>(
                dataSource.Outputs.Where(x => x.Settings != null)
                    .Select(x => new StaticGridDataSourceEditorColumn(x.Name, x.Settings.DataType)));
            if (dataSource.HasData)
            {
                _data = new DataTable { Locale = CultureInfo.InvariantCulture };
                _data.Load(dataSource.GetDataReader());
                _page = StaticGridDataSourceEditorPage.EditData;
            }
            else if (!Columns.Any())
            {
                implicitOutputs.Where(x => x.Settings != null)
                    .Each(x => Columns.Add(new StaticGridDataSourceEditorColumn(x.Name, x.Settings.DataType)));
            }
            AddColumnCommand = new RelayCommand(AddColumn);
            EditColumnCommand = new RelayCommand(EditColumn, () => SelectedColumn != null);
            RemoveColumnCommand = new RelayCommand(RemoveColumn, () => SelectedColumn != null);

            AvailableDataTypes =
                StaticGridDataSource.SupportedTypes.Select(
                    x => new StaticGridDataSourceEditorType(x)).ToList();
        }

        #endregion

        /// <summary>
        /// Only AddColumn can be backed out of, returning to ConfigureColumns with true; other
        /// pages return false unchanged.
        /// </summary>
        public bool Cancel()
        {
            if (Page != StaticGridDataSourceEditorPage.AddColumn)
            {
                return false;
            }

            Page = StaticGridDataSourceEditorPage.ConfigureColumns;
            return true;
        }

        public bool HasValidationError { get; private set; }

        private string _validationMessage;
        public string ValidationMessage
        {
            get
            {
                return _validationMessage;
            }
            set
            {
                if (value == _validationMessage)
                {
                    return;
                }

                _validationMessage = value;
                HasValidationError = !string.IsNullOrWhiteSpace(value);
                RaisePropertyChanged("ValidationMessage");
                RaisePropertyChanged("HasValidationError");
            }
        }

        /// <summary>
        /// onComplete receives true only from EditData after rows were written to the source. Every
        /// other outcome passes false, along with either a page change or a ValidationMessage.
        /// </summary>
        public void TryCommit(Action<bool> onComplete)
        {
            ValidationMessage = string.Empty;
            if (Page == StaticGridDataSourceEditorPage.AddColumn)
            {
                // A failed check sets ValidationMessage, which HasValidationError reflects at
                // once, keeping the user on AddColumn.
                ValidateColumnAddition();
                if (!HasValidationError)
                {
                    Page = StaticGridDataSourceEditorPage.ConfigureColumns;
                }

                onComplete(false);
                return;
            }
            if (Page == StaticGridDataSourceEditorPage.ConfigureColumns)
            {
                if (!Columns.Any())
                {
                    ValidationMessage = Strings.StaticGridDataSourceEditorViewModel_TryCommit_You_must_configure_at_least_one_column_for_the_source_;
                    onComplete(false);
                    return;
                }

                // The name must differ, ignoring case, from every other data source in the
                // solution.
                if (_solution.DataSources.Where(x => x != DataSource).Any(x => string.Equals(x.Name, DataSource.Name, StringComparison.OrdinalIgnoreCase)))
                {
                    ValidationMessage = Properties.Strings.AdoNetDataGenerationEditorViewModel_ValidateAdoNetOptions_Please_provide_a_unique_name_;
                    onComplete(false);
                    return;
                }

                // The table is rebuilt from the current columns, so rows already in Data are not
                // carried over. The local is nulled once Data owns the table, so the catch
                // disposes only a table that failed partway, such as when a column add throws, and
                // then rethrows.
                DataTable dataTable = null;
                try
                {
                    dataTable = new DataTable { Locale = CultureInfo.InvariantCulture };
                    foreach (var column in Columns)
                    {
                        dataTable.Columns.Add(column.Name, column.DataType);
                    }

                    Data = dataTable;
                    dataTable = null;
                }
                catch
                {
                    if (dataTable != null)
                    {
                        dataTable.Dispose();
                    }

                    throw;
                }

                Page = StaticGridDataSourceEditorPage.EditData;
                onComplete(false);
                return;
            }
            // Without a table there is nothing to save, so the user goes back to define columns.
            if (Data == null)
            {
                Page = StaticGridDataSourceEditorPage.ConfigureColumns;
                onComplete(false);
                return;
            }
            // An empty grid is rejected rather than writing zero rows.
            if (Data.Rows.Count == 0)
            {
                ValidationMessage = Strings.StaticGridDataSourceEditorViewModel_TryCommit_No_data_entered;
                onComplete(false);
                return;
            }
            DataSource.FillFromDataTable(Data);
            // ValidationMessage was cleared at the top and is not set on this path, so this
            // reports success.
            onComplete(string.IsNullOrWhiteSpace(ValidationMessage));
        }

        /// <summary>
        /// Checks in order for a non-blank name, a selected type, and a name that is unique,
        /// ignoring case, among the other columns, and stops at the first failure. Excluding
        /// _editableColumn lets an edit keep or recase its own name, e.g. "id" to "Id". On success
        /// it appends a new column or updates the edited one, then clears _editableColumn.
        /// </summary>
        private void ValidateColumnAddition()
        {
            if (string.IsNullOrWhiteSpace(ColumnName))
            {
                ValidationMessage = Strings.StaticGridDataSourceEditorViewModel_ValidateColumnAddition_Column_name_must_be_specified;
                return;
            }

            if (SelectedDataType == null)
            {
                ValidationMessage = Strings.StaticGridDataSourceEditorViewModel_ValidateColumnAddition_A_data_type_must_be_selected;
                return;
            }

            if (Columns.Any(x => string.Equals(x.Name, ColumnName, StringComparison.OrdinalIgnoreCase) && x != _editableColumn))
            {
                ValidationMessage = Strings.StaticGridDataSourceEditorViewModel_ValidateColumnAddition_Column_names_must_be_unique;
                return;
            }

            ValidationMessage = string.Empty;
            if (_editableColumn == null)
            {
                Columns.Add(new StaticGridDataSourceEditorColumn(ColumnName, SelectedDataType.DataType));
                return;
            }

            _editableColumn.DataType = SelectedDataType.DataType;
            _editableColumn.Name = ColumnName;
            _editableColumn = null;
        }

        #region IDisposable

        /// <summary>
        /// Set by the first Dispose call so later calls do nothing.
        /// </summary>
        private bool _disposed;

        /// <summary>
        /// Passing false means the finalizer touches no managed objects and only marks the instance
        /// disposed.
        /// </summary>
        ~StaticGridDataSourceEditorViewModel()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// With disposing true, disposes the table in Data and nulls the field.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_disposed)
            {
                return;
            }

            if (disposing)
            {
                if (_data != null)
                {
                    _data.Dispose();
                    _data = null;
                }
            }

            _disposed = true;
        }

        #endregion
    }
}
