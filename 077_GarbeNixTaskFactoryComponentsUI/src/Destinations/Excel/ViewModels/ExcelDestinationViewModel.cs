/*
 * Edits the settings of a data flow component that writes rows to an Excel workbook: the
 * constructor loads the component's custom properties and its "EXCELCONNECTION" connection into
 * fields, builds the editable column list from the first input, and prepares the list of Excel
 * column choices. Changing the connection, worksheet or header-row flag rebuilds those choices,
 * labelling them with header names read from the workbook through an ExcelMetadataReader opened on
 * the connection's file. Save validates every field, writes the column settings and properties
 * back to the metadata, and raises RequestClose to end the dialog. The connection choice is
 * written to the metadata as soon as it is picked, not in Save.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.Destinations.Excel;
using GarbeNix.TaskFactory.Components.Sources.Excel;
using GarbeNix.TaskFactory.ConnectionManagers;
namespace GarbeNix.TaskFactory.Components.UI.Destinations.Excel.ViewModels {
    /// <summary>
    /// The view is driven through commands and property-change notifications, and the metadata
    /// object passed in is changed in place.
    /// </summary>
    public class ExcelDestinationViewModel : TfViewModelBase {
        #region Members

        /// <summary>
        /// Read in LoadProperties and the constructor, written by Save, SaveInputColumns and the
        /// SelectedConnectionManager setter.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;

        private readonly ITfDialogService _dialogService;
        //Storage Lists 
        private List<ListItem> _uiSteps;
        private RelayCommand _closeCommand;

        /// <summary>
        /// Only one of this flag and _isColumnsVisible is set true by StepChanged; the constructor
        /// starts with the General step shown.
        /// </summary>
        private bool _isGeneralVisible;

        private bool _isColumnsVisible;


        private List<ListItem> _errorHandlingTypes;
        private DTSRowDisposition _errorHandlingType;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private List<string> _worksheets;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Set while the new-connection flow runs, so a selection change raised during that flow is
        /// ignored by the setter.
        /// </summary>
        private bool _isCreatingConnection;
        /// <summary>
        /// Starts true so the first GetMetadataReader call opens the file; it is cleared after
        /// every attempt, even a failed one, and set again when the connection changes.
        /// </summary>
        private bool _needsMetadataRefreshed = true;
        private string _worksheetName;
        private bool _firstRowContainsColumnName;
        private int _rowStart;
        private int _columnStart;

        public ObservableCollection<ExcelInputColumn> Columns { get; set; }
        private ExcelInputColumn _selectedColumn;

        public event EventHandler RequestClose;

        /// <summary>
        /// Returned by GetMetadataReader only while it is non-null and no refresh is flagged; the
        /// connection setter clears it.
        /// </summary>
        private ExcelMetadataReader _metaDataReader;


        private ExistingDataOption _existingDataOption;
        private bool _createTableAutoFilters;
        private string _tableName;
        private bool _createTable;
        /// <summary>
        /// Items shown as mapping targets; each Value is the column name from ExcelMetadataReader,
        /// and only the Text may carry a header label.
        /// </summary>
        private List<ListItem> _excelColumns;
        private int _selectedColumnIndex;

        #endregion

        #region Constructor/Initialzer

        /// <summary>
        /// Order matters: the connection list must exist before LoadProperties looks the saved
        /// connection up by ID, and Columns must be filled after LoadProperties because
        /// BuildExcelColumns sizes its list from Columns and reads FirstRowContainsColumnName.
        /// Fields rather than properties are set here so the setters' rebuilds do not run.
        /// </summary>
        public ExcelDestinationViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider, ITfDialogService dialogService, IEnumerable<ConnectionManagerWrapper> connections) {
            _metaData = metaData;
            ServiceProvider = serviceProvider;
            _dialogService = dialogService;

            SaveCommand = new RelayCommand(Save);
            StepChangedCommand = new RelayCommand<ListItem>(StepChanged);
            RefreshCommand = new RelayCommand(RefreshMetadata);
            RowsOrColumnsChangedCommand = new RelayCommand(RefreshExcelColumnNames);
            ColumnSelectionChangedCommand = new RelayCommand<ExcelInputColumn>(ColumnSelectionChanged);
            WorksheetNameDropDownOpened = new RelayCommand(LoadWorksheetNames);
            _internalConnections = BuildConnectionManagersCollection(connections, "ExcelConnectionTF");
            LoadProperties();
            // The component is expected to have exactly one input; its columns become the rows
            // edited on the Columns step.
            Columns =
                new ObservableCollection<ExcelInputColumn>(
                    VirtualInputToExcelInputColumnListConverter.ConvertToList(metaData.InputCollection[0]));
            if (Columns.Any()) {
                _selectedColumn = Columns[0];
                _selectedColumnIndex = 0;
            }
            _excelColumns = BuildExcelColumns();

            _isGeneralVisible = true;
        }

        /// <summary>
        /// Out-of-range indexes are ignored, so with one column SetSelectedColumn(1) changes
        /// nothing; both the item and its index are updated together.
        /// </summary>
        private void SetSelectedColumn(int index) {
            if (!Columns.Any()) return;
            if (index >= Columns.Count) return;
            SelectedColumn = Columns[index];
            SelectedColumnIndex = index;
        }

        /// <summary>
        /// Produces 2n−1 names for n input columns, from index 1 up to 2n−1; for example 3 columns
        /// give maxIndex 6 and indexes 1 to 5, and no columns give an empty array.
        /// </summary>
        private string[] GetDefaultColumnNames() {
            var maxIndex = Columns.Count* 2;
            var i = 1;
            var columns = new List<string>();
            while (i < maxIndex) {
                columns.Add(ExcelMetadataReader.GetExcelColumnName(i));
                i ++;
            }
            return columns.ToArray();
        }

        /// <summary>
        /// Starts from the default names, each used as both text and value; when the header flag is
        /// set it reads header names and relabels the matching item as "Name (column)", leaving the
        /// value unchanged.
        /// </summary>
        private List<ListItem> BuildExcelColumns() {
            
            var defaultColumnNames = GetDefaultColumnNames();
            List<ExcelHeader> headers = null;
            var defaultItems = defaultColumnNames.Select(letter => new ListItem(letter.ToString(), letter)).ToList();

            if (!FirstRowContainsColumnName) return defaultItems;

            // Any failure while reading headers is swallowed so the dialog still shows the plain
            // names.
            try {
                headers = GetHeaders()?.ToList();
            }
            catch {
            }
            if (headers == null) return defaultItems;
            // A header whose column name is not in the default list, such as one past index 2n−1,
            // is simply skipped.
            foreach (var header in headers) {
                var indexName = ExcelMetadataReader.GetExcelColumnName(header.Index).ToString();
                var item = defaultItems.FirstOrDefault(x => x.Value.ToString() == indexName);
                if (item != null) {
                    item.Text = $"{header.Name} ({indexName})";
                }
            }
            return defaultItems;

        }

        public List<ListItem> ExcelColumns {
            get { return _excelColumns; }
            set {
                _excelColumns = value;
                RaisePropertyChanged(() => ExcelColumns);
            }
        }

        /// <summary>
        /// Does the same work as RefreshExcelColumnNames, but is reached through RefreshCommand;
        /// without a connection or a worksheet name the current list is kept.
        /// </summary>
        private void RefreshMetadata() {
            if (_selectedConnectionManager?.Connection == null || string.IsNullOrEmpty(WorksheetName)) return;
            ExcelColumns = BuildExcelColumns();
            SetSelectedColumn(0);
        }

        /// <summary>
        /// Returns null when no worksheet is set or no reader can be opened; the header search uses
        /// the current ColumnStart and RowStart.
        /// </summary>
        private IEnumerable<ExcelHeader> GetHeaders() {
            return WorksheetName == null ? null : GetMetadataReader()?.GetHeaders(WorksheetName, GetExcelRangeSettings(), FirstRowContainsColumnName);
        }

        /// <summary>
        /// The connection's AcquireConnection result is converted to a string and used as the
        /// workbook path; a missing file returns null silently, while an exception is shown to the
        /// user and also returns null.
        /// </summary>
        private ExcelMetadataReader GetMetadataReader() {
            var filePath = string.Empty;
            if (_metaDataReader != null & (!_needsMetadataRefreshed)) return _metaDataReader;
            if (_selectedConnectionManager?.Connection == null) return null;
            try {
                filePath = Convert.ToString(_selectedConnectionManager.Connection.AcquireConnection(null));
                return (!File.Exists(filePath)) ? null : new ExcelMetadataReader(filePath);
            }
            catch (Exception e) {
                _dialogService.ShowMessage($"Could not open the excel file '{filePath}'. Error was '{e.Message}", "Could not open file.");
                return null;
            }
            finally {
                _needsMetadataRefreshed = false;
            }
        }

        /// <summary>
        /// Runs when the worksheet drop-down opens; if the workbook has no sheets the earlier list,
        /// possibly just the saved name, stays in place.
        /// </summary>
        private void LoadWorksheetNames() {
            var metaDataReader = GetMetadataReader();
            if (metaDataReader == null) return;
            try {
                if (!metaDataReader.Sheets.Any()) return;
                _worksheets = metaDataReader.Sheets;
                // Worksheets has no setter, so the change must be raised here for the drop-down to
                // refresh.
                RaisePropertyChanged(() => Worksheets);
            }
            catch (Exception e) {
                _dialogService.ShowMessage($"Could not load the worksheets. Error was '{e.Message}", "Could not load worksheets.");
            }
        }

        /// <summary>
        /// Each property falls back to a default when absent: start row and column 1, header row
        /// true, empty worksheet and table names, existing-data option 0, and both table flags
        /// true.
        /// </summary>
        private void LoadProperties() {
            _columnStart = _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Column Start", 1);
            _rowStart = _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Row Start", 1);
            _firstRowContainsColumnName =
                _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("First Row Contains Column Name",
                    true);
            _worksheetName = _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Worksheet Name", string.Empty);
            _existingDataOption = (ExistingDataOption)_metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Existing Data Option", 0);
            _createTable = _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Create Table", true);
            _tableName = _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Table Name", string.Empty);
            _createTableAutoFilters = _metaData.CustomPropertyCollection.GetCustomPropertyValueInCollection("Create Table Auto Filters", true);

         
            // Seeds the worksheet list with the saved name so the drop-down can show it before the
            // workbook is read.
            if (!string.IsNullOrEmpty(WorksheetName)) {
                _worksheets = new List<string> {WorksheetName};
                RaisePropertyChanged(() => WorksheetName);
            }
            var connection = _metaData.RuntimeConnectionCollection["EXCELCONNECTION"];
            var connectionId = connection == null ? string.Empty : connection.ConnectionManagerID;
            // If no listed connection has the saved ID, the selection stays null and Validate will
            // later ask for one.
            if (!string.IsNullOrEmpty(connectionId)) {
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionId);
            }
            // Error handling is taken from the first output, and Save writes it back to the same
            // output.
            _errorHandlingType = _metaData.OutputCollection[0].ErrorRowDisposition;
        }

        public bool CreateTableAutoFilters {
            get { return _createTableAutoFilters; }
            set {
                _createTableAutoFilters = value;
                RaisePropertyChanged(() => CreateTableAutoFilters);
            }
        }

        public string TableName {
            get { return _tableName; }
            set {
                _tableName = value;
                RaisePropertyChanged(() => TableName);
            }
        }

        public bool CreateTable {
            get { return _createTable; }
            set {
                _createTable = value;
                RaisePropertyChanged(() => CreateTable);
            }
        }

        public ExistingDataOption ExistingDataOption {
            get { return _existingDataOption; }
            set {
                _existingDataOption = value;
                RaisePropertyChanged(() => ExistingDataOption);
            }
        }

        /// <summary>
        /// Equal or empty values are ignored, so the worksheet cannot be cleared from the view; a
        /// real change rebuilds the column choices before it is announced.
        /// </summary>
        public string WorksheetName {
            get { return _worksheetName; }
            set {
                if (_worksheetName == value) return;
                if (string.IsNullOrEmpty(value)) return;
                _worksheetName = value;
                RefreshExcelColumnNames();
                RaisePropertyChanged(() => WorksheetName);
            }
        }

        /// <summary>
        /// Rebuilds the Excel column choices and moves the selection back to the first input
        /// column; both a connection and a worksheet name are required.
        /// </summary>
        private void RefreshExcelColumnNames() {
            if (_selectedConnectionManager?.Connection == null || string.IsNullOrEmpty(WorksheetName)) return;
            ExcelColumns = BuildExcelColumns();
            SetSelectedColumn(0);
        }

        /// <summary>
        /// Only the start row and column come from the user; both end values are always passed as
        /// -1.
        /// </summary>
        private ExcelRangeSettings GetExcelRangeSettings() {
            return new ExcelRangeSettings() {ColumnStart = ColumnStart, ColumnEnd = -1, RowStart = RowStart, RowEnd = -1};
        }

        /// <summary>
        /// Filled from the saved name in LoadProperties and from the workbook in
        /// LoadWorksheetNames.
        /// </summary>
        public List<string> Worksheets { get { return _worksheets; } }

        /// <summary>
        /// Every change rebuilds the choices: true relabels them with header names read from the
        /// file, false restores the plain names.
        /// </summary>
        public bool FirstRowContainsColumnName {
            get { return _firstRowContainsColumnName; }
            set {
                _firstRowContainsColumnName = value;
                RefreshExcelColumnNames();
                RaisePropertyChanged(() => FirstRowContainsColumnName);
            }
        }

        /// <summary>
        /// Changing the start row or column does not rebuild the choices by itself; the view
        /// triggers that through RowsOrColumnsChangedCommand.
        /// </summary>
        public int RowStart {
            get { return _rowStart; }
            set {
                _rowStart = value;
                RaisePropertyChanged(() => RowStart);
            }
        }

        public int ColumnStart {
            get { return _columnStart; }
            set {
                _columnStart = value;
                RaisePropertyChanged(() => ColumnStart);
            }
        }

        public int SelectedColumnIndex {
            get { return _selectedColumnIndex; }
            set {
                _selectedColumnIndex = value;
                RaisePropertyChanged(() => SelectedColumnIndex);
            }
        }

        public ObservableCollection<ConnectionManagerWrapper> ConnectionManagersList {
            get { return _internalConnections; }
            set {
                _internalConnections = value;
                RaisePropertyChanged(() => ConnectionManagersList);
            }
        }

        /// <summary>
        /// Choosing the CreateNewConnectionManager entry runs the creation flow; if it returns null
        /// the selection falls back to the "&lt;Select Connection Manager&gt;" entry and the setter
        /// returns without saving or notifying. Otherwise the chosen or new connection marks the
        /// reader as stale and is saved into the metadata at once.
        /// </summary>
        public ConnectionManagerWrapper SelectedConnectionManager {
            get { return _selectedConnectionManager; }
            set {
                if (_isCreatingConnection) return;
                if (value.Name == CreateNewConnectionManager) {
                    _isCreatingConnection = true;
                    var newConnection = CreateConnectionManager("ExcelConnectionTF");
                    if (newConnection == null) {
                        _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                        _isCreatingConnection = false;
                        return;
                    }
                    _internalConnections.Add(newConnection);
                    _selectedConnectionManager = newConnection;
                    _isCreatingConnection = false;
                } else {
                    _selectedConnectionManager = value;
                }
                _needsMetadataRefreshed = true;
                _metaDataReader = null;
                SaveConnectionManager(_selectedConnectionManager.Connection, "EXCELCONNECTION", _metaData);
                RaisePropertyChanged(() => SelectedConnectionManager);
            }
        }

        public bool IsGeneralVisible {
            get { return _isGeneralVisible; }
            set {
                _isGeneralVisible = value;
                RaisePropertyChanged(() => IsGeneralVisible);
            }
        }

        /// <summary>
        /// Always reselects, stepping through the second column and then the first, so the
        /// selection passes through a different item before settling on the first; with one column
        /// the first call does nothing.
        /// </summary>
        public bool IsColumnsVisible {
            get { return _isColumnsVisible; }
            set {
                _isColumnsVisible = value;
                SetSelectedColumn(1);
                SetSelectedColumn(0);
                RaisePropertyChanged(() => IsColumnsVisible);
            }
        }




        /// <summary>
        /// Built once from the DTSRowDisposition values and reused after that.
        /// </summary>
        public List<ListItem> ErrorHandlingTypes {
            get {
                if (_errorHandlingTypes != null) {
                    return _errorHandlingTypes;
                }
                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition));
                return _errorHandlingTypes;
            }
        }

        public DTSRowDisposition ErrorHandlingType {
            get { return _errorHandlingType; }
            set {
                _errorHandlingType = value;
                RaisePropertyChanged(() => ErrorHandlingType);
            }
        }

        /// <summary>
        /// Built once; each item's Value is a UiStep that StepChanged casts back.
        /// </summary>
        public List<ListItem> UiSteps {
            get {
                if (_uiSteps != null) {
                    return _uiSteps;
                }
                _uiSteps = new List<ListItem> {
                    new ListItem("File Format", UiStep.General),
                    new ListItem("Columns", UiStep.Columns)
                };
                return _uiSteps;
            }
        }

        public ExcelInputColumn SelectedColumn {
            get { return _selectedColumn; }
            set {
                _selectedColumn = value;
                RaisePropertyChanged(() => SelectedColumn);
            }
        }

        /// <summary>
        /// Created on first use; CanClose always returns true, so closing is never blocked.
        /// </summary>
        public ICommand CloseCommand {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public RelayCommand RefreshCommand {
            get;
            private set;
        }

        public RelayCommand SaveCommand {
            get;
            private set;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Nothing is written while any validation message exists; afterwards an exception is shown
        /// and the dialog stays open, but values written before the failure remain in the metadata.
        /// </summary>
        private void Save() {
            try {
                var validationMessage = Validate();
                if (!string.IsNullOrEmpty(validationMessage)) {
                    _dialogService.ShowMessage(validationMessage, "Validation failed.");
                    return;
                }

                // Column settings are written before the component properties, then the error
                // handling of the first output.
                SaveInputColumns();
                _metaData.CustomPropertyCollection["Worksheet Name"].Value = WorksheetName;
                _metaData.CustomPropertyCollection["Existing Data Option"].Value = ExistingDataOption;
                _metaData.CustomPropertyCollection["Column Start"].Value = ColumnStart;
                _metaData.CustomPropertyCollection["Row Start"].Value = RowStart;
                _metaData.CustomPropertyCollection["First Row Contains Column Name"].Value = FirstRowContainsColumnName;
                _metaData.CustomPropertyCollection["Create Table"].Value = CreateTable;
                _metaData.CustomPropertyCollection["Table Name"].Value = TableName;
                _metaData.CustomPropertyCollection["Create Table Auto Filters"].Value = CreateTableAutoFilters;
                _metaData.OutputCollection[0].ErrorRowDisposition = ErrorHandlingType;
                RequestClose(this, EventArgs.Empty);
            } catch (Exception e) {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not save. Error was '{0}'", e.Message), "Error saving.");
            }
        }

        /// <summary>
        /// Every input column is visited, whether included or not, so excluded ones are also marked
        /// as ignored.
        /// </summary>
        private void SaveInputColumns() {
            var input = _metaData.InputCollection[0];
            var vi = input.GetVirtualInput();
            foreach (var excelColumn in Columns) {
                SaveInputColumn(input, vi, excelColumn);
            }

        }

        /// <summary>
        /// An included column that is not yet part of the input makes the lookup throw; it is then
        /// marked read-only in the virtual input and looked up again.
        /// </summary>
        private static void SaveInputColumn(IDTSInput100 input, IDTSVirtualInput100 vi, ExcelInputColumn excelColumn) {
            if (excelColumn.IncludeInSpreadsheet) {
                IDTSInputColumn100 inputColumn = null;
                try {
                    inputColumn = input.InputColumnCollection.GetInputColumnByLineageID(excelColumn.LineageId);
                } catch {
                    vi.SetUsageType(excelColumn.LineageId, DTSUsageType.UT_READONLY);
                    inputColumn = input.InputColumnCollection.GetInputColumnByLineageID(excelColumn.LineageId);
                }
                // The value is assigned after each create call, so each of the three properties
                // ends up holding the column's current header, mapping or style.
                inputColumn.CustomPropertyCollection.CreateCustomPropertyInCollection("Excel Column Header", string.Empty, excelColumn.ExcelColumnHeader, string.Empty, true).Value = excelColumn.ExcelColumnHeader;
                inputColumn.CustomPropertyCollection.CreateCustomPropertyInCollection("Excel Column Mapping", string.Empty, string.Empty, string.Empty, true).Value = excelColumn.ExcelColumnMapping;
                inputColumn.CustomPropertyCollection.CreateCustomPropertyInCollection("Style", string.Empty, excelColumn.Style, string.Empty, true).Value = excelColumn.Style;
            }
            else {
                // Excluded columns are set to ignored in the virtual input.
                vi.SetUsageType(excelColumn.LineageId, DTSUsageType.UT_IGNORED);
            }
        }

        /// <summary>
        /// Collects every failure rather than stopping at the first; each message ends with a
        /// newline, and an empty result means valid. For example, having no connection and an empty
        /// table name with CreateTable set gives two lines plus any column messages.
        /// </summary>
        private string Validate() {
            var message = string.Empty;
            if (_selectedConnectionManager == null || _selectedConnectionManager.Name == "<Select Connection Manager>") {
                message += "Choose a excel connection manager." + "\n";
            }
            if (string.IsNullOrEmpty(WorksheetName)) {
                message += "You must choose or define a worksheet name." + "\n"; 
            }
            if (CreateTable && string.IsNullOrEmpty(TableName)) {
                message += "You must enter a value for Table Name." + "\n";
            }
            message += ValidateInputColumns();
            return message;
        }

        /// <summary>
        /// Only columns marked for the spreadsheet need a mapping; excluded columns are never
        /// checked.
        /// </summary>
        private string ValidateInputColumns() {
            var message = string.Empty;
            var columns = Columns.Where(x => x.IncludeInSpreadsheet);
            foreach (var column in columns) {
                if (string.IsNullOrEmpty(column.ExcelColumnMapping)) {
                    message += $"Column {column.Name} must be have a value for Excel Column Mapping. \n";
                }
            }
            return message;
        }

        public virtual void Close() {
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public virtual bool CanClose() {
            return true;
        }

        public RelayCommand<ListItem> StepChangedCommand {
            get;
            private set;
        }
   
        /// <summary>
        /// The numbers start at 1; the UiSteps items carry these values.
        /// </summary>
        public enum UiStep {
            [Description("General")]
            General = 1,
            [Description("Columns")]
            Columns = 2,
        }

        /// <summary>
        /// Exactly one panel becomes visible; because the IsColumnsVisible setter always reselects,
        /// the first input column becomes selected on every step change.
        /// </summary>
        private void StepChanged(ListItem item) {
            var step = (UiStep)item.Value;

            IsGeneralVisible = step == UiStep.General;
            IsColumnsVisible = step == UiStep.Columns;
        }

        public RelayCommand<ExcelInputColumn> ColumnSelectionChangedCommand {
            get;
            private set;
        }

        public RelayCommand WorksheetNameDropDownOpened {
            get;
            private set;
        }

        public RelayCommand RowsOrColumnsChangedCommand {
            get;
            private set;
        }

        /// <summary>
        /// Updates only SelectedColumn; SelectedColumnIndex keeps its previous value.
        /// </summary>
        private void ColumnSelectionChanged(ExcelInputColumn column) {
            SelectedColumn = column;
        }
        #endregion
    }
}
