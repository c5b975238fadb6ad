/*
 * Backs a four-step editor dialog for a file-reading data flow source. It reads the component's
 * custom properties, output columns and external metadata columns into editable view state, and
 * writes them back only when saved. The constructor loads the properties, builds reader settings
 * for the file type, and creates one editor column per external column of output 0. Choosing a
 * file, or opening the Columns step with no columns, rebuilds the column list from the file's
 * headers. Removed columns wait in _deletedColumns so Save can delete their metadata before
 * SaveOutputColumns creates or updates columns on the main output (index 0) and the invalid output
 * (index 1).
 */
namespace GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.ViewModels {
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Linq;
    using System.Collections.ObjectModel;
    using System.Data.OleDb;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Runtime;
    using System.Text;
    using System.Windows.Forms;
    using System.Windows.Input;
    using System.Xml;
    using System.Xml.Linq;
    using System.Xml.Serialization;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using Telerik.Windows.Controls.Data.DataFilter;
    using Telerik.Windows.Data;
    using FileTypeData = GarbeNix.TaskFactory.FileGateway.FileType;
    using GarbeNix.TaskFactory.FileGateway;
    using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
    using GarbeNix.TaskFactory.FileGateway.DataReaders;
    using GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.OutputColumns;
    using GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.Validation.Controls.Helpers;
    using GarbeNix.TaskFactory.CompositeFilterExtensions;

    /// <summary>
    /// View model the dialog binds to. It holds the component metadata it edits and changes that
    /// metadata only through Save, so closing the dialog leaves it untouched.
    /// </summary>
    public class FileGatewaySourceViewModel : TfViewModelBase {

        #region UISteps Enum

        /// <summary>
        /// The steps in the dialog's step list. Numbering starts at 1, so Columns is 2,
        /// FileValidation 3 and RowValidation 4. StepChanged casts a list item's Value back to this
        /// type to pick the visible panel.
        /// </summary>
        public enum UiStep {
            [Description("File Format")]
            FileFormat = 1,
            [Description("Columns")]
            Columns,
            [Description("File Validation")]
            FileValidation,
            [Description("Row Validation")]
            RowValidation,
        }

        #endregion UISteps Enum

        #region Variables

        /// <summary>
        /// The component being edited; Save writes custom properties and both outputs back into it.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly IServiceProvider _serviceProvider;
        private readonly ITfDialogService _dialogService;
        /// <summary>
        /// Built on the first read of UiSteps and reused afterwards.
        /// </summary>
        private List<ListItem> _uiSteps;
        private RelayCommand _closeCommand;
        /// <summary>
        /// After StepChanged runs, exactly one of these four flags is true; the constructor starts
        /// with only the File Format panel visible.
        /// </summary>
        private bool _isFileFormatVisible;
        private bool _isColumnsVisible;
        private bool _isFileValidationVisible;
        private bool _isRowValidationVisible;
        /// <summary>
        /// Holds only a path that existed when it was set; see the FilePath setter.
        /// </summary>
        private string _filePath;
        private FileExternalOutputColumn _selectedColumn;
        /// <summary>
        /// Editor columns dropped by RemoveColumn or replaced by SetupInitialColumns.
        /// RemoveDeletedColumns deletes their external and output columns from both outputs on
        /// save.
        /// </summary>
        private List<FileExternalOutputColumn> _deletedColumns;

        #endregion Variables

        #region Constructor

        /// <summary>
        /// Order matters here. LoadProperties sets FileType, and both the reader settings and the
        /// column class chosen in CreateColumnMappingsFromMetadata depend on it. The first column
        /// is selected when any exist, so the column editor has something to show.
        /// </summary>
        public FileGatewaySourceViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider, ITfDialogService dialogService) {
            _metaData = metaData;
            _serviceProvider = serviceProvider;
            _dialogService = dialogService;
            SaveCommand = new RelayCommand(Save);
            StepChangedCommand = new RelayCommand<ListItem>(StepChanged);
            ChooseFileCommand = new RelayCommand<string>(ChooseFile);
            ColumnSelectionChangedCommand = new RelayCommand<FileExternalOutputColumn>(ColumnSelectionChanged);
            AddColumnCommand = new RelayCommand(AddColumn);
            RemoveColumnCommand = new RelayCommand<FileExternalOutputColumn>(RemoveColumn);
            LoadProperties();
            // Rebuilds the settings object for this file type from the stored serialized string,
            // with string.Empty as the fallback when the property is absent.
            FileFormatSettings = FileGatewayFactory.GetFileReaderSettings(FileType, MetadataHelpers.GetCustomPropertyValueInCollection<string>(_metaData.CustomPropertyCollection, "File Reader Settings", string.Empty));
            Columns = new ObservableCollection<FileExternalOutputColumn>(CreateColumnMappingsFromMetadata(metaData));
            if (Columns.Any()) {
                SelectedColumn = Columns[0];
            }
            _deletedColumns = new List<FileExternalOutputColumn>();
            IsFileFormatVisible = true;
        }

        /// <summary>
        /// Re-hooks every current column so a change to any of its properties raises ColumnsChanged
        /// again. Removing the handler before adding it keeps a column from being subscribed twice
        /// when this runs repeatedly.
        /// </summary>
        private void OnColumnsChanged() {
            foreach (FileExternalOutputColumn column in Columns) {
                column.PropertyChanged -= OnColumnPropertyChanged;
                column.PropertyChanged += OnColumnPropertyChanged;
            }
            if (ColumnsChanged != null) {
                ColumnsChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Any property edit on a single column is reported as a change of the whole column list.
        /// </summary>
        private void OnColumnPropertyChanged(object sender, PropertyChangedEventArgs args) {
            OnColumnsChanged();
        }

        /// <summary>
        /// Each read supplies a fallback used when the property is absent: an empty path, file type
        /// 0, and RD_RedirectRow for invalid rows. A stored path whose file no longer exists is
        /// refused by the FilePath setter, which shows a message and leaves FilePath null.
        /// </summary>
        private void LoadProperties() {
            FilePath = MetadataHelpers.GetCustomPropertyValueInCollection<string>(_metaData.CustomPropertyCollection, "Source File", string.Empty);
            FileType = (FileTypeData)MetadataHelpers.GetCustomPropertyValueInCollection<int>(_metaData.CustomPropertyCollection, "File Type", 0);
            string fileValidationDefinition = MetadataHelpers.GetCustomPropertyValueInCollection<string>(_metaData.CustomPropertyCollection, "File Properties Validation Rules", string.Empty);
            // An empty definition yields an empty collection rather than null, so Validate and
            // Save can call Any and GetXDocument without a null check.
            if (!string.IsNullOrEmpty(fileValidationDefinition)) {
                XDocument fileValidationDocument = XDocument.Load(new StringReader(fileValidationDefinition));
                FilePropertiesValidationRules = FilterDescriptorExtensions.GetFilterDescriptorCollection(fileValidationDocument);
            }
            else {
                FilePropertiesValidationRules = new CompositeFilterDescriptorCollection();
            }
            string rowValidationDefinition = MetadataHelpers.GetCustomPropertyValueInCollection<string>(_metaData.CustomPropertyCollection, "Row Validation Rules", string.Empty);
            if (!string.IsNullOrEmpty(rowValidationDefinition)) {
                XDocument rowValidationDocument = XDocument.Load(new StringReader(rowValidationDefinition));
                RowValidationRules = FilterDescriptorExtensions.GetFilterDescriptorCollection(rowValidationDocument);
            }
            else {
                RowValidationRules = new CompositeFilterDescriptorCollection();
            }
            // Error handling lives on output 0 itself rather than in a custom property, and Save
            // writes it back to the same place.
            ErrorHandlingType = _metaData.OutputCollection[0].ErrorRowDisposition;
            InvalidRowHandlingType = (DTSRowDisposition)MetadataHelpers.GetCustomPropertyValueInCollection<int>(_metaData.CustomPropertyCollection, "Invalid Row Disposition", (int)DTSRowDisposition.RD_RedirectRow);
        }

        /// <summary>
        /// This builds one editor column per external metadata column of the main output (index 0).
        /// An output column is matched by ExternalMetadataColumnID. An invalid-output external
        /// column is matched by name, and its output column by that external column's ID. A column
        /// with no matching output column stays IncludeInOutput = false. If the metadata has fewer than two outputs, the exception is shown and the
        /// columns built so far are returned.
        /// </summary>
        private List<FileExternalOutputColumn> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData) {
            List<FileExternalOutputColumn> columns = new List<FileExternalOutputColumn>();
            try {
                IDTSOutput100 output = metaData.OutputCollection[0];
                IDTSOutput100 invalidOutput = metaData.OutputCollection[1];
                foreach (IDTSExternalMetadataColumn100 externalColumn in output.ExternalMetadataColumnCollection) {
                    IDTSExternalMetadataColumn100 currentExternalColumn = externalColumn;
                    // Null when no main-output column points at this external column, which leaves
                    // the editor column excluded from the output.
                    IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == currentExternalColumn.ID);
                    // The invalid output's external column is matched by Name rather than by ID. Renaming a
                    // column's external name outside this editor therefore breaks the link, and a new
                    // invalid-output column is created on the next save.
                    IDTSExternalMetadataColumn100 invalidExternalColumn = invalidOutput.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(x => x.Name == currentExternalColumn.Name);
                    // If no invalid external column matched by name, there is nothing to look up,
                    // so the invalid lineage ID is left as the new column object has it.
                    IDTSOutputColumn100 invalidOutputColumn = invalidExternalColumn == null ? null : invalidOutput.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == invalidExternalColumn.ID);
                    // The concrete column class follows FileType, so CSV files get a
                    // CsvExternalOutputColumn.
                    FileExternalOutputColumn column = GetOutputColumnType(FileType);
                    column.ExternalColumnId = currentExternalColumn.ID;
                    column.ExternalColumnName = currentExternalColumn.Name;
                    column.DataType = currentExternalColumn.DataType;
                    column.Length = currentExternalColumn.Length;
                    column.CodePage = currentExternalColumn.CodePage;
                    column.Precision = currentExternalColumn.Precision;
                    column.Scale = currentExternalColumn.Scale;
                    // If no invalid column matched, SaveOutputColumns creates one on save,
                    // provided InvalidExternalMetadataColumnId is still 0.
                    if (invalidExternalColumn != null) {
                        column.InvalidExternalMetadataColumnId = invalidExternalColumn.ID;
                    }
                    if (invalidOutputColumn != null) {
                        column.InvalidOutputLineageId = invalidOutputColumn.LineageID;
                    }
                    if (outputColumn != null) {
                        column.IncludeInOutput = true;
                        column.OutputColumnName = outputColumn.Name;
                        column.OutputColumnLineageId = outputColumn.LineageID;
                    }
                    // Per-column settings stored as custom properties on the main-output external
                    // column are read last, after the shared type fields are set.
                    column.LoadProperties(currentExternalColumn.CustomPropertyCollection);
                    columns.Add(column);
                }
            }
            catch (Exception ex) {
                _dialogService.ShowMessage(ex.Message, "An error occurred while creating the column metadata.");
            }
            return columns;
        }

        #endregion Constructor

        #region Properties

        /// <summary>
        /// Never null after construction, because LoadProperties always assigns both rule
        /// collections.
        /// </summary>
        public CompositeFilterDescriptorCollection FilePropertiesValidationRules { get; set; }
        public CompositeFilterDescriptorCollection RowValidationRules { get; set; }
        /// <summary>
        /// Assigned only in the constructor and then changed in place, so bindings keep working
        /// with the same collection instance.
        /// </summary>
        public ObservableCollection<FileExternalOutputColumn> Columns { get; set; }
        /// <summary>
        /// Set once from the stored File Type property. It selects the reader, the settings type,
        /// the column class and the dialog filter.
        /// </summary>
        public FileType FileType { get; set; }

        public bool IsFileFormatVisible {
            get {
                return _isFileFormatVisible;
            }
            set {
                _isFileFormatVisible = value;
                RaisePropertyChanged(() => IsFileFormatVisible);
            }
        }

        public bool IsColumnsVisible {
            get { return _isColumnsVisible; }
            set {
                _isColumnsVisible = value;
                RaisePropertyChanged(() => IsColumnsVisible);
            }
        }

        public bool IsFileValidationVisible {
            get { return _isFileValidationVisible; }
            set {
                _isFileValidationVisible = value;
                RaisePropertyChanged(() => IsFileValidationVisible);
            }
        }

        public bool IsRowValidationVisible {
            get {
                return _isRowValidationVisible;
            }
            set {
                _isRowValidationVisible = value;
                RaisePropertyChanged(() => IsRowValidationVisible);
            }
        }

        public string FilePath {
            get {
                return _filePath;
            }
            set {
                // Null, empty and unchanged values are ignored silently, and a path to a missing
                // file is refused with a message. In both cases the old path is kept and no change
                // notification is raised.
                if (_filePath == value || string.IsNullOrEmpty(value)) {
                    return;
                }
                if (!File.Exists(value)) {
                    _dialogService.ShowMessage(string.Format("File '{0}' not found.", value), "File not found");
                    return;
                }
                _filePath = value;
                RaisePropertyChanged(() => FilePath);
            }
        }

        private List<ListItem> _errorHandlingTypes;
        /// <summary>
        /// Built lazily from the DTSRowDisposition values and cached; InvalidRowHandlingTypes
        /// builds its own separate list the same way.
        /// </summary>
        public List<ListItem> ErrorHandlingTypes {
            get {
                if (_errorHandlingTypes != null) {
                    return _errorHandlingTypes;
                }
                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);
                return _errorHandlingTypes;
            }
        }

        private List<ListItem> _invalidHandlingTypes;
        public List<ListItem> InvalidRowHandlingTypes {
            get {
                if (_invalidHandlingTypes != null) {
                    return _invalidHandlingTypes;
                }
                _invalidHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);
                return _invalidHandlingTypes;
            }
        }

        private DTSRowDisposition _invalidRowHandlingType;
        /// <summary>
        /// Written to the Invalid Row Disposition custom property on save.
        /// </summary>
        public DTSRowDisposition InvalidRowHandlingType {
            get {
                return _invalidRowHandlingType;
            }
            set {
                _invalidRowHandlingType = value;
                RaisePropertyChanged(() => InvalidRowHandlingType);
            }
        }

        private DTSRowDisposition _errorHandlingType;
        /// <summary>
        /// Mirrors ErrorRowDisposition of output 0; Save writes it back there.
        /// </summary>
        public DTSRowDisposition ErrorHandlingType {
            get {
                return _errorHandlingType;
            }
            set {
                _errorHandlingType = value;
                RaisePropertyChanged(() => ErrorHandlingType);
            }
        }

        /// <summary>
        /// Each item's Value is a UiStep, which StepChanged relies on when it casts the value back.
        /// </summary>
        public List<ListItem> UiSteps {
            get {
                if (_uiSteps != null) {
                    return _uiSteps;
                }
                _uiSteps = new List<ListItem> {
                    new ListItem("File Format", UiStep.FileFormat),
                    new ListItem("Columns", UiStep.Columns),
                    new ListItem("File Validation", UiStep.FileValidation),
                    new ListItem("Row Validation", UiStep.RowValidation)
                };
                return _uiSteps;
            }
        }

        /// <summary>
        /// Reader settings whose concrete type depends on FileType. They are serialized with
        /// XmlSerializer on save and passed to the file reader when columns are read from the file.
        /// </summary>
        public object FileFormatSettings { get; set; }

        /// <summary>
        /// Also set by ColumnSelectionChanged, AddColumn and RemoveColumn.
        /// </summary>
        public FileExternalOutputColumn SelectedColumn {
            get {
                return _selectedColumn;
            }
            set {
                _selectedColumn = value;
                RaisePropertyChanged(() => SelectedColumn);
            }
        }

        #endregion Properties

        #region Commands

        /// <summary>
        /// Raised by Close and at the end of a successful Save, so the view can close the dialog.
        /// </summary>
        public event EventHandler RequestClose;

        public RelayCommand<string> ChooseFileCommand { get; private set; }

        /// <summary>
        /// A cancelled dialog changes nothing. Otherwise the path is stored and the columns are
        /// rebuilt from the file's headers, which moves the current columns into _deletedColumns.
        /// If the chosen file does not exist, the setter refuses it and SetupInitialColumns returns
        /// without touching the columns.
        /// </summary>
        public void ChooseFile(string currentPath) {
            string file = ChooseFilePath(currentPath);
            if (file == null) {
                return;
            }
            FilePath = file;
            SetupInitialColumns(file);
        }

        /// <summary>
        /// If the dialog is cancelled, null is returned and nothing changes. The dialog opens in
        /// the current file's folder, or in the Personal folder when no path has been set yet.
        /// </summary>
        private string ChooseFilePath(string currentPath, bool checkIfFileExists = true) {
            string defaultPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            if (!string.IsNullOrEmpty(currentPath)) {
                defaultPath = Path.GetDirectoryName(currentPath);
            }
            // The third argument asks the dialog to require an existing file, which is this
            // method's default.
            string file = _dialogService.OpenFileDialog(GetFileDialogFilter(), defaultPath, checkIfFileExists);
            if (string.IsNullOrEmpty(file)) {
                return null;
            }

            return file;
        }

        /// <summary>
        /// Both filters accept every file; only the label differs between CSV and other file types.
        /// </summary>
        private string GetFileDialogFilter() {
            switch (FileType) {
                case FileTypeData.Csv:
                    return "CSV Files (*.*)|*.*";
            }
            return "Any Files (*.*)|*.*";
        }

        /// <summary>
        /// Existing columns are cleared only once the file is confirmed to exist, and they are
        /// added to _deletedColumns so that their metadata is removed on save by
        /// RemoveDeletedColumns. Each header becomes a DT_WSTR column of length
        /// 50. Carriage returns are stripped so that CRLF line endings do not leak into the last
        /// header name.
        /// </summary>
        private void SetupInitialColumns(string file) {
            try {
                if (!File.Exists(file)) {
                    return;
                }
                // Current columns go to the deleted list before the clear, so their saved metadata
                // is removed on save even if new columns reuse the same names.
                _deletedColumns.AddRange(Columns);
                Columns.Clear();
                // The reader opens FilePath, which ChooseFile has just set, with the current
                // format settings, so header detection follows whatever the File Format step
                // configured.
                using (IFileReader reader = FileGatewayFactory.GetFileReader(FileType, FilePath, FileFormatSettings)) {
                    // Because the list was cleared first, CSV columns get Index 0, 1, 2 in header
                    // order. A last header read as 'Name\r' becomes 'Name'. Each new column keeps
                    // ID 0, so Save creates its metadata.
                    foreach (string columnHeackName in reader.GetColumnHeaderNames) {
                        FileExternalOutputColumn column = GetNewColumnDefinition(FileType);
                        column.ExternalColumnName = columnHeackName.Replace("\r", "");
                        column.OutputColumnName = columnHeackName.Replace("\r", "");
                        column.DataType = DataType.DT_WSTR;
                        column.Length = 50;
                        Columns.Add(column);
                    }
                }
                // Raised once, after all headers are added, rather than once per column.
                OnColumnsChanged();
            }
            catch (Exception ex) {
                // If the reader fails, the list holds whatever was built so far, and the old
                // columns have already been moved to the deleted list.
                _dialogService.ShowMessage(string.Format("An error occurred while trying to setup the columns from the file. Ensure that the File Format is setup correctly. Error was '{0}'", ex.Message), "Error setting up columns.");
            }
        }

        #region CloseCommand

        public ICommand CloseCommand {
            // Created on first use; CanClose always allows closing.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public RelayCommand SaveCommand { get; private set; }

        /// <summary>
        /// Nothing is written when Validate returns messages. Deleted columns are removed before
        /// SaveOutputColumns runs, then the custom properties and the error disposition are
        /// written, and RequestClose is raised last. A failure partway through shows a message and
        /// leaves whatever was already written in place.
        /// </summary>
        private void Save() {
            try {
                string validationResult = Validate();
                if (!string.IsNullOrEmpty(validationResult)) {
                    _dialogService.ShowMessage(validationResult, "Validation failed.");
                    return;
                }
                RemoveDeletedColumns();
                SaveOutputColumns();

                _metaData.CustomPropertyCollection["Source File"].Value = FilePath;
                // Stored as an XML string, which FileGatewayFactory.GetFileReaderSettings reads
                // back in the constructor.
                _metaData.CustomPropertyCollection["File Reader Settings"].Value = SerializeFileReaderSettings(FileType, FileFormatSettings);

                // Rule collections are stored as XML text, and LoadProperties parses them back
                // with XDocument.Load.
                XDocument fileValidationDefinition = FilePropertiesValidationRules.GetXDocument();
                _metaData.CustomPropertyCollection["File Properties Validation Rules"].Value = fileValidationDefinition.ToString();

                XDocument rowValidationDefinition = RowValidationRules.GetXDocument();
                _metaData.CustomPropertyCollection["Row Validation Rules"].Value = rowValidationDefinition.ToString();

                _metaData.CustomPropertyCollection["Invalid Row Disposition"].Value = InvalidRowHandlingType;
                _metaData.OutputCollection[0].ErrorRowDisposition = ErrorHandlingType;

                RequestClose.Invoke(this, EventArgs.Empty);
            }
            catch (Exception ex) {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not save. Error was '{0}'", ex.Message), "Error saving.");
            }
        }

        /// <summary>
        /// For each deleted editor column, removes its external column and its output column from
        /// both the main and the invalid output. The columns are found by the IDs recorded when the
        /// editor column was loaded or last saved.
        /// </summary>
        private void RemoveDeletedColumns() {
            IDTSOutput100 output = _metaData.OutputCollection[0];
            IDTSOutput100 invalidOutput = _metaData.OutputCollection[1];
            foreach (FileExternalOutputColumn column in _deletedColumns) {
                RemoveExternalColumn(output.ExternalMetadataColumnCollection, column.ExternalColumnId);
                RemoveExternalColumn(invalidOutput.ExternalMetadataColumnCollection, column.InvalidExternalMetadataColumnId);
                RemoveColumnFromOutput(output, column.OutputColumnLineageId);
                RemoveColumnFromOutput(invalidOutput, column.InvalidOutputLineageId);
            }
        }

        /// <summary>
        /// An ID of 0 means the column never got an external metadata column, so there is nothing
        /// to remove. A failing removal, such as for an ID that is already gone, is ignored.
        /// </summary>
        private static void RemoveExternalColumn(IDTSExternalMetadataColumnCollection100 externalMetadataColumnCollection, int externalColumnId) {
            if (externalColumnId == 0) {
                return;
            }
            try {
                externalMetadataColumnCollection.RemoveObjectByID(externalColumnId);
            }
            catch {
            }
        }

        /// <summary>
        /// First unlinks every existing output column in both outputs. Then, for each editor
        /// column, it creates an external column on each output when the stored ID is 0 and updates
        /// the existing one otherwise. Included columns get an output column on both outputs,
        /// linked back to those external columns; excluded columns have their output columns
        /// removed. Output columns that no editor column relinks keep ExternalMetadataColumnID 0.
        /// </summary>
        private void SaveOutputColumns() {
            IDTSOutput100 output = _metaData.OutputCollection[0];
            IDTSOutput100 invalidOutput = _metaData.OutputCollection[1];
            foreach (IDTSOutputColumn100 existingOutputColumn in output.OutputColumnCollection) {
                existingOutputColumn.ExternalMetadataColumnID = 0;
            }
            foreach (IDTSOutputColumn100 existingInvalidOutputColumn in invalidOutput.OutputColumnCollection) {
                existingInvalidOutputColumn.ExternalMetadataColumnID = 0;
            }
            //Go through columns. 
            foreach (FileExternalOutputColumn fileExColumn in Columns) {
                IDTSExternalMetadataColumn100 externalColumn;
                if (fileExColumn.ExternalColumnId == 0) {
                    externalColumn = CreateExternalMetaDataColumn(output, fileExColumn);
                    // The new ID is written back because the output column link made further down
                    // reads it from the editor column.
                    fileExColumn.ExternalColumnId = externalColumn.ID;
                }
                else {
                    externalColumn = output.ExternalMetadataColumnCollection.GetObjectByID(fileExColumn.ExternalColumnId);
                    UpdateExternalColumnProperties(externalColumn, fileExColumn);
                }
                if (fileExColumn.InvalidExternalMetadataColumnId == 0) {
                    IDTSExternalMetadataColumn100 externalInvalidColumn = CreateExternalMetaDataColumn(invalidOutput, fileExColumn);
                    // Stored for the same reason, since the invalid output column is linked by
                    // this ID further down.
                    fileExColumn.InvalidExternalMetadataColumnId = externalInvalidColumn.ID;
                }
                else {
                    IDTSExternalMetadataColumn100 externalInvalidColumn = invalidOutput.ExternalMetadataColumnCollection.GetObjectByID(fileExColumn.InvalidExternalMetadataColumnId);
                    UpdateExternalColumnProperties(externalInvalidColumn, fileExColumn);
                }
                // Per-column custom properties are saved on the main output's external column
                // only, which is where CreateColumnMappingsFromMetadata reads them from.
                fileExColumn.SaveProperties(externalColumn.CustomPropertyCollection);
                
                if (fileExColumn.IncludeInOutput) {
                    // When no column has the stored lineage ID, SaveOutputColumn creates one. The
                    // invalid output gets its own column with the same name and type.
                    IDTSOutputColumn100 outputColumn = SaveOutputColumn(output, fileExColumn, fileExColumn.OutputColumnLineageId);
                    outputColumn.ExternalMetadataColumnID = fileExColumn.ExternalColumnId;

                    IDTSOutputColumn100 invalidOutputColumn = SaveOutputColumn(invalidOutput, fileExColumn, fileExColumn.InvalidOutputLineageId);
                    invalidOutputColumn.ExternalMetadataColumnID = fileExColumn.InvalidExternalMetadataColumnId;
                }
                else {
                    // Excluding a column removes its output columns but keeps its external columns
                    // on both outputs.
                    RemoveColumnFromOutput(output, fileExColumn.OutputColumnLineageId);
                    RemoveColumnFromOutput(invalidOutput, fileExColumn.InvalidOutputLineageId);
                }
            }
        }

        /// <summary>
        /// The main and invalid external columns both receive the same name, which keeps the
        /// name-based match in CreateColumnMappingsFromMetadata working on the next load.
        /// </summary>
        private void UpdateExternalColumnProperties(IDTSExternalMetadataColumn100 externalColumn, FileExternalOutputColumn fileExColumn) {
            externalColumn.DataType = fileExColumn.DataType;
            externalColumn.Length = fileExColumn.Length;
            externalColumn.CodePage = fileExColumn.CodePage;
            externalColumn.Scale = fileExColumn.Scale;
            externalColumn.Precision = fileExColumn.Precision;
            externalColumn.Name = fileExColumn.ExternalColumnName;
        }

        /// <summary>
        /// Copies the same fields as UpdateExternalColumnProperties onto a new external column of
        /// the given output.
        /// </summary>
        private static IDTSExternalMetadataColumn100 CreateExternalMetaDataColumn(IDTSOutput100 output, FileExternalOutputColumn fileExColumn) {
            IDTSExternalMetadataColumn100 externalColumn = output.ExternalMetadataColumnCollection.New();
            externalColumn.DataType = fileExColumn.DataType;
            externalColumn.Length = fileExColumn.Length;
            externalColumn.CodePage = fileExColumn.CodePage;
            externalColumn.Scale = fileExColumn.Scale;
            externalColumn.Precision = fileExColumn.Precision;
            externalColumn.Name = fileExColumn.ExternalColumnName;
            return externalColumn;
        }

        /// <summary>
        /// Removes the output column whose lineage ID equals the editor column's invalid-output
        /// lineage ID; a failed lookup or removal is ignored.
        /// </summary>
        private static void RemoveInvalidOutputColumnFromOutput(IDTSOutput100 output, FileExternalOutputColumn fileExColumn) {
            try {
                var outputColumn = output.OutputColumnCollection.GetOutputColumnByLineageID(fileExColumn.InvalidOutputLineageId);
                if (outputColumn != null) {
                    output.OutputColumnCollection.RemoveObjectByID(outputColumn.ID);
                }
            }
            catch {
            }
        }

        /// <summary>
        /// Looks the column up by lineage ID and creates a new one when the lookup throws. Either
        /// way, its name and data type properties are then set from the editor column.
        /// </summary>
        private static IDTSOutputColumn100 SaveOutputColumn(IDTSOutput100 output, FileExternalOutputColumn fileExColumn, int lineageId) {
            IDTSOutputColumn100 outputColumn = null;
            try {
                outputColumn = output.OutputColumnCollection.GetOutputColumnByLineageID(lineageId);
            }
            catch {
                outputColumn = output.OutputColumnCollection.New();
            }
            outputColumn.Name = fileExColumn.OutputColumnName;
            outputColumn.SetDataTypeProperties(fileExColumn.DataType, fileExColumn.Length, fileExColumn.Precision, fileExColumn.Scale, fileExColumn.CodePage);
            
            return outputColumn;
        }

        /// <summary>
        /// Any failure, including no column with that lineage ID, is swallowed, so a call for a
        /// column that was never saved removes nothing.
        /// </summary>
        private static void RemoveColumnFromOutput(IDTSOutput100 output, int lineageId) {
            try {
                IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetOutputColumnByLineageID(lineageId);
                if (outputColumn != null) {
                    output.OutputColumnCollection.RemoveObjectByID(outputColumn.ID);
                }
            }
            catch {
            }
        }

        /// <summary>
        /// Deserializes a stored column definition list as CsvColumnDefinition for CSV files and as
        /// the base ColumnDefinition otherwise.
        /// </summary>
        private IEnumerable<ColumnDefinition> GetSourceColumns(FileType fileType, string sourceFileColumnDefinitions) {
            switch (fileType) {
                case FileTypeData.Csv:
                    return ListToXmlSerializer.DeserializeListObject<CsvColumnDefinition>(sourceFileColumnDefinitions);
            }
            return ListToXmlSerializer.DeserializeListObject<ColumnDefinition>(sourceFileColumnDefinitions);
        }

        /// <summary>
        /// Serializes the settings with an XmlSerializer for this file type's settings type into a
        /// UTF-8 memory buffer, then decodes the buffer back into a string.
        /// </summary>
        private static string SerializeFileReaderSettings(FileType fileType, object fileFormatSettings) {
            var ms = new MemoryStream();
            XmlSerializer xmlSer = new XmlSerializer(FileGatewayFactory.GetFileReaderSettingsType(fileType));
            XmlTextWriter writer = new XmlTextWriter(ms, Encoding.UTF8);
            xmlSer.Serialize(writer, fileFormatSettings);
            ms = (MemoryStream)writer.BaseStream;
            return new UTF8Encoding().GetString(ms.ToArray());
        }

        /// <summary>
        /// Returns an empty string when everything is valid. Otherwise it returns one line per
        /// problem, each ending in a newline, followed by whatever ValidateOutputColumns reports.
        /// Example: no path and no rules gives two lines before the column checks.
        /// </summary>
        private string Validate() {
            string result = string.Empty;
            if (string.IsNullOrEmpty(FilePath)) {
                result += "A file to validate be chosen.\n";
            }
            if (Columns.Count == 0) {
                result += "You must define at least one column.\n";
            }
            if (!FilePropertiesValidationRules.Any() && !RowValidationRules.Any()) {
                result += "You must define at least one file validation or row validation rule.\n";
            }

            result += ValidateOutputColumns(Columns);

            return result;
        }

        #region ColumnsChanged

        /// <summary>
        /// Raised by OnColumnsChanged after the list changes and after any column property changes.
        /// </summary>
        public event Action<object, EventArgs> ColumnsChanged;

        #endregion ColumnsChanged

        public virtual void Close() {
            if (RequestClose != null) {
                RequestClose(this, EventArgs.Empty);
            }
        }

        public virtual bool CanClose() {
            return true;
        }

        #endregion CloseCommand

        #region StepChangedCommand

        public RelayCommand<ListItem> StepChangedCommand { get; private set; }

        /// <summary>
        /// Shows only the panel for the chosen step. Opening the Columns step with an empty list
        /// and a set path reads the columns from the file, so a saved path without columns is
        /// filled in the first time that step opens.
        /// </summary>
        private void StepChanged(ListItem item) {
            UiStep step = (UiStep)item.Value;
            IsFileFormatVisible = (step == UiStep.FileFormat);
            IsColumnsVisible = (step == UiStep.Columns);
            IsRowValidationVisible = (step == UiStep.RowValidation);
            IsFileValidationVisible = (step == UiStep.FileValidation);
            if (IsColumnsVisible && Columns.Count == 0 && !string.IsNullOrEmpty(FilePath)) {
                SetupInitialColumns(FilePath);
            }
        }

        #endregion StepChangedCommand

        #region ColumnSelectionChangedCommand

        public RelayCommand<FileExternalOutputColumn> ColumnSelectionChangedCommand { get; private set; }

        private void ColumnSelectionChanged(FileExternalOutputColumn column) {
            SelectedColumn = column;
        }

        #endregion ColumnSelectionChangedCommand

        #region AddColumnCommand

        public RelayCommand AddColumnCommand { get; private set; }

        #endregion AddColumnCommand

        #region RemoveColumnCommand

        public RelayCommand<FileExternalOutputColumn> RemoveColumnCommand { get; private set; }

        #endregion RemoveColumnCommand

        #endregion Commands

        /// <summary>
        /// Offers each public instance property of this FileType's file-properties type as a field
        /// the file validation rule editor can filter on.
        /// </summary>
        public IEnumerable<ItemPropertyDefinition> FilePropertiesFilters {
            get {
                return FileGatewayFactory.GetFilePropertiesType(FileType).GetProperties(BindingFlags.Public | BindingFlags.Instance).Select(t => new ItemPropertyDefinition(t.Name, t.PropertyType));
            }
        }

        /// <summary>
        /// Yields one filter field per column, named by its trimmed external name and typed through
        /// the buffer-to-record type mapping. DT_WSTR and DT_STR columns also get an int field
        /// named '&lt;name&gt;_Length'. Example: a DT_WSTR column ' City ' yields 'City' and
        /// 'City_Length'. The fields are recomputed on each read, so they follow the current
        /// Columns.
        /// </summary>
        public IEnumerable<ItemPropertyDefinition> ColumnFilters {
            get {
                foreach (FileExternalOutputColumn column in Columns) {
                    yield return new ItemPropertyDefinition(column.ExternalColumnName.Trim(), GarbeNix.TaskFactory.Common.BufferTypeToDataRecordType(column.DataType));
                    if (column.DataType == DataType.DT_WSTR || column.DataType == DataType.DT_STR) {
                        yield return new ItemPropertyDefinition(string.Format("{0}_Length", column.ExternalColumnName.Trim()), typeof(int));
                    }
                }
            }
        }

        /// <summary>
        /// The new column is appended, announced through ColumnsChanged, and selected for editing.
        /// </summary>
        private void AddColumn() {
            FileExternalOutputColumn newColumn = GetNewColumnDefinition(FileType);
            Columns.Add(newColumn);
            OnColumnsChanged();
            SelectedColumn = newColumn;
        }

        /// <summary>
        /// New columns start with ID 0 so Save creates their metadata; they are included in the
        /// output and default to DT_WSTR with length 255. Only the CSV class sets Index, using the
        /// current column count, which is the position of a column appended at the end.
        /// </summary>
        private FileExternalOutputColumn GetNewColumnDefinition(FileType type) {
            switch (type) {
                case FileTypeData.Csv:
                    return new CsvExternalOutputColumn {
                        Index = Columns.Count,
                        IncludeInOutput = true,
                        ExternalColumnId = 0,
                        ExternalColumnName = "New Column",
                        OutputColumnName = "New Column",
                        DataType = DataType.DT_WSTR,
                        Length = 255
                    };
            }
            return new FileExternalOutputColumn {
                ExternalColumnName = "New Column",
                IncludeInOutput = true,
                ExternalColumnId = 0,
                OutputColumnName = "New Column",
                DataType = DataType.DT_WSTR,
                Length = 255
            };
        }

        /// <summary>
        /// Returns an empty column of the class for this file type, which
        /// CreateColumnMappingsFromMetadata then fills in.
        /// </summary>
        private FileExternalOutputColumn GetOutputColumnType(FileType type) {
            switch (type) {
                case FileTypeData.Csv:
                    return new CsvExternalOutputColumn();
            }
            return new FileExternalOutputColumn();
        }

        /// <summary>
        /// A null column is ignored. On confirmation the column goes to _deletedColumns, so its
        /// metadata is removed on save. Whatever the answer, the first remaining column is then
        /// selected if any are left.
        /// </summary>
        private void RemoveColumn(FileExternalOutputColumn column) {
            if (column == null) {
                return;
            }
            if (_dialogService.ShowMessage("Are you sure you want to remove this column?", "Remove Column?", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes) {
                _deletedColumns.Add(column);
                Columns.Remove(column);
                OnColumnsChanged();
            }

            if (Columns.Count == 0) {
                return;
            }

            SelectedColumn = Columns[0];
        }
    }
}
