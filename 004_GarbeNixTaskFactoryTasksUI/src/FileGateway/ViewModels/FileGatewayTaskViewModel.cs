/*
 * A view model for a step-based editor of a task host's file validation settings. It reads the
 * host's properties (source path, file type, reader settings, column definitions and two sets of
 * filter rules, the last three stored as XML strings) into bindable state. It lets the user move
 * between four steps, choose a file, build columns from its header row, and add or remove columns.
 * Save then validates, writes everything back as strings and raises RequestClose. Column edits all
 * pass through OnColumnsChanged, which keeps each column subscribed and raises ColumnsChanged.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows;
using System.Windows.Input;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.DataReaders;
using Telerik.Windows.Controls.Data.DataFilter;
using Telerik.Windows.Data;

namespace GarbeNix.TaskFactory.Tasks.UI.FileGateway.ViewModels
{
    public class FileGatewayTaskViewModel : ViewModelBase
    {
        private readonly TaskHost _taskHost;
        private readonly ITfDialogService _dialogService;
        /// <summary>
        /// Built lazily by UiSteps on first read and reused afterwards, so the same four ListItem
        /// instances are returned every time.
        /// </summary>
        private List<ListItem> _uiSteps;

        private RelayCommand _closeCommand;
        private bool _isFileFormatVisible;
        private bool _isColumnsVisible;
        private bool _isFileValidationVisible;
        private bool _isRowValidationVisible;
        /// <summary>
        /// Only assigned through FilePath, which rejects empty values and paths to files that do
        /// not exist.
        /// </summary>
        private string _filePath;
        private ColumnDefinition _selectedColumn;

        public FileGatewayTaskViewModel(TaskHost taskHost , ITfDialogService dialogService)
        {
            _taskHost = taskHost;
            _dialogService = dialogService;
            SaveCommand = new RelayCommand(Save);
            StepChangedCommand = new RelayCommand<ListItem>(StepChanged);
            ChooseFileCommand = new RelayCommand<string>(ChooseFile);
            ColumnSelectionChangedCommand = new RelayCommand<ColumnDefinition>(
                ColumnSelectionChanged);
            AddColumnCommand = new RelayCommand(AddColumn);
            RemoveColumnCommand = new RelayCommand<ColumnDefinition>(RemoveColumn);
            LoadProperties();
            // FileType is set by LoadProperties, so this call must come after it; the factory
            // turns the stored settings string into the settings object for that file type.
            FileFormatSettings = FileGatewayFactory.GetFileReaderSettings(
                FileType,
                Convert.ToString(_taskHost.Properties["FileReaderSettings"].GetValue(_taskHost)));
            // The view starts on the File Format step; the other three visibility flags keep their
            // default of false.
            IsFileFormatVisible = true;
        }

        void OnColumnsChanged()
        {
            foreach (ColumnDefinition item in Columns)
            {

                // Removing the handler before adding it leaves each column with one subscription
                // from this method however often it runs; without the removal, repeated calls
                // would stack handlers and raise ColumnsChanged several times per edit.
                item.PropertyChanged -= OnColumnPropertyChanged;
                item.PropertyChanged += OnColumnPropertyChanged;
            }


            if (ColumnsChanged != null)
            {
                ColumnsChanged();
            }
        }

        private void OnColumnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            // Any property change on a subscribed column is forwarded as a whole ColumnsChanged
            // notification, which also re-runs the subscription loop.
            OnColumnsChanged();
        }

        #region load properties
        /// <summary>
        /// this loads the current properties of the task
        /// and then sets up the view
        /// </summary>
        private void LoadProperties()
        {
            // Goes through the FilePath setter, so an empty stored path, or one whose file no
            // longer exists, leaves the path null; the latter also shows a not-found message.
            FilePath = Convert.ToString(_taskHost.Properties["SourceFilePath"].GetValue(_taskHost));
            FileType = (FileType)_taskHost.Properties["FileType"].GetValue(_taskHost);
            
            string fileDefs = Convert.ToString(_taskHost.Properties["SourceFileColumnDefinitions"].GetValue(_taskHost));
            // Columns loaded here have no PropertyChanged subscriptions until OnColumnsChanged
            // first runs; the element type depends on FileType, see GetSourceColumns.
            Columns = new ObservableCollection<ColumnDefinition>(GetSourceColumns(FileType, fileDefs));
            
            // An empty stored list leaves SelectedColumn null.
            if (Columns.Count > 0)
            {
                SelectedColumn = Columns[0];
            }
            string filePropertiesValidationRules = Convert.ToString(
                       _taskHost.Properties["FilePropertiesValidationRules"].GetValue(_taskHost));
            // An empty or null stored string yields a new empty collection instead of being
            // parsed, since XDocument.Load throws on empty input; the row rules below follow the
            // same rule.
            if (!string.IsNullOrEmpty(filePropertiesValidationRules))
            {
                var fileValidationDoc = XDocument.Load(
                    new StringReader(filePropertiesValidationRules));
                FilePropertiesValidationRules = fileValidationDoc.GetFilterDescriptorCollection();
            }
            else
            {
                FilePropertiesValidationRules
                    = new CompositeFilterDescriptorCollection();
            }
            string rowValidationRules = Convert.ToString(
                       _taskHost.Properties["RowValidationRules"].GetValue(_taskHost));
            if (!string.IsNullOrEmpty(rowValidationRules))
            {
                var rowValidationDoc = XDocument.Load(
                    new StringReader(rowValidationRules));
                RowValidationRules = rowValidationDoc.GetFilterDescriptorCollection();
            }
            else
            {
                RowValidationRules
                    = new CompositeFilterDescriptorCollection();
            }
        }
        #endregion

        public CompositeFilterDescriptorCollection FilePropertiesValidationRules
        {
            get;
            set;
        }

        public CompositeFilterDescriptorCollection RowValidationRules
        {
            get;
            set;
        }

        public ObservableCollection<ColumnDefinition> Columns { get; set; }

        public FileType FileType { get; set; }

        #region Step Navigation

        /// <summary>
        /// Each flag drives the visibility of one step's panel; StepChanged sets all four, so
        /// exactly one is true after any step change.
        /// </summary>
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
        #endregion

        #region properties
        public string FilePath
        {
            get { return _filePath; }
            set
            {
                // Unchanged or empty values are ignored without notification, so this setter can
                // never clear the path.
                if (_filePath == value || string.IsNullOrEmpty(value))
                {
                    return;
                }
                // A path to a missing file is reported to the user and the previous value is kept.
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
        /// gets the different steps that the user can navigate
        /// through
        /// </summary>
        public List<ListItem> UiSteps
        {
            get
            {
                if (_uiSteps != null)
                {
                    return _uiSteps;
                }
                // The values are UiStep members, so StepChanged can cast ListItem.Value back to
                // the enum.
                _uiSteps = new List<ListItem>
                {
                    new ListItem( "File Format",UiStep.FileFormat),
                    new ListItem( "Columns",UiStep.Columns),
                    new ListItem( "File Validation",UiStep.FileValidation),
                    new ListItem( "Row Validation", UiStep.RowValidation)
                };
                return _uiSteps;
            }
        }

        public enum UiStep
        {
            
            [Description("File Format")]
            FileFormat = 1,
            [Description("Columns")]
            Columns = 2,
            [Description("File Validation")]
            FileValidation = 3,
            [Description("Row Validation")]
            RowValidation = 4
        }

        /// <summary>
        /// Typed as object because the concrete settings class depends on FileType;
        /// SerializeFileReaderSettings serializes it using the factory's type for that FileType.
        /// </summary>
        public object FileFormatSettings
        {
            get;
            set;
        }

        public ColumnDefinition SelectedColumn
        {
            get { return _selectedColumn; }
            set
            {
                _selectedColumn = value;
                RaisePropertyChanged(() => SelectedColumn);
            }
        }
        #endregion

        #region choose file
        public RelayCommand<string> ChooseFileCommand
        {
            get;
            private set;
        }
        public void ChooseFile(string currentPath)
        {
            // If the dialog is cancelled this returns currentPath, so the setter sees an unchanged
            // value, yet the columns below are still rebuilt from that path whenever its file
            // exists.
            string path = ChooseFilePath(currentPath);
            FilePath = path;
            SetupInitialColumns(path);
        }

        string ChooseFilePath(string currentPath,bool checkIfFileExists = true)
        {
            // Starts in the user's Personal folder unless a current path is given, in which case
            // that file's directory is used.
            var initialPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            if (!string.IsNullOrEmpty(currentPath))
            {
                initialPath = Path.GetDirectoryName(currentPath);
            }
            string path = _dialogService.OpenFileDialog(
                "CSV Files (*.*)|*.*",
                initialPath,checkIfFileExists);
            if (string.IsNullOrEmpty(path))
            {
                return currentPath;
            }
            return path;
        }
        #endregion

        #region initial column setup
        /// <summary>
        /// builds the column definitions from the
        /// column headers of the file
        /// </summary>
        /// <param name="file"></param>
        void SetupInitialColumns(string file)
        {
            try
            {
                if (!File.Exists(file))
                {
                    return;
                }
                // Existing columns are cleared before the reader is opened, so if reading fails
                // the list is left empty or partly filled and only the error message is shown.
                Columns.Clear();
                // Opens FilePath rather than the file argument; callers pass FilePath or a path
                // the FilePath setter has just accepted.
                using (IFileReader reader = FileGatewayFactory.GetFileReader(FileType, FilePath, FileFormatSettings))
                {
                    foreach (string header in reader.GetColumnHeaderNames)
                    {
                        // For Csv each new definition takes Index equal to the current count, so
                        // headers are numbered 0, 1, 2 in file order.
                        var columnDef = GetNewColumnDefinition(FileType);
                        // Carriage returns are stripped, e.g. a last header read as "Amount\r"
                        // becomes "Amount".
                        columnDef.Name = header.Replace("\r", "");
                        Columns.Add(columnDef);
                    }
                }
                // Called once after all headers are added, which also subscribes to every new
                // column.
                OnColumnsChanged();
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("An error occurred while trying to setup the columns from the file."
                                                        + " Ensure that the File Format is setup correctly. Error was '{0}'", ex.Message), "Error setting up columns.");
            }
        }
        #endregion

        #region commands

        public ICommand CloseCommand
        {
            get
            {
                // Created on first read and cached; CanClose returns true here, so the command is
                // always executable unless a subclass overrides CanClose.
                return _closeCommand
                    ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }


        public RelayCommand SaveCommand
        {
            get;
            private set;
        }
       

        void Save()
        {
            try
            {
                // Validation runs before any property is written, so a failed check leaves the
                // task host unchanged.
                string errors = Validate();

                if (!string.IsNullOrEmpty(errors))
                {
                    _dialogService.ShowMessage(errors, "Validation failed.");
                    return;
                }
                // Properties are written one at a time; if a later serialization throws, the
                // earlier properties are already updated and the error is only shown as a message.
                _taskHost.Properties["SourceFilePath"].SetValue(_taskHost, FilePath);
                _taskHost.Properties["SourceFileColumnDefinitions"]
                    .SetValue(_taskHost, SerializeColumns(Columns.ToList() ));
                _taskHost.Properties["FileReaderSettings"]
                         .SetValue(_taskHost, SerializeFileReaderSettings(FileType,FileFormatSettings));
                // File property rules are written with FilePropertiesBase as the generic type and
                // row rules with DynamicCollectionWrapper<string, object>.
                XDocument fileValidationDoc
                    = FilePropertiesValidationRules.GetXDocument<GarbeNix.TaskFactory.FileGateway.FileProperties.FilePropertiesBase>();
                _taskHost.Properties["FilePropertiesValidationRules"]
                         .SetValue(_taskHost, fileValidationDoc.ToString());
                XDocument rowValidationDoc
                    = RowValidationRules.GetXDocument<DynamicCollectionWrapper<string, object>>();
                _taskHost.Properties["RowValidationRules"]
                         .SetValue(_taskHost, rowValidationDoc.ToString());
                // Only reached when every write succeeded; raises RequestClose for any subscriber.
                OnRequestClose();
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture
                                                        ,"Could not save. Error was '{0}'"
                                                        ,ex.Message), "Error saving."
                    );
            }

            
        }

      

        void OnRequestClose()
        {
            if (RequestClose != null)
            {
                RequestClose();
            }
        }

        string SerializeColumns(List<ColumnDefinition> toList)
        {
            switch (FileType)
            {
                case FileType.Csv:
                    // Each item is cast to CsvColumnDefinition so the list is serialized with the
                    // Csv type; a plain ColumnDefinition in the list makes the cast throw, which
                    // Save reports as a save error.
                    return ListToXmlSerializer.SerializeListObject(
                        toList.Select(x=>(CsvColumnDefinition)x).ToList());
                default:
                    return ListToXmlSerializer.SerializeListObject(
                        toList);
            }
            
        }

        private IEnumerable<ColumnDefinition> GetSourceColumns(FileType fileType, string sourceFileColumnDefinitions)
        {
            // Mirrors SerializeColumns: for each FileType the element type used for reading
            // matches the one used for writing.
            switch (fileType)
            {
                case FileType.Csv:
                    return ListToXmlSerializer.DeserializeListObject<CsvColumnDefinition>(sourceFileColumnDefinitions);
                default:
                    return ListToXmlSerializer.DeserializeListObject<ColumnDefinition>(sourceFileColumnDefinitions);
            }
        }


        static string SerializeFileReaderSettings(FileType fileType, object fileFormatSettings)
        {

            MemoryStream mem = new MemoryStream();
            // The serializer is built for the settings type the factory gives for fileType, so
            // fileFormatSettings must be an instance of that type.
            XmlSerializer serializer = new XmlSerializer(FileGatewayFactory.GetFileReaderSettingsType(fileType));
            XmlTextWriter writer = new XmlTextWriter(mem, Encoding.UTF8);
            serializer.Serialize(writer, fileFormatSettings);
            mem = (MemoryStream)writer.BaseStream;
            // The UTF-8 bytes written into the memory stream are decoded back into a string with
            // UTF8Encoding.
            return new UTF8Encoding().GetString(mem.ToArray());

        }
        #endregion

        string Validate()
        {
            // Collects every failed check into one newline-separated string rather than stopping
            // at the first; an empty result means valid. With no path and no columns the result
            // has two lines, plus a third if both rule sets are empty.
            string errors = string.Empty;
            if (string.IsNullOrEmpty(FilePath))
            {
                errors += "A file to validate be chosen.\n";
            }
            if (Columns.Count == 0)
            {
                errors += "You must define at least one column.\n";
            }
            if (!FilePropertiesValidationRules.Any() &&
                !RowValidationRules.Any())
            {
                errors += "You must define at least one file validation or row validation rule.\n";
            }
            return errors;
        }

        #region IClosable

        /// <summary>
        /// Raised after columns are built from the file, added or removed, and on any property
        /// change of a subscribed column.
        /// </summary>
        public event Action ColumnsChanged;

        public event Action RequestClose;

        public virtual void Close()
        {
            // Raises the same RequestClose event that Save raises after a successful save, but
            // without saving anything.
            if (RequestClose != null)
            {
                RequestClose();
            }
        }
        public virtual bool CanClose()
        {
            return true;
        }
        #endregion


        #region step navigation
        public RelayCommand<ListItem> StepChangedCommand
        {
            get;
            private set;
        }

        void StepChanged(ListItem item)
        {
            // Assumes item.Value holds a UiStep, as the items from UiSteps do.
            var value = (UiStep)item.Value;
            IsFileFormatVisible = value == UiStep.FileFormat;
            IsColumnsVisible = value == UiStep.Columns;
            IsRowValidationVisible = value == UiStep.RowValidation;
            IsFileValidationVisible = value == UiStep.FileValidation;

            
            // Entering the Columns step with no columns but a chosen file builds columns from that
            // file's headers, so the user gets a starting set without choosing the file again.
            if (IsColumnsVisible && Columns.Count == 0 && !string.IsNullOrEmpty(FilePath))
            {
                SetupInitialColumns(FilePath);
            }

        }
        #endregion

        #region column selection
        public RelayCommand<ColumnDefinition> ColumnSelectionChangedCommand
        {
            get;
            private set;
        }

        void ColumnSelectionChanged(ColumnDefinition column)
        {
            SelectedColumn = column;
        }
        #endregion


        #region add/remove columns
        public RelayCommand AddColumnCommand
        {
            get;
            private set;
        }
        public RelayCommand<ColumnDefinition> RemoveColumnCommand
        {
            get;
            private set;
        }

        #endregion


        #region filter related
        public IEnumerable<ItemPropertyDefinition> FilePropertiesFilters
        {
            get
            {
                // Exposes each public instance property of the file-properties type the factory
                // returns for FileType as a filterable name and type.
                return from t in FileGatewayFactory.GetFilePropertiesType(FileType).GetProperties(BindingFlags.Instance | BindingFlags.Public)
                       select new ItemPropertyDefinition(t.Name, t.PropertyType);
            }
        }

        public IEnumerable<ItemPropertyDefinition> ColumnFilters
        {
            get
            {
                // Yields one definition per column with its name trimmed, plus an Int32
                // "<name>_Length" entry for String columns; e.g. String columns A and B give A,
                // A_Length, B, B_Length.
                foreach (var column in Columns)
                {
                    yield return new ItemPropertyDefinition(column.Name.Trim(), GetTypeForColumnType(column.Type));
                    if (column.Type == ColumnType.String)
                    {
                        yield return new ItemPropertyDefinition(string.Format("{0}_Length", column.Name.Trim()), typeof(Int32));
                    }
                }
            }
        }

        /// <summary>
        /// attempts to resolve the .NET type for the type
        /// used in our column definition class
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        private static Type GetTypeForColumnType(ColumnType type)
        {
            // Maps the enum member name to a System type name, e.g. ColumnType.String becomes
            // "System.String"; Type.GetType returns null when no such type is found in the calling
            // assembly or mscorlib.
            return Type.GetType(string.Format("System.{0}", Enum.GetName(typeof(ColumnType), type)));
        }
        #endregion

        /// <summary>
        /// adds a new column to match our source file
        /// </summary>
        private void AddColumn()
        {
            // The column is appended, then ColumnsChanged is raised so it gets subscribed, then it
            // becomes the selected column.
            var column = GetNewColumnDefinition(FileType);
            Columns.Add(column);
            OnColumnsChanged();
            SelectedColumn = column;
        }

        ColumnDefinition GetNewColumnDefinition(FileType type)
        {
            switch (type)
            {
                case FileType.Csv:
                    // Index is the count before adding, so with three columns the new Csv column
                    // gets Index 3.
                    return new CsvColumnDefinition
                    {
                        Index = Columns.Count,
                        Name = "New Column",
                        Type = ColumnType.String
                    };
                default:
                    return new ColumnDefinition
                    {
                        Name = "New Column",
                        Type = ColumnType.String
                    };
            }
        }

        /// <summary>
        /// removes the specified column
        /// </summary>
        /// <param name="column"></param>
        private void RemoveColumn(ColumnDefinition column)
        {
            // A null argument does nothing, not even changing the selection.
            if (column == null)
            {
                return;
            }
            // Removal and the ColumnsChanged notification only happen when the user answers Yes.
            if (_dialogService.ShowMessage("Are you sure you want to remove this column?", "Remove Column?",
                                       MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                Columns.Remove(column);
                OnColumnsChanged();
            }
            // Whatever the answer, the selection then moves to the first remaining column, or is
            // left as it was when the list is empty.
            if (Columns.Count == 0)
            {
                return;
            }
            SelectedColumn = Columns[0];
        }
    }
}
