/*
 * Backs the editing dialog of a file-reading SSIS data flow source. It loads the component's
 * custom properties, its two outputs and their external metadata columns into bindable state, and
 * lets the user move through four panels to pick a file, build or edit columns and define
 * file-level and row-level filter rules. On save it writes all of this back to the metadata.
 * Output 0 is treated as the main output and output 1 as the invalid-row output; each
 * FileExternalOutputColumn carries IDs for both, so edits and deletions are mirrored across the
 * two. Deleted columns are queued and leave the metadata only when Save passes validation.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.OutputColumns;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.DataReaders;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Input;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using Telerik.Windows.Controls.Data.DataFilter;
using Telerik.Windows.Data;

namespace GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.ViewModels
{
    /// <summary>
    /// Holds the editing state in view-model properties and commands; the component metadata is
    /// only read until Save writes it back.
    /// </summary>
    public class FileGatewaySourceViewModel : TfViewModelBase
    {
        /// <summary>
        /// Values start at 1 and are carried as ListItem values in UiSteps; StepChanged casts them
        /// back to choose the visible panel.
        /// </summary>
        public enum UiStep
        {
            [Description("File Format")]
            FileFormat = 1,
            [Description("Columns")]
            Columns,
            [Description("File Validation")]
            FileValidation,
            [Description("Row Validation")]
            RowValidation
        }

        /// <summary>
        /// Read by the constructor and written by Save; the code indexes OutputCollection[0] as the
        /// main output and OutputCollection[1] as the invalid-row output.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// Message boxes, the remove confirmation and the file-open dialog all go through this
        /// service.
        /// </summary>
        private readonly ITfDialogService _dialogService;
        private List<ListItem> _uiSteps;
        private RelayCommand _closeCommand;
        private bool _isFileFormatVisible;
        private bool _isColumnsVisible;
        private bool _isFileValidationVisible;
        private bool _isRowValidationVisible;
        private string _filePath;
        private FileExternalOutputColumn _selectedColumn;
        /// <summary>
        /// Columns dropped from the list, one at a time or all at once when headers are reloaded;
        /// RemoveDeletedColumns uses their stored IDs to delete metadata on save.
        /// </summary>
        private List<FileExternalOutputColumn> _deletedColumns;
        private List<ListItem> _errorHandlingTypes;
        private List<ListItem> _invalidHandlingTypes;
        /// <summary>
        /// Kept in a custom property, while _errorHandlingType lives on the main output's
        /// ErrorRowDisposition.
        /// </summary>
        private DTSRowDisposition _invalidRowHandlingType;
        private DTSRowDisposition _errorHandlingType;

        /// <summary>
        /// Raised by Close and at the end of a successful Save.
        /// </summary>
        public event EventHandler RequestClose;

        /// <summary>
        /// Loaded from and saved as XML text in the "File Properties Validation Rules" custom
        /// property; LoadProperties leaves it non-null.
        /// </summary>
        public CompositeFilterDescriptorCollection FilePropertiesValidationRules { get; set; }
        public CompositeFilterDescriptorCollection RowValidationRules { get; set; }
        public ObservableCollection<FileExternalOutputColumn> Columns { get; set; }
        /// <summary>
        /// Taken from the "File Type" custom property, default Csv; it selects the reader, the
        /// settings type, the dialog filter and the column class.
        /// </summary>
        public FileType FileType { get; set; }
        public bool IsFileFormatVisible
        {
            get { return _isFileFormatVisible; }
            set
            {
                _isFileFormatVisible = value;
                RaisePropertyChanged(() => IsFileFormatVisible);
            }
        }
        public bool IsColumnsVisible
        {
            get { return _isColumnsVisible; }
            set
            {
                _isColumnsVisible = value;
                RaisePropertyChanged(() => IsColumnsVisible);
            }
        }
        public bool IsFileValidationVisible
        {
            get { return _isFileValidationVisible; }
            set
            {
                _isFileValidationVisible = value;
                RaisePropertyChanged(() => IsFileValidationVisible);
            }
        }
        public bool IsRowValidationVisible
        {
            get { return _isRowValidationVisible; }
            set
            {
                _isRowValidationVisible = value;
                RaisePropertyChanged(() => IsRowValidationVisible);
            }
        }
        /// <summary>
        /// Ignores unchanged, null or empty values, and rejects a path to a missing file with a
        /// message while keeping the old path. LoadProperties goes through this setter, so a stored
        /// path whose file is gone shows the message while the dialog opens and FilePath stays
        /// null.
        /// </summary>
        public string FilePath
        {
            get { return _filePath; }
            set
            {
                if (_filePath == value || string.IsNullOrEmpty(value)) { return; }

                if (!File.Exists(value))
                {
                    _dialogService.ShowMessage(string.Format("File '{0}' not found.", value), "File not found");
                    return;
                }

                _filePath = value;
                RaisePropertyChanged(() => FilePath);
            }
        }
        /// <summary>
        /// Built from the DTSRowDisposition enum on first read and cached; InvalidRowHandlingTypes
        /// builds its own separate list the same way.
        /// </summary>
        public List<ListItem> ErrorHandlingTypes
        {
            get
            {
                if (_errorHandlingTypes != null)
                    return _errorHandlingTypes;

                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);

                return _errorHandlingTypes;
            }
        }
        public List<ListItem> InvalidRowHandlingTypes
        {
            get
            {
                if (_invalidHandlingTypes != null)
                    return _invalidHandlingTypes;

                _invalidHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);

                return _invalidHandlingTypes;
            }
        }
        public DTSRowDisposition InvalidRowHandlingType
        {
            get { return _invalidRowHandlingType; }
            set
            {
                _invalidRowHandlingType = value;
                RaisePropertyChanged(() => InvalidRowHandlingType);
            }
        }
        public DTSRowDisposition ErrorHandlingType
        {
            get { return _errorHandlingType; }
            set
            {
                _errorHandlingType = value;
                RaisePropertyChanged(() => ErrorHandlingType);
            }
        }
        /// <summary>
        /// Built once; each ListItem value is the UiStep that StepChangedCommand hands back to
        /// StepChanged.
        /// </summary>
        public List<ListItem> UiSteps
        {
            get
            {
                return _uiSteps ?? (_uiSteps = new List<ListItem>
                    {
                        new ListItem("File Format", UiStep.FileFormat),
                        new ListItem("Columns", UiStep.Columns),
                        new ListItem("File Validation", UiStep.FileValidation),
                        new ListItem("Row Validation", UiStep.RowValidation)
                    });
            }
        }
        /// <summary>
        /// Typed only as object; its concrete class comes from FileGatewayFactory for the current
        /// FileType, and SerializeFileReaderSettings serializes it with that same type.
        /// </summary>
        public object FileFormatSettings { get; set; }
        public FileExternalOutputColumn SelectedColumn
        {
            get { return _selectedColumn; }
            set
            {
                _selectedColumn = value;
                RaisePropertyChanged(() => SelectedColumn);
            }
        }
        public RelayCommand<string> ChooseFileCommand { get; private set; }

        /// <summary>
        /// Raised by OnColumnsChanged after the column list changes or any hooked column raises
        /// PropertyChanged.
        /// </summary>
        public event Action<object, EventArgs> ColumnsChanged;

        public FileGatewaySourceViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider, ITfDialogService dialogService)
        {
            _metaData = metaData;
            _serviceProvider = serviceProvider;
            _dialogService = dialogService;

            SaveCommand = new RelayCommand(Save);
            StepChangedCommand = new RelayCommand<ListItem>(StepChanged);
            ChooseFileCommand = new RelayCommand<string>(ChooseFile);
            ColumnSelectionChangedCommand = new RelayCommand<FileExternalOutputColumn>(ColumnSelectionChanged);
            AddColumnCommand = new RelayCommand(AddColumn);
            RemoveColumnCommand = new RelayCommand<FileExternalOutputColumn>(RemoveColumn);

            // LoadProperties must come first: it sets FileType, which the next two statements use
            // to pick the settings class and the column class.
            LoadProperties();

            FileFormatSettings = FileGatewayFactory.GetFileReaderSettings(FileType, MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "File Reader Settings", string.Empty));
            // Columns are rebuilt from the metadata on every open; if that fails, the list holds
            // whatever was built before the error.
            Columns = new ObservableCollection<FileExternalOutputColumn>(
                CreateColumnMappingsFromMetadata(metaData));

            // Preselects the first column for the detail panel; with no columns SelectedColumn
            // stays null.
            if (Columns.Any())
            {
                SelectedColumn = Columns[0];
            }

            // Created after the columns load, so nothing is queued for deletion when the dialog
            // opens.
            _deletedColumns = new List<FileExternalOutputColumn>();

            // The dialog opens on the File Format panel; the other three flags keep their default
            // false.
            IsFileFormatVisible = true;
        }

        /// <summary>
        /// The handler is removed before it is added so each column in the list holds one
        /// subscription however often this runs. Columns loaded in the constructor are hooked only
        /// once this first runs, after an add, remove or header reload.
        /// </summary>
        private void OnColumnsChanged()
        {
            foreach (var col in Columns)
            {
                col.PropertyChanged -= OnColumnPropertyChanged;
                col.PropertyChanged += OnColumnPropertyChanged;
            }
            if (ColumnsChanged != null)
            {
                ColumnsChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// A property change on any hooked column rehooks the whole list and raises ColumnsChanged
        /// again.
        /// </summary>
        private void OnColumnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            OnColumnsChanged();
        }

        /// <summary>
        /// Reads the custom properties with defaults: empty path, Csv, empty rule collections when
        /// the stored XML text is empty, and RD_RedirectRow for invalid rows. The error disposition
        /// is read from output 0 instead.
        /// </summary>
        private void LoadProperties()
        {
            FilePath = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Source File", string.Empty);
            FileType = (FileType)MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "File Type", (int)FileType.Csv);

            var filePropertiesRules = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "File Properties Validation Rules", string.Empty);
            if (!string.IsNullOrEmpty(filePropertiesRules))
            {
                // Stored rule text is parsed as XML and turned back into filter descriptors; this
                // runs outside any try, so malformed XML throws out of the constructor.
                var xml = XDocument.Load(new StringReader(filePropertiesRules));
                FilePropertiesValidationRules = xml.GetFilterDescriptorCollection();
            }
            else
            {
                FilePropertiesValidationRules = new CompositeFilterDescriptorCollection();
            }

            var rowRules = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Row Validation Rules", string.Empty);
            if (!string.IsNullOrEmpty(rowRules))
            {
                var xml = XDocument.Load(new StringReader(rowRules));
                RowValidationRules = xml.GetFilterDescriptorCollection();
            }
            else
            {
                RowValidationRules = new CompositeFilterDescriptorCollection();
            }

            ErrorHandlingType = _metaData.OutputCollection[0].ErrorRowDisposition;
            InvalidRowHandlingType = (DTSRowDisposition)MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Invalid Row Disposition", (int)DTSRowDisposition.RD_RedirectRow);
        }

        /// <summary>
        /// Main-output columns are matched to their external column by ExternalMetadataColumnID.
        /// Invalid-output external columns are matched by name, and their output columns by that
        /// external column's ID. Any failure, including fewer than two outputs, shows a message and
        /// returns the columns built so far.
        /// </summary>
        private List<FileExternalOutputColumn> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData)
        {
            var columns = new List<FileExternalOutputColumn>();

            try
            {
                IDTSOutput100 output = metaData.OutputCollection[0];
                IDTSOutput100 outputTwo = metaData.OutputCollection[1];

                foreach (IDTSExternalMetadataColumn100 column in output.ExternalMetadataColumnCollection)
                {
                    // Null when the external column has no linked output column in the main
                    // output; IncludeInOutput is then not set to true here.
                    var mapping = output.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == column.ID);
                    // Matched by name, so if several invalid-output external columns share a name,
                    // the first one is used.
                    IDTSExternalMetadataColumn100 invalidExternalColumn = outputTwo.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(x => x.Name == column.Name);
                    IDTSOutputColumn100 invalidOutputColumn = invalidExternalColumn == null ? null : outputTwo.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == invalidExternalColumn.ID);

                    // The concrete class depends on FileType, so CSV sources get
                    // CsvExternalOutputColumn.
                    FileExternalOutputColumn outputColumn = GetOutputColumnType(FileType);
                    outputColumn.ExternalColumnId = column.ID;
                    outputColumn.ExternalColumnName = column.Name;
                    outputColumn.DataType = column.DataType;
                    outputColumn.Length = column.Length;
                    outputColumn.CodePage = column.CodePage;
                    outputColumn.Precision = column.Precision;
                    outputColumn.Scale = column.Scale;

                    if (invalidExternalColumn != null)
                    {
                        outputColumn.InvalidExternalMetadataColumnId = invalidExternalColumn.ID;
                    }

                    if (invalidOutputColumn != null)
                    {
                        outputColumn.InvalidOutputLineageId = invalidOutputColumn.LineageID;
                    }

                    if (mapping != null)
                    {
                        outputColumn.IncludeInOutput = true;
                        outputColumn.OutputColumnName = mapping.Name;
                        outputColumn.OutputColumnLineageId = mapping.LineageID;
                    }

                    // Column-specific settings come from the main-output external column's custom
                    // properties, the same collection SaveOutputColumns writes them to.
                    outputColumn.LoadProperties(column.CustomPropertyCollection);
                    columns.Add(outputColumn);
                }

            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(ex.Message, "An error occurred while creating the column metadata.");
            }

            return columns;
        }

        public ICommand CloseCommand
        {
            // Created on first read; CanClose returns true here, so the command stays enabled
            // unless a subclass overrides CanClose.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }
        public RelayCommand SaveCommand { get; private set; }

        public void ChooseFile(string currentPath)
        {
            var file = ChooseFilePath(currentPath);
            // When the dialog is cancelled, ChooseFilePath returns null and the columns are kept.
            if (file == null)
                return;
            FilePath = file;
            SetupInitialColumns(file);
        }

        private string ChooseFilePath(string currentPath, bool checkIfFileExists = true)
        {
            // Starts in the user's documents folder unless a current path supplies a folder.
            var initialFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

            if (!string.IsNullOrEmpty(currentPath))
            {
                initialFolderPath = Path.GetDirectoryName(currentPath);
            }

            // checkIfFileExists is passed straight to the dialog; ChooseFile relies on the default
            // true.
            var path = _dialogService.OpenFileDialog(GetFileDialogFilter(), initialFolderPath, checkIfFileExists);

            // A cancelled dialog returns an empty path, so null is returned and nothing changes.
            if (string.IsNullOrEmpty(path))
                return null;

            return path;
        }

        /// <summary>
        /// Both branches allow every extension; only the label differs for CSV.
        /// </summary>
        private string GetFileDialogFilter()
        {
            switch (FileType)
            {
                case FileType.Csv:
                    return "CSV Files (*.*)|*.*";
                default:
                    return "Any Files (*.*)|*.*";
            }
        }

        /// <summary>
        /// Replaces the column list with one column per header the reader reports, each DT_WSTR
        /// with length 50 and the header text, minus carriage returns, as both external and output
        /// name. Example: a header read as "Name\r" becomes a column named "Name".
        /// </summary>
        private void SetupInitialColumns(string file)
        {
            try
            {
                // A missing file returns at once, so the current columns are neither queued for
                // deletion nor cleared.
                if (!File.Exists(file))
                {
                    return;
                }

                // The columns are cleared before the reader is opened. If reading the headers
                // throws, the list stays empty and only the message below is shown. The cleared
                // columns are removed from the metadata on save.
                _deletedColumns.AddRange(Columns);
                Columns.Clear();

                // Reads FilePath, not file; callers set FilePath to file first, and a file the
                // setter rejected fails the File.Exists check above.
                using (IFileReader reader = FileGatewayFactory.GetFileReader(FileType, FilePath, FileFormatSettings))
                {
                    foreach (var columnHeader in reader.GetColumnHeaderNames)
                    {
                        // GetNewColumnDefinition gives CSV columns Index = Columns.Count, so after
                        // the clear the first header gets index 0 and the Nth gets N-1; its length
                        // 255 is overwritten with 50 below.
                        FileExternalOutputColumn outputColumn = GetNewColumnDefinition(FileType);
                        outputColumn.ExternalColumnName = columnHeader.Replace("\r", "");
                        outputColumn.OutputColumnName = columnHeader.Replace("\r", "");
                        outputColumn.DataType = DataType.DT_WSTR;
                        outputColumn.Length = 50;
                        Columns.Add(outputColumn);
                    }
                }

                // Runs only when every header was added; if the reader throws, listeners are not
                // told and the list may be empty.
                OnColumnsChanged();
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("An error occurred while trying to setup the columns from the file. Ensure that the File Format is setup correctly. Error was '{0}'", ex.Message), "Error setting up columns.");
            }
        }

        /// <summary>
        /// Virtual so a subclass can change closing; the event is raised only when it has a
        /// subscriber.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
            {
                RequestClose(this, EventArgs.Empty);
            }
        }

        public virtual bool CanClose()
        {
            return true;
        }

        /// <summary>
        /// Gets or sets the step changed command.
        /// </summary>
        /// <value> The step changed command. </value>
        public RelayCommand<ListItem> StepChangedCommand { get; private set; }

        /// <summary> Step changed. </summary>
        /// <param name="item"> The item. </param>
        private void StepChanged(ListItem item)
        {
            // Exactly one of the four visibility flags ends up true: the one for the chosen step.
            var selected = (UiStep)item.Value;

            IsFileFormatVisible = selected == UiStep.FileFormat;
            IsColumnsVisible = selected == UiStep.Columns;
            IsRowValidationVisible = selected == UiStep.RowValidation;
            IsFileValidationVisible = selected == UiStep.FileValidation;

            // Opening the Columns panel with an empty list and a chosen file builds columns from
            // the file's headers, as choosing the file does.
            if (IsColumnsVisible && !Columns.Any() && !string.IsNullOrEmpty(FilePath))
            {
                SetupInitialColumns(FilePath);
            }
        }

        /// <summary>
        /// Gets the column selection changed command.
        /// </summary>
        /// <value> The column selection changed command. </value>
        public RelayCommand<FileExternalOutputColumn> ColumnSelectionChangedCommand { get; private set; }

        /// <summary> Column selection changed. </summary>
        /// <param name="column"> The column. </param>
        private void ColumnSelectionChanged(FileExternalOutputColumn column)
        {
            SelectedColumn = column;
        }

        /// <summary>
        /// Order matters: validation runs first so nothing is written on failure, deleted columns
        /// leave the metadata before SaveOutputColumns creates or updates the rest, then the custom
        /// properties and error disposition are written and RequestClose is raised. An exception
        /// shows a message and keeps the dialog open; metadata changes made before it stay in
        /// place.
        /// </summary>
        private void Save()
        {
            try
            {
                var validationResult = Validate();
                if (!string.IsNullOrEmpty(validationResult))
                {
                    _dialogService.ShowMessage(validationResult, "Validation failed.");
                    return;
                }

                RemoveDeletedColumns();
                SaveOutputColumns();

                _metaData.CustomPropertyCollection["Source File"].Value = FilePath;
                _metaData.CustomPropertyCollection["File Reader Settings"].Value = SerializeFileReaderSettings(FileType, FileFormatSettings);
                // Rules are turned into XML with the file-properties base type as the item type,
                // and the XML text is stored in the custom property.
                var filePropertiesRules = FilePropertiesValidationRules.GetXDocument<GarbeNix.TaskFactory.FileGateway.FileProperties.FilePropertiesBase>();
                _metaData.CustomPropertyCollection["File Properties Validation Rules"].Value = filePropertiesRules.ToString();

                var rowValidationRules = RowValidationRules.GetXDocument<GarbeNix.TaskFactory.FileGateway.DynamicCollectionWrapper<string, object>>();
                _metaData.CustomPropertyCollection["Row Validation Rules"].Value = rowValidationRules.ToString();
                // Stored as the enum value; LoadProperties reads it back through an int default
                // and a cast.
                _metaData.CustomPropertyCollection["Invalid Row Disposition"].Value = InvalidRowHandlingType;

                _metaData.OutputCollection[0].ErrorRowDisposition = ErrorHandlingType;
                RequestClose.Invoke(this, EventArgs.Empty);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not save. Error was '{0}'", ex.Message), "Error saving.");
            }
        }

        /// <summary>
        /// For each queued column, removes its external column and its output column from both
        /// outputs. IDs of 0 and failed removals are skipped or swallowed by the helpers, so a
        /// column that was never saved adds no work here.
        /// </summary>
        private void RemoveDeletedColumns()
        {
            IDTSOutput100 output = _metaData.OutputCollection[0];
            IDTSOutput100 invalidOut = _metaData.OutputCollection[1];

            foreach (FileExternalOutputColumn column in _deletedColumns)
            {
                RemoveExternalColumn(output.ExternalMetadataColumnCollection, column.ExternalColumnId);
                RemoveExternalColumn(invalidOut.ExternalMetadataColumnCollection, column.InvalidExternalMetadataColumnId);
                RemoveColumnFromOutput(output, column.OutputColumnLineageId);
                RemoveColumnFromOutput(invalidOut, column.InvalidOutputLineageId);
            }
        }

        /// <summary>
        /// An ID of 0 marks a column that has no external metadata column yet, so there is nothing
        /// to remove; errors from RemoveObjectByID, such as an ID that is already gone, are
        /// swallowed.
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
            }
            catch
            {
            }
        }

        /// <summary>
        /// Unlinks every output column in both outputs from its external column, then walks
        /// Columns: an external ID of 0 creates a new external column and stores its ID back on the
        /// column, any other ID updates that column in place, and the invalid output is handled the
        /// same way. Included columns get an output column found by lineage ID or created, then
        /// relinked; excluded columns lose theirs.
        /// </summary>
        private void SaveOutputColumns()
        {
            IDTSOutput100 output = _metaData.OutputCollection[0];
            IDTSOutput100 invalidOut = _metaData.OutputCollection[1];

            // Links are reset so that only columns still in Columns and included are relinked
            // below; any other output column keeps an ExternalMetadataColumnID of 0.
            foreach (IDTSOutputColumn100 item in output.OutputColumnCollection)
            {
                item.ExternalMetadataColumnID = 0;
            }

            foreach (IDTSOutputColumn100 item in invalidOut.OutputColumnCollection)
            {
                item.ExternalMetadataColumnID = 0;
            }

            foreach (var fileExColumn in Columns)
            {
                IDTSExternalMetadataColumn100 externalColumn;
                if (fileExColumn.ExternalColumnId == 0)
                {
                    externalColumn = CreateExternalMetaDataColumn(output, fileExColumn);
                    fileExColumn.ExternalColumnId = externalColumn.ID;
                }
                else
                {
                    externalColumn = output.ExternalMetadataColumnCollection.GetObjectByID(fileExColumn.ExternalColumnId);
                    UpdateExternalColumnProperties(externalColumn, fileExColumn);
                }

                if (fileExColumn.InvalidExternalMetadataColumnId == 0)
                {
                    var invalidExCol = CreateExternalMetaDataColumn(invalidOut, fileExColumn);
                    fileExColumn.InvalidExternalMetadataColumnId = invalidExCol.ID;
                }
                else
                {
                    IDTSExternalMetadataColumn100 invalidExCol = invalidOut.ExternalMetadataColumnCollection.GetObjectByID(fileExColumn.InvalidExternalMetadataColumnId);
                    UpdateExternalColumnProperties(invalidExCol, fileExColumn);
                }

                // Column-specific settings are written only to the main-output external column.
                fileExColumn.SaveProperties(externalColumn.CustomPropertyCollection);

                if (fileExColumn.IncludeInOutput)
                {
                    // SaveOutputColumn returns the found or newly created output column, and its
                    // link is set to the matching external column of the same output.
                    SaveOutputColumn(output, fileExColumn, fileExColumn.OutputColumnLineageId).ExternalMetadataColumnID = fileExColumn.ExternalColumnId;
                    SaveOutputColumn(invalidOut, fileExColumn, fileExColumn.InvalidOutputLineageId).ExternalMetadataColumnID = fileExColumn.InvalidExternalMetadataColumnId;
                }
                else
                {
                    RemoveColumnFromOutput(output, fileExColumn.OutputColumnLineageId);
                    RemoveColumnFromOutput(invalidOut, fileExColumn.InvalidOutputLineageId);
                }
            }
        }

        /// <summary>
        /// Copies the same type, size and name fields that CreateExternalMetaDataColumn sets, onto
        /// an existing external column.
        /// </summary>
        private void UpdateExternalColumnProperties(IDTSExternalMetadataColumn100 externalColumn, FileExternalOutputColumn fileExColumn)
        {
            externalColumn.DataType = fileExColumn.DataType;
            externalColumn.Length = fileExColumn.Length;
            externalColumn.CodePage = fileExColumn.CodePage;
            externalColumn.Scale = fileExColumn.Scale;
            externalColumn.Precision = fileExColumn.Precision;
            externalColumn.Name = fileExColumn.ExternalColumnName;
        }

        /// <summary>
        /// Adds a new external column to the given output and copies type, length, code page,
        /// scale, precision and name from the view column.
        /// </summary>
        private static IDTSExternalMetadataColumn100 CreateExternalMetaDataColumn(IDTSOutput100 output, FileExternalOutputColumn fileExColumn)
        {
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
        /// Removes the output column whose lineage ID is the column's InvalidOutputLineageId;
        /// lookup and removal errors are swallowed.
        /// </summary>
        private static void RemoveInvalidOutputColumnFromOutput(IDTSOutput100 output, FileExternalOutputColumn fileExColumn)
        {
            try
            {
                IDTSOutputColumn100 outCol = output.OutputColumnCollection.GetOutputColumnByLineageID(fileExColumn.InvalidOutputLineageId);
                if (outCol != null)
                {
                    output.OutputColumnCollection.RemoveObjectByID(outCol.ID);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// When the lookup by lineage ID throws, a new output column is created instead; either way
        /// its name and data type properties are then overwritten from the view column.
        /// </summary>
        private static IDTSOutputColumn100 SaveOutputColumn(IDTSOutput100 output, FileExternalOutputColumn fileExColumn, int lineageId)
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
            // Type, length, precision, scale and code page are applied in one call.
            outputColumn.SetDataTypeProperties(fileExColumn.DataType, fileExColumn.Length, fileExColumn.Precision, fileExColumn.Scale, fileExColumn.CodePage);

            return outputColumn;
        }

        /// <summary>
        /// Missing columns and lookup errors are both ignored, so callers may pass a lineage ID of
        /// 0 or one already removed.
        /// </summary>
        private static void RemoveColumnFromOutput(IDTSOutput100 output, int lineageId)
        {
            try
            {
                IDTSOutputColumn100 outCol = output.OutputColumnCollection.GetOutputColumnByLineageID(lineageId);
                if (outCol != null)
                {
                    output.OutputColumnCollection.RemoveObjectByID(outCol.ID);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Deserializes a stored list of column definitions, as CsvColumnDefinition for CSV and as
        /// the base ColumnDefinition for any other type.
        /// </summary>
        private IEnumerable<ColumnDefinition> GetSourceColumns(FileType fileType, string sourceFileColumnDefinitions)
        {
            switch (fileType)
            {
                case FileType.Csv:
                    return ListToXmlSerializer.DeserializeListObject<CsvColumnDefinition>(sourceFileColumnDefinitions);
                default:
                    return ListToXmlSerializer.DeserializeListObject<ColumnDefinition>(sourceFileColumnDefinitions);
            }
        }

        /// <summary>
        /// Serializes the settings with an XmlSerializer built for the FileType's settings type and
        /// decodes the stream bytes as UTF-8 text. If fileFormatSettings is not of that type,
        /// Serialize throws and Save reports it as a failed save.
        /// </summary>
        private static string SerializeFileReaderSettings(FileType fileType, object fileFormatSettings)
        {
            var mem = new MemoryStream();
            var serializer = new XmlSerializer(FileGatewayFactory.GetFileReaderSettingsType(fileType));
            XmlTextWriter writer = new XmlTextWriter(mem, Encoding.UTF8);
            serializer.Serialize(writer, fileFormatSettings);
            mem = (MemoryStream)writer.BaseStream;

            return new UTF8Encoding().GetString(mem.ToArray());
        }

        /// <summary>
        /// Each failed check adds one line ending in "\n"; an empty result means valid. Example: no
        /// file and no columns gives two lines, plus whatever ValidateOutputColumns adds. One rule
        /// in either rule collection is enough for the rule check.
        /// </summary>
        private string Validate()
        {
            string validationResult = string.Empty;

            if (string.IsNullOrEmpty(FilePath))
            {
                validationResult += "A file to validate be chosen.\n";
            }

            if (Columns.Count == 0)
            {
                validationResult += "You must define at least one column.\n";
            }

            if (!FilePropertiesValidationRules.Any() &&
                !RowValidationRules.Any())
            {
                validationResult += "You must define at least one file validation or row validation rule.\n";
            }

            validationResult += ValidateOutputColumns(Columns);

            return validationResult;
        }

        /// <summary>
        /// The new column is selected after it is added, so the detail panel shows it.
        /// </summary>
        private void AddColumn()
        {
            var newCol = GetNewColumnDefinition(FileType);
            Columns.Add(newCol);
            OnColumnsChanged();
            SelectedColumn = newCol;
        }

        /// <summary>
        /// Both kinds start included, with external ID 0 so SaveOutputColumns creates metadata for
        /// them, named "New Column" as DT_WSTR with length 255; only CSV columns get an Index,
        /// taken from the current column count.
        /// </summary>
        private FileExternalOutputColumn GetNewColumnDefinition(FileType type)
        {
            switch (type)
            {
                case FileType.Csv:
                    {
                        return new CsvExternalOutputColumn
                        {
                            Index = Columns.Count,
                            IncludeInOutput = true,
                            ExternalColumnId = 0,
                            ExternalColumnName = "New Column",
                            OutputColumnName = "New Column",
                            DataType = DataType.DT_WSTR,
                            Length = 255,
                        };
                    }

                default:
                    return new FileExternalOutputColumn
                    {
                        ExternalColumnName = "New Column",
                        IncludeInOutput = true,
                        ExternalColumnId = 0,
                        OutputColumnName = "New Column",
                        DataType = DataType.DT_WSTR,
                        Length = 255,
                    };
            }
        }

        /// <summary>
        /// Returns an empty column of the class that matches the file type, for
        /// CreateColumnMappingsFromMetadata to fill from metadata.
        /// </summary>
        private FileExternalOutputColumn GetOutputColumnType(FileType type)
        {
            switch (type)
            {
                case FileType.Csv:
                    {
                        return new CsvExternalOutputColumn();
                    }

                default:
                    return new FileExternalOutputColumn();
            }
        }

        /// <summary>
        /// Exposes each public instance property of the factory's file-properties type for FileType
        /// as a filterable name and type; the list is rebuilt on each read.
        /// </summary>
        public IEnumerable<ItemPropertyDefinition> FilePropertiesFilters
        {
            get
            {
                return FileGatewayFactory.GetFilePropertiesType(FileType)
                                   .GetProperties(BindingFlags.Public | BindingFlags.Instance)
                                     .Select(t => new ItemPropertyDefinition(t.Name, t.PropertyType));
            }
        }

        /// <summary>
        /// Yields one filter property per column, named by the trimmed external name and typed
        /// through Common.BufferTypeToDataRecordType; DT_WSTR and DT_STR columns also yield an int
        /// property with a "_Length" suffix. Example: a DT_WSTR column " City " gives "City" and
        /// "City_Length". The sequence is rebuilt each time it is enumerated.
        /// </summary>
        public IEnumerable<ItemPropertyDefinition> ColumnFilters
        {
            get
            {
                foreach (var col in this.Columns)
                {
                    yield return new ItemPropertyDefinition(col.ExternalColumnName.Trim(), Common.BufferTypeToDataRecordType(col.DataType));

                    if (col.DataType == DataType.DT_WSTR || col.DataType == DataType.DT_STR)
                    {
                        yield return new ItemPropertyDefinition(string.Format("{0}_Length", col.ExternalColumnName.Trim()), typeof(int));
                    }
                }
            }
        }

        /// <summary>
        /// Gets the add column command.
        /// </summary>
        /// <value> The add column command. </value>
        public RelayCommand AddColumnCommand { get; private set; }

        /// <summary>
        /// Gets the remove column command.
        /// </summary>
        /// <value> The remove column command. </value>
        public RelayCommand<FileExternalOutputColumn> RemoveColumnCommand { get; private set; }

        /// <summary> Removes the column. </summary>
        /// <param name="column"> The column. </param>
        private void RemoveColumn(FileExternalOutputColumn column)
        {
            // A null argument does nothing and leaves the selection unchanged.
            if (column == null)
            {
                return;
            }

            // Only a Yes answer queues the column for metadata removal and takes it out of the
            // list.
            if (_dialogService.ShowMessage("Are you sure you want to remove this column?", "Remove Column?", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
            {
                _deletedColumns.Add(column);
                Columns.Remove(column);
                OnColumnsChanged();
            }

            // Whatever the answer, the first remaining column becomes selected; with no columns
            // left the selection is not touched.
            if (Columns.Count == 0)
            {
                return;
            }

            SelectedColumn = Columns[0];
        }
    }
}
