/*
 * Backs a WPF editor dialog for an SSIS Excel source component. It loads the component's custom
 * properties, its Excel connection and the columns of its first two outputs into bindable state.
 * The user then picks a connection, a worksheet, a region or named range, and columns.
 * ExcelMetadataReader supplies sheet names, named ranges and headers, and ExcelDataReader fills a
 * preview table of at most 20 rows. Column edits collect in Columns and _deletedColumns, and only
 * Save turns them into external metadata and output columns on both outputs. The chosen connection
 * manager is written to the metadata as soon as it changes; every other setting waits for Save.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using ErrorReporting;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.Sources.Excel;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using MetadataHelpers = GarbeNix.TaskFactory.MetadataHelpers;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Excel.ViewModels
{
    /// <summary>
    /// Works against outputs 0 and 1 of the component: each column in Columns keeps the external ID
    /// and lineage ID it has on both outputs, so Save can update the existing objects instead of
    /// recreating them.
    /// </summary>
    public class ExcelSourceViewModel : TfViewModelBase
    {
        /// <summary>
        /// Component metadata that LoadProperties and the column loader read from and that Save,
        /// RemoveDeletedColumns and SaveOutputColumns write into.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private List<ListItem> _uiSteps;
        private RelayCommand _closeCommand;
        private bool _isGeneralVisible;
        private bool _isColumnsVisible;
        /// <summary>
        /// Starts true and is set true again when the connection manager changes; GetMetadataReader
        /// clears it.
        /// </summary>
        private bool _needsMetadataRefreshed = true;
        private List<ListItem> _errorHandlingTypes;
        private DTSRowDisposition _errorHandlingType;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        /// <summary>
        /// Columns that RefreshMetadata dropped because their header no longer exists. They stay
        /// here until Save, where RemoveDeletedColumns deletes their metadata from both outputs.
        /// </summary>
        private readonly List<ExcelOutputExternalColumn> _deletedColumns;
        private List<string> _worksheets;
        private ConnectionManagerWrapper _selectedConnectionManager;
        private bool _isCreatingConnection;
        private string _namedRange;
        private RegionMode _regionMode;
        private OutputFormatStyle _outputFormat;
        private string _worksheetName;
        private bool _firstRowContainsColumnName;
        private int _rowEnd;
        private int _rowStart;
        private int _columnEnd;
        private int _columnStart;
        private bool _isShowPreview;
        private ExcelOutputExternalColumn _selectedColumn;
        private List<ListItem> _regionModes;
        /// <summary>
        /// Only ever set to null in this class, so the early return in GetMetadataReader never
        /// fires while it is null.
        /// </summary>
        private ExcelMetadataReader _metaDataReader;
        private List<string> _namedRanges;
        private DataTable _previewData;

        public event EventHandler RequestClose;

        /// <summary>
        /// The order matters: the connection list must exist before LoadProperties, because
        /// LoadProperties looks up the saved connection manager ID in it.
        /// </summary>
        public ExcelSourceViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider, 
            ITfDialogService dialogService, IEnumerable<ConnectionManagerWrapper> connections)
        {
            _metaData = metaData;
            ServiceProvider = serviceProvider;
            _dialogService = dialogService;

            SaveCommand = new RelayCommand(Save);
            StepChangedCommand = new RelayCommand<ListItem>(StepChanged);
            RefreshCommand = new RelayCommand(RefreshMetadata);
            RowsOrColumnsChangedCommand = new RelayCommand(RefreshPreview);
            ColumnSelectionChangedCommand = new RelayCommand<ExcelOutputExternalColumn>(ColumnSelectionChanged);
            WorksheetNameDropDownOpened = new RelayCommand(LoadWorksheetNames);
            NamedRangeDropDownOpened = new RelayCommand(LoadNamedRanges);

            // Wraps the supplied connections that match the given type, for the connection
            // drop-down.
            _internalConnections = BuildConnectionManagersCollection(connections, "ExcelConnectionTF");

            // When the property setters run here, the connection manager is still null and
            // IsShowPreview is still false, so their RefreshPreview calls return at once without
            // touching the file.
            LoadProperties();
            // Builds the editable column list from the saved external metadata rather than from
            // the file, so opening the dialog does not read the workbook.
            Columns = new ObservableCollection<ExcelOutputExternalColumn>(CreateColumnMappingsFromMetadata(metaData));
            if (Columns.Any())
            {
                SelectedColumn = Columns[0];
            }

            _deletedColumns = new List<ExcelOutputExternalColumn>();
            // Shows the "File Format" step first; StepChanged switches steps later.
            IsGeneralVisible = true;
        }

        /// <summary>
        /// Merges the current file headers into Columns without discarding the user's edits on
        /// columns that still exist. New headers are appended with default settings, and columns
        /// whose header vanished are moved to _deletedColumns. Does nothing without a connection or
        /// worksheet, and any reader error is shown in a dialog instead of being thrown.
        /// </summary>
        private void RefreshMetadata()
        {
            if (_selectedConnectionManager?.Connection == null || string.IsNullOrEmpty(WorksheetName))
            {
                return;
            }

            try
            {
                var headers = GetHeaders();
                foreach (var header in headers)
                {
                    // A header counts as present when any column has the same ExternalColumnName,
                    // ignoring case. Columns loaded from metadata set ExternalColumnName but not
                    // Name, so ExternalColumnName is compared here.
                    if (Columns.Any(x => string.Equals(x.ExternalColumnName, header.Name, StringComparison.CurrentCultureIgnoreCase)) == false)
                    {                        
                        Columns.Add(CreateExcelOutputExternalColumn(header));
                    }
                }

                // Remove the removed columns.
                foreach (var column in Columns.Where(column => headers.Any(x => string.Equals(x.Name, column.ExternalColumnName, StringComparison.CurrentCultureIgnoreCase)) == false))
                {
                    _deletedColumns.Add(column);
                }

                // _deletedColumns may still hold columns removed by an earlier refresh; Remove
                // just returns false for those.
                foreach (var column in _deletedColumns)
                {
                    Columns.Remove(column);
                }
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("An error occurred while trying to refresh the columns from the excel file. Error was '{0}'", ex.Message), "Error refreshing columns.");
            }
        }

        /// <summary>
        /// Uses the named-range overload only when the mode is NamedRange and a name is set. In
        /// NamedRange mode with an empty name, it falls back to the Row/Column region settings.
        /// GetMetadataReader can return null: RefreshPreview checks for that before calling here,
        /// while RefreshMetadata and SetupInitialColumns rely on their try blocks.
        /// </summary>
        private IEnumerable<ExcelHeader> GetHeaders()
        {
            return RegionMode == RegionMode.NamedRange && string.IsNullOrEmpty(NamedRange) == false 
                ? GetMetadataReader().GetHeaders(WorksheetName, NamedRange, FirstRowContainsColumnName) 
                : GetMetadataReader().GetHeaders(WorksheetName, GetExcelRangeSettings(), FirstRowContainsColumnName);
        }

        /// <summary>
        /// Runs when the named-range drop-down opens. The saved list is replaced only when the
        /// workbook returns at least one name, so an empty result keeps the list seeded by
        /// LoadProperties.
        /// </summary>
        private void LoadNamedRanges()
        {
            if (string.IsNullOrEmpty(WorksheetName))
            {
                _dialogService.ShowMessage("Choose a worksheet before selecting a named range.", "Choose worksheet");
                return;
            }

            try
            {
                var metadataReader = GetMetadataReader();
                if (metadataReader == null)
                {
                    return;
                }

                var namedRanges = metadataReader.GetNamedRanges();
                if (namedRanges.Any() == false)
                {
                    return;
                }

                _namedRanges = namedRanges;
                RaisePropertyChanged(() => NamedRanges);
            }
            catch (Exception ex)
            {                
                _dialogService.ShowMessage(string.Format("Could not load the named ranges. Error was '{0}", ex.Message), "Could not load named ranges.");
            }
        }

        /// <summary>
        /// Opens a reader on the file named by the selected connection manager and returns null
        /// when there is no connection or opening fails, after showing the error. The finally block
        /// clears _needsMetadataRefreshed on every path past the connection check, including
        /// failures.
        /// </summary>
        private ExcelMetadataReader GetMetadataReader()
        {
            string fileName = string.Empty;
            if (_metaDataReader != null && !_needsMetadataRefreshed)
            {
                return _metaDataReader;
            }

            if (_selectedConnectionManager?.Connection == null)
            {
                return null;
            }

            try
            {
                // AcquireConnection on the Excel connection manager yields the file path, which
                // becomes the reader's file name; fileName is declared outside the try so the
                // error message can name it.
                fileName = Convert.ToString(_selectedConnectionManager.Connection.AcquireConnection(null));
                return new ExcelMetadataReader(fileName);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("Could not open the excel file '{0}'. Error was '{1}", fileName, ex.Message), "Could not open file.");
                return null;
            }
            finally
            {
                _needsMetadataRefreshed = false;
            }
        }

        /// <summary>
        /// Runs when the worksheet drop-down opens; an empty Sheets list leaves the existing list,
        /// such as the single saved name, in place.
        /// </summary>
        private void LoadWorksheetNames()
        {
            var metadataReader = GetMetadataReader();
            if (metadataReader == null)
            {
                return;
            }

            try
            {
                if (metadataReader.Sheets.Any() == false)
                {
                    return;
                }

                _worksheets = metadataReader.Sheets;
                RaisePropertyChanged(() => Worksheets);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("Could not load the worksheets. Error was '{0}", ex.Message), "Could not load worksheets.");
            }
        }

        /// <summary>
        /// Reads each setting with a fallback used when the property is missing: column start 1,
        /// column end -1, row start 1, row end 1, first row as header true, empty worksheet, output
        /// format 0 and the Region mode.
        /// </summary>
        private void LoadProperties()
        {
            ColumnStart = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Column Start", 1);
            ColumnEnd = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Column End", -1);

            RowStart = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Row Start", 1);
            RowEnd = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Row End", 1);

            FirstRowContainsColumnName = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "First Row Contains Column Name", true);
            WorksheetName = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Worksheet Name", string.Empty);
            // Seeds the worksheet list with just the saved name, so the bound drop-down can show
            // the saved selection before the workbook's sheets are loaded.
            if (!string.IsNullOrEmpty(WorksheetName))
            {
                _worksheets = new List<string>{WorksheetName};
                RaisePropertyChanged(() => WorksheetName);
            }

            OutputFormat = (OutputFormatStyle)MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Output Format", 0);

            RegionMode = (RegionMode)MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Region Mode", (int)RegionMode.Region);
            // Written to the field directly, skipping the setter's preview refresh and its
            // rejection of empty values.
            _namedRange = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Named Range", string.Empty);
            if (string.IsNullOrEmpty(_namedRange) == false)
            {
                _namedRanges = new List<string> {_namedRange};
                RaisePropertyChanged(() => NamedRange);
            }

            // The saved connection is matched against the wrapped list by connection manager ID.
            // An ID that is not in the list leaves the selection null, which Validate reports.
            var connection = _metaData.RuntimeConnectionCollection["EXCELCONNECTION"];
            string connectionManagerId = connection == null? string.Empty : connection.ConnectionManagerID;
            if(string.IsNullOrEmpty(connectionManagerId) == false)
            {
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);
            }

            ErrorHandlingType = _metaData.OutputCollection[0].ErrorRowDisposition;
        }

        /// <summary>
        /// The setter ignores null and empty values, so a named range once chosen can only be
        /// replaced, not cleared, from the UI.
        /// </summary>
        public string NamedRange
        {
            get
            {
                return _namedRange;
            }
            set
            {
                if (_namedRange == value || string.IsNullOrEmpty(value))
                {
                    return;
                }
                _namedRange = value;
                RefreshPreview();
                RaisePropertyChanged(() => NamedRange);
            }
        }

        public RegionMode RegionMode
        {
            get
            {
                return _regionMode;
            }
            set
            {
                _regionMode = value;
                // Only Region mode refreshes here; switching to NamedRange waits until the
                // NamedRange setter supplies a name and refreshes then.
                if (_regionMode == RegionMode.Region)
                {
                    RefreshPreview();
                }
                RaisePropertyChanged(() => RegionMode);
            }
        }

        public OutputFormatStyle OutputFormat
        {
            get
            {
                return _outputFormat;
            }
            set
            {
                _outputFormat = value;
                RefreshPreview();
                RaisePropertyChanged(() => OutputFormat);
            }
        }

        /// <summary>
        /// Like NamedRange, the setter ignores empty values and unchanged names, so the preview is
        /// refreshed only for a real change.
        /// </summary>
        public string WorksheetName
        {
            get
            {
                return _worksheetName;
            }
            set
            {
                if (_worksheetName == value || string.IsNullOrEmpty(value))
                {
                    return;
                }
                _worksheetName = value;
                RefreshPreview();
                RaisePropertyChanged(() => WorksheetName);
            }
        }

        /// <summary>
        /// Rebuilds PreviewData from the file using the current settings. It needs a connection, a
        /// worksheet, IsShowPreview on and an openable reader; otherwise the previous preview is
        /// left as it is. The preview table gets one text column per header, named after the
        /// header.
        /// </summary>
        private void RefreshPreview()
        {
            if (_selectedConnectionManager?.Connection == null || string.IsNullOrEmpty(WorksheetName))
            {
                return;
            }

            if (!IsShowPreview)
            {
                return;
            }

            if (GetMetadataReader() == null)
            {
                return;
            }

            var excelReader = new ExcelDataReader();
            // The same connection value that GetMetadataReader uses as a file name is passed to
            // the data reader.
            var connectionString = Convert.ToString(_selectedConnectionManager.Connection.AcquireConnection(null));
            // The header list is materialised once, because it is both passed to the reader and
            // used to build the table's columns and copy each row.
            var sharedSettings = GetHeaders().ToList();
            if (RegionMode == RegionMode.NamedRange && string.IsNullOrEmpty(NamedRange) == false)
            {
                excelReader.Open(connectionString, WorksheetName, NamedRange, FirstRowContainsColumnName, sharedSettings, OutputFormat);
            }
            else
            {
                excelReader.Open(connectionString, WorksheetName, GetExcelRangeSettings(), FirstRowContainsColumnName, sharedSettings, OutputFormat);
            }

            // Populate data table
            var dataTable = new DataTable();
            foreach (DataColumn column in sharedSettings.Select(setting => new DataColumn(setting.Name)))
            {
                dataTable.Columns.Add(column); // Add a columns to the data table
            }

            int count;
            // Read is evaluated before the count check, so with 25 data rows the loop adds rows 0
            // to 19, and the 21st iteration still advances the reader once before count reaches 20
            // and stops it.
            for (count = 0; excelReader.Read() && count < 20; count++)
            {
                var row = dataTable.NewRow(); // Create a new data row
                foreach (var column in sharedSettings)
                {
                    // Values are fetched by the header's Index into the reader and stored under
                    // the header's Name in the table.
                    row[column.Name] = excelReader[column.Index]; // Set the column value
                }
                dataTable.Rows.Add(row); // Add the row to the data table
            }


            excelReader.Close();
            excelReader.Dispose();
            PreviewData = dataTable;                
        }

        /// <summary>
        /// Snapshot of the four bound range values; -1 for an end value is treated as "no end" by
        /// Validate.
        /// </summary>
        private ExcelRangeSettings GetExcelRangeSettings()
        {
            return new ExcelRangeSettings { ColumnStart = ColumnStart, ColumnEnd = ColumnEnd, RowStart = RowStart, RowEnd = RowEnd };
        }

        public List<string> NamedRanges
        {
            get
            {
                return _namedRanges;
            }
        }

        public List<string> Worksheets
        {
            get
            {
                return _worksheets;
            }
        }

        public bool FirstRowContainsColumnName
        {
            get
            {
                return _firstRowContainsColumnName;
            }
            set
            {
                _firstRowContainsColumnName = value;
                RefreshPreview();
                RaisePropertyChanged(() => FirstRowContainsColumnName);
            }
        }

        /// <summary>
        /// The four row and column bounds only notify the view; the preview is refreshed through
        /// RowsOrColumnsChangedCommand instead.
        /// </summary>
        public int RowEnd
        {
            get
            {
                return _rowEnd;
            }
            set
            {
                _rowEnd = value;
                RaisePropertyChanged(()=>RowEnd);
            }
        }

        public int RowStart
        {
            get
            {
                return _rowStart;
            }
            set
            {
                _rowStart = value;
                RaisePropertyChanged(() => RowStart);
            }
        }

        public int ColumnEnd
        {
            get
            {
                return _columnEnd;
            }
            set
            {
                _columnEnd = value;
                RaisePropertyChanged(() => ColumnEnd);
            }
        }

        public int ColumnStart
        {
            get
            {
                return _columnStart;
            }
            set
            {
                _columnStart = value;
                RaisePropertyChanged(() => ColumnStart);
            }
        }

        /// <summary>
        /// Builds one mapping for each external column of output 0. A column is matched to output
        /// 0's output column by external ID, and to output 1's external column by name and its output column by that ID. If there is no
        /// output-0 column, the mapping is left out of the output. On error the mappings built so
        /// far are returned.
        /// </summary>
        private List<ExcelOutputExternalColumn> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData)
        {
            var result = new List<ExcelOutputExternalColumn>();
            try
            {
                var output0 = metaData.OutputCollection[0];
                var output1 = metaData.OutputCollection[1];
                foreach (IDTSExternalMetadataColumn100 column in output0.ExternalMetadataColumnCollection)
                {
                    IDTSOutputColumn100 outputColumn0 = output0.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == column.ID);
                    // The output-1 external column is matched by name, not ID, because the two
                    // outputs keep separate IDs for the same file column.
                    IDTSExternalMetadataColumn100 externalColumn1 = output1.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(x => x.Name == column.Name);
                    IDTSOutputColumn100 outputColumn1 = externalColumn1 == null ? null : output1.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == externalColumn1.ID);
                    var columnMapping = new ExcelOutputExternalColumn
                    {
                        ExternalColumnId = column.ID,
                        ExternalColumnName = column.Name,
                        DataType = column.DataType,
                        Length = column.Length,
                        CodePage = column.CodePage,
                        Precision = column.Precision,
                        Scale = column.Scale,
                        ColumnIndex = MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Index", 1)
                    };

                    // IDs left at 0 because there is no match are read by SaveOutputColumns and
                    // RemoveDeletedColumns as "not yet created".
                    if (externalColumn1 != null)
                    {
                        columnMapping.InvalidExternalMetadataColumnId = externalColumn1.ID;
                    }

                    if (outputColumn1 != null)
                    {
                        columnMapping.InvalidOutputLineageId = outputColumn1.LineageID;
                    }

                    if (outputColumn0 != null)
                    {
                        columnMapping.IncludeInOutput = true;
                        columnMapping.OutputColumnName = outputColumn0.Name;
                        columnMapping.OutputColumnLineageId = outputColumn0.LineageID;
                    }

                    result.Add(columnMapping);
                }
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "An error occurred while creating the column metadata.");
            }

            return result;
        }

        public ObservableCollection<ExcelOutputExternalColumn> Columns { get; set; }

        public ObservableCollection<ConnectionManagerWrapper> ConnectionManagersList
        {
            get
            {
                return _internalConnections;
            }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(()=>ConnectionManagersList);
            }
        }

        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get
            {
                return _selectedConnectionManager;
            }
            // Picking the "create new" entry opens connection creation. Cancelling it selects the
            // "<Select Connection Manager>" placeholder, which Validate rejects. Any other value
            // is taken as is. Every path that finishes discards the current metadata reader and
            // saves the connection reference to the metadata at once.
            set
            {
                // Ignores any set that arrives while CreateConnectionManager or the Add to the
                // bound list is still running.
                if (_isCreatingConnection)
                {
                    return;
                }

                if (value.Name == CreateNewConnectionManager)
                {
                    _isCreatingConnection = true;
                    var cmWrapper = CreateConnectionManager("ExcelConnectionTF");
                    if (cmWrapper == null)
                    {
                        _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                        _isCreatingConnection = false;
                        return;
                    }
                    _internalConnections.Add(cmWrapper);
                    _selectedConnectionManager = cmWrapper;
                    _isCreatingConnection = false;
                }
                else
                {
                    _selectedConnectionManager = value;
                }

                _needsMetadataRefreshed = true;
                _metaDataReader = null;
                 // The reference is written here, outside Save, so a connection change made in the
                 // dialog reaches the metadata even if Save is never run.
                 SaveConnectionManager(_selectedConnectionManager.Connection, "EXCELCONNECTION", _metaData);
              RaisePropertyChanged(()=>SelectedConnectionManager);
            }
        }

        public bool IsGeneralVisible
        {
            get
            {
                return _isGeneralVisible;
            }
            set
            {
                _isGeneralVisible = value;
                RaisePropertyChanged(()=>IsGeneralVisible);
            }
        }

        public bool IsColumnsVisible
        {
            get
            {
                return _isColumnsVisible;
            }
            set
            {
                _isColumnsVisible = value;
                RaisePropertyChanged(()=>IsColumnsVisible);
            }
        }

        public List<ListItem> ErrorHandlingTypes
        {
            get
            {
                if (_errorHandlingTypes != null)
                {
                    return _errorHandlingTypes;
                }
                // Built once from the DTSRowDisposition enum on first access and then cached.
                _errorHandlingTypes = GetListOfItemsFromEnum(typeof (DTSRowDisposition), null);
                return _errorHandlingTypes;
            }
        }

        public DTSRowDisposition ErrorHandlingType
        {
            get
            {
                return _errorHandlingType;
            }
            set
            {
                _errorHandlingType = value;
                RaisePropertyChanged(()=>ErrorHandlingType);
            }
        }

        public List<ListItem> RegionModes
        {
            get
            {
                if (_regionModes != null)
                {
                    return _regionModes;
                }
                _regionModes = new List<ListItem>
                {
                    new ListItem("Region", RegionMode.Region),
                    new ListItem("Named Range", RegionMode.NamedRange)
                };
                return _regionModes;
            }
        }

        public List<ListItem> UiSteps
        {
            get
            {
                if (_uiSteps != null)
                {
                    return _uiSteps;
                }
                // The values are UiStep members, which StepChanged casts back from ListItem.Value.
                _uiSteps = new List<ListItem>
                {
                    new ListItem("File Format", UiStep.General),
                    new ListItem("Columns", UiStep.Columns)
                };
                return _uiSteps;
            }
        }

        public ExcelOutputExternalColumn SelectedColumn
        {
            get 
            {
                return _selectedColumn;
            }
            set 
            {
                _selectedColumn = value;
                RaisePropertyChanged(() => SelectedColumn);
            }
        }

        /// <summary>
        /// Replaces Columns with one default column per current header. Columns is cleared before
        /// the headers are read, so if reading fails the list stays empty and the error is shown.
        /// </summary>
        private void SetupInitialColumns()
        {
            if (_selectedConnectionManager?.Connection == null || string.IsNullOrEmpty(WorksheetName))
            {
                return;
            }

            try
            {
                Columns.Clear();

                var headers = GetHeaders();
                foreach (ExcelOutputExternalColumn column in headers.Select(CreateExcelOutputExternalColumn))
                {
                    Columns.Add(column);
                }
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("An error occurred while trying to setup the columns from the excel file. Error was '{0}'", ex.Message), "Error setting up columns.");
            }
        }

        /// <summary>
        /// Every new header column is a DT_WSTR of length 250 and is included in the output, with
        /// both external and output names set to the header name.
        /// </summary>
        private static ExcelOutputExternalColumn CreateExcelOutputExternalColumn(ExcelHeader header)
        {
            return new ExcelOutputExternalColumn
            {
                ColumnIndex = header.Index,
                ExternalColumnName = header.Name,
                Name = header.Name,
                DataType = DataType.DT_WSTR,
                Length = 250,
                IncludeInOutput = true
            };
        }

        public ICommand CloseCommand
        {
            get
            {
                // Created on first access; CanClose always returns true, so the command is always
                // enabled.
                return _closeCommand ??
                       (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        public RelayCommand RefreshCommand { get; private set; }

        public RelayCommand SaveCommand { get; private set; }

        /// <summary>
        /// Fills in columns from the file headers if the Columns step was never opened. Then it
        /// validates and writes only if validation passes, so a failed validation leaves the
        /// columns and custom properties unchanged. On success it raises RequestClose to close the
        /// dialog; any exception is shown, and the dialog stays open.
        /// </summary>
        private void Save()
        {
            try
            {
                if (Columns.Count == 0)
                {
                    SetupInitialColumns();
                }

                string errors = Validate();
                if (string.IsNullOrEmpty(errors) == false)
                {
                    _dialogService.ShowMessage(errors, "Validation failed.");
                    return;
                }

                // Deleted columns are removed before the remaining ones are written, so their
                // external and output columns are gone before SaveOutputColumns assigns the new
                // mappings.
                RemoveDeletedColumns();
                SaveOutputColumns();

                _metaData.CustomPropertyCollection["Worksheet Name"].Value = WorksheetName;
                _metaData.CustomPropertyCollection["Named Range"].Value = NamedRange;
                _metaData.CustomPropertyCollection["Output Format"].Value = OutputFormat;
                _metaData.CustomPropertyCollection["Region Mode"].Value = RegionMode;
                _metaData.CustomPropertyCollection["Column Start"].Value = ColumnStart;
                _metaData.CustomPropertyCollection["Column End"].Value = ColumnEnd;
                _metaData.CustomPropertyCollection["Row Start"].Value = RowStart;
                _metaData.CustomPropertyCollection["Row End"].Value = RowEnd;
                _metaData.CustomPropertyCollection["First Row Contains Column Name"].Value = FirstRowContainsColumnName;
                _metaData.OutputCollection[0].ErrorRowDisposition = ErrorHandlingType;
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not save. Error was '{0}'", ex.Message), "Error saving.");
            }
        }

        /// <summary>
        /// For each column dropped by RefreshMetadata, removes its external columns and output
        /// columns from both outputs using the IDs recorded when it was loaded.
        /// </summary>
        private void RemoveDeletedColumns()
        {
            var output0 = _metaData.OutputCollection[0];
            var output1 = _metaData.OutputCollection[1];

            foreach (var column in _deletedColumns)
            {
                RemoveExternalColumn(output0.ExternalMetadataColumnCollection, column.ExternalColumnId);
                RemoveExternalColumn(output1.ExternalMetadataColumnCollection, column.InvalidExternalMetadataColumnId);
                RemoveColumnFromOutput(output0, column.OutputColumnLineageId);
                RemoveColumnFromOutput(output1, column.InvalidOutputLineageId);
            }
        }

        /// <summary>
        /// An ID of 0 marks an external column that was never created, so nothing is removed; a
        /// failed removal is ignored.
        /// </summary>
        private static void RemoveExternalColumn(IDTSExternalMetadataColumnCollection100 externalMetadataColumnCollection, int externalColumnId)
        {
            if (externalColumnId == 0)
            {
                return;
            }
            try
            {
                externalMetadataColumnCollection.RemoveObjectByID(externalColumnId);
            }catch{}
        }

        /// <summary>
        /// Writes every column in Columns to both outputs. Each column creates or updates an
        /// external metadata column on each output, stores the file column index on the output-0
        /// one, and then adds or updates the output columns when it is included, or removes them
        /// when it is not. New external IDs are written back to the column, so a second Save
        /// updates instead of duplicating.
        /// </summary>
        private void SaveOutputColumns()
        {
            var output0 = _metaData.OutputCollection[0];
            var output1 = _metaData.OutputCollection[1];
         
            // reset the output columns so the external columns map correctly.
            foreach (IDTSOutputColumn100 outputColumn in output0.OutputColumnCollection)
            {
                // All links are cleared first; only included columns get a link back below, so an
                // output column that is no longer mapped keeps no stale external ID.
                outputColumn.ExternalMetadataColumnID = 0;
            }

            foreach (IDTSOutputColumn100 outputColumn in output1.OutputColumnCollection)
            {
                outputColumn.ExternalMetadataColumnID = 0;
            }

            foreach (var fileExColumn in Columns)
            {
                IDTSExternalMetadataColumn100 externalColumn0;
                if (fileExColumn.ExternalColumnId == 0)
                {
                    // An ID of 0 means the column came from the file headers and has no external
                    // column yet.
                    externalColumn0 = CreateExternalMetaDataColumn(output0, fileExColumn);
                    fileExColumn.ExternalColumnId = externalColumn0.ID;
                }
                else
                {
                    externalColumn0 = output0.ExternalMetadataColumnCollection.GetObjectByID(fileExColumn.ExternalColumnId);
                    UpdateExternalColumnProperties(externalColumn0, fileExColumn);
                }

                if (fileExColumn.InvalidExternalMetadataColumnId == 0)
                {
                    var externalColumn1 = CreateExternalMetaDataColumn(output1, fileExColumn);
                    fileExColumn.InvalidExternalMetadataColumnId = externalColumn1.ID;
                }
                else
                {
                    var externalColumn1 = output1.ExternalMetadataColumnCollection.GetObjectByID(fileExColumn.InvalidExternalMetadataColumnId);
                    UpdateExternalColumnProperties(externalColumn1, fileExColumn);
                }

                // The "Index" property is kept only on the output-0 external column;
                // CreateColumnMappingsFromMetadata reads it back from there.
                var createCustomPropertyInCollection = MetadataHelpers.CreateCustomPropertyInCollection(externalColumn0.CustomPropertyCollection, "Index", 
                    string.Empty, string.Empty, string.Empty, true);
                createCustomPropertyInCollection.Value = fileExColumn.ColumnIndex;
                
                if (fileExColumn.IncludeInOutput)
                {

                    // The returned output column is linked to the external column of the same
                    // output, pairing output-0 objects with output-0 objects and output-1 objects
                    // with output-1 objects.
                    SaveOutputColumn(output0, fileExColumn, fileExColumn.OutputColumnLineageId).ExternalMetadataColumnID = fileExColumn.ExternalColumnId;

                    SaveOutputColumn(output1, fileExColumn, fileExColumn.InvalidOutputLineageId).ExternalMetadataColumnID = fileExColumn.InvalidExternalMetadataColumnId;
                }
                else
                {
                    RemoveColumnFromOutput(output0, fileExColumn.OutputColumnLineageId);
                    RemoveColumnFromOutput(output1, fileExColumn.InvalidOutputLineageId);
                }
            }
        }

        /// <summary>
        /// Copies the editable type settings and the external name onto an existing external
        /// column; identical in effect to the assignments in CreateExternalMetaDataColumn, minus
        /// the creation.
        /// </summary>
        private void UpdateExternalColumnProperties(IDTSExternalMetadataColumn100 externalColumn, ExcelOutputExternalColumn fileExColumn)
        {
            externalColumn.DataType = fileExColumn.DataType;
            externalColumn.Length = fileExColumn.Length;
            externalColumn.CodePage = fileExColumn.CodePage;
            externalColumn.Scale = fileExColumn.Scale;
            externalColumn.Precision = fileExColumn.Precision;
            externalColumn.Name = fileExColumn.ExternalColumnName;
        }

        private static IDTSExternalMetadataColumn100 CreateExternalMetaDataColumn(IDTSOutput100 output, ExcelOutputExternalColumn fileExColumn)
        {
            var externalColumn = output.ExternalMetadataColumnCollection.New();
            externalColumn.DataType = fileExColumn.DataType;
            externalColumn.Length = fileExColumn.Length;
            externalColumn.CodePage = fileExColumn.CodePage;
            externalColumn.Scale = fileExColumn.Scale;
            externalColumn.Precision = fileExColumn.Precision;
            externalColumn.Name = fileExColumn.ExternalColumnName;
            return externalColumn;
        }

        /// <summary>
        /// Looks up the output column by lineage ID and creates a new one when the lookup throws.
        /// The name and data type are then set on whichever column was found or created.
        /// </summary>
        private static IDTSOutputColumn100 SaveOutputColumn(IDTSOutput100 output, ExcelOutputExternalColumn fileExColumn, int lineageId)
        {
            IDTSOutputColumn100 outputColumn = null;
            try
            {
                outputColumn = output.OutputColumnCollection.GetOutputColumnByLineageID(lineageId);
            }
            catch
            {
                outputColumn = output.OutputColumnCollection.New();
            }
            outputColumn.Name = fileExColumn.OutputColumnName;
            outputColumn.SetDataTypeProperties(fileExColumn.DataType, fileExColumn.Length, fileExColumn.Precision, fileExColumn.Scale, fileExColumn.CodePage);

            return outputColumn;
        }

        /// <summary>
        /// Removes the output column with the given lineage ID if it exists; a failed lookup or
        /// removal is ignored, so calling it for a column that was never created does nothing.
        /// </summary>
        private static void RemoveColumnFromOutput(IDTSOutput100 output, int lineageId)
        {
            try
            {
                IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetOutputColumnByLineageID(lineageId);
                if (outputColumn != null)
                {
                    output.OutputColumnCollection.RemoveObjectByID(outputColumn.ID);   
                }
            }
            catch{}
        }

        /// <summary>
        /// Collects every problem found as newline-separated messages, and an empty string means
        /// valid. The row and column checks apply only in Region mode, where an end of -1 means
        /// open-ended. For example, ColumnStart 2 and ColumnEnd 2 is rejected, while ColumnEnd -1
        /// or 3 passes.
        /// </summary>
        private string Validate()
        {
            string result = string.Empty;
            if (_selectedConnectionManager == null || _selectedConnectionManager.Name == "<Select Connection Manager>")
            {
                result += "Choose a excel connection manager.\n";
            }

            if (string.IsNullOrEmpty(WorksheetName))
            {
                result += "You must choose a worksheet name.\n";
            }

            if (Columns.Count == 0)
            {
                result += "You must define at least one column.\n";   
            }

            if (RegionMode == RegionMode.Region)
            {
                if (ColumnEnd > -1 && ColumnEnd <= ColumnStart)
                {
                    result += "Column end must be greater than column starter if the value is not set to -1.\n";
                }

                if (RowEnd > -1 && RowEnd <= RowStart)
                {
                    result += "Row end must be greater than column starter if the value is not set to -1.\n";
                }
            }

            if (RegionMode == RegionMode.NamedRange && string.IsNullOrEmpty(NamedRange))
            {
                result += "You must choose a named range.\n";
            }

            // Appends the base class's per-column checks on the same Columns list.
            result += ValidateOutputColumns(Columns);
            return result;
        }

        public virtual void Close()
        {
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public virtual bool CanClose()
        {
            return true;
        }

        public RelayCommand<ListItem> StepChangedCommand { get; private set; }

        /// <summary>
        /// Shows exactly one of the two steps. Opening the Columns step with no columns loaded
        /// fills them from the file headers.
        /// </summary>
        private void StepChanged(ListItem item)
        {
            IsGeneralVisible = (UiStep)item.Value == UiStep.General;
            IsColumnsVisible = (UiStep)item.Value == UiStep.Columns;

            if (IsColumnsVisible && Columns.Count == 0)
            {
                SetupInitialColumns();
            }
        }

        public RelayCommand<ExcelOutputExternalColumn> ColumnSelectionChangedCommand { get; private set; }

        public RelayCommand WorksheetNameDropDownOpened { get; private set; }

        public RelayCommand RowsOrColumnsChangedCommand { get; private set; }

        public RelayCommand NamedRangeDropDownOpened { get; private set; }

        public DataTable PreviewData
        {
            get
            {
                return _previewData;
            }
            set
            {
                _previewData = value;
                RaisePropertyChanged(()=>PreviewData);
            }
        }

        public bool IsShowPreview
        {
            get
            {
                return _isShowPreview;
            }
            // The equality guard prevents a preview reload when the view sets the same value
            // again; turning the preview on loads it immediately.
            set
            {
                if (_isShowPreview == value)
                {
                    return;
                }
                _isShowPreview = value;
                RaisePropertyChanged(() => IsShowPreview);
                RefreshPreview();
            }
        }

        private void ColumnSelectionChanged(ExcelOutputExternalColumn column)
        {
            SelectedColumn = column;
        }

        /// <summary>
        /// General starts at 1, so Columns is 2; the Description attributes hold the display text.
        /// </summary>
        public enum UiStep
        {
            [System.ComponentModel.Description("General")]
            General = 1,

            [System.ComponentModel.Description("Columns")]
            Columns
        }
    }
}
