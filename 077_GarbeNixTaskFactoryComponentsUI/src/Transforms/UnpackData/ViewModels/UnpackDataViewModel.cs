/*
 * Backs the editor dialog of an SSIS unpack-data transform, moving settings between the
 * component's metadata and bindable properties. The constructor reads the stored format, test
 * text, error-row disposition and the upstream columns from the metadata. It also builds a
 * format-specific settings view model, which is replaced whenever the format changes. The user
 * picks the column holding packed data, the pass-through input columns and the format settings,
 * and can unpack sample text into a DataTable. Save validates first, then writes the packed
 * column, custom properties, pass-through input and output columns and format settings back in a
 * fixed order before raising RequestClose.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.Models;
using System.Linq;
using System.Windows.Input;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.ViewModels
{
    public class UnpackDataViewModel : TfViewModelBase
    {
        /// <summary>
        /// Used for every error and validation message, and handed on to each format settings view
        /// model.
        /// </summary>
        private readonly ITfDialogService _dialogService;
        private readonly IDTSComponentMetaData100 _metaData;
        /// <summary>
        /// Design-time wrapper from Instantiate; Save needs it to call SetUsageType, which adds
        /// upstream columns to the input.
        /// </summary>
        private readonly CManagedComponentWrapper _designTimeComponent;

        /// <summary>
        /// Built once in the constructor; the packed-data candidates and the pass-through list
        /// reuse these same InputColumn instances, so selection flags are shared.
        /// </summary>
        private readonly ObservableCollection<InputColumn> _inputColumns;
        private ObservableCollection<InputColumn> _packedDataColumns;
        private InputColumn _packedDataColumn;
        private ObservableCollection<InputColumn> _inputColumnsToIncludeInOutput;
        private readonly IDTSOutput100 _unpackedOutput;
        private PackedDataFormatEnum _packedDataFormat = PackedDataFormatEnum.Delimited;
        private IFormatSettings _settingsViewModel;
        private List<ListItem> _packedDataFormats;
        /// <summary>
        /// The unpacked output sits at position 1 of OutputCollection; the Delimited settings view
        /// model is given the same index.
        /// </summary>
        private const int UnpackedOutputIndex = 1;
        private List<ListItem> _errorRowDispositions;
        private RelayCommand _closeCommand;
        private DTSRowDisposition _errorRowDisposition;
        private bool _isTestUnpackVisible;
        private DataTable _testResults;
        private ObservableCollection<ListItem> _uiSteps;
        private bool _isGeneralVisible;
        private bool _isSettingsVisible;

        /// <summary>
        /// Every step runs inside one try, so if any metadata call throws, the error is shown and
        /// the fields after that step keep their defaults.
        /// </summary>
        public UnpackDataViewModel(IDTSComponentMetaData100 metaData, ITfDialogService dialogService)
        {
            _dialogService = dialogService;
            try
            {

                _metaData = metaData;
                // The OutputCollection indexer throws if the component has no output at index 1;
                // the catch below reports it.
                _unpackedOutput = _metaData.OutputCollection[UnpackedOutputIndex];

                _designTimeComponent = _metaData.Instantiate();

                // Must run before any of the lazy column lists are read, since they filter or walk
                // this collection.
                _inputColumns = BuildVirtualInputColumns();

                SaveCommand = new RelayCommand(Save);
                ChangeFormatCommand = new RelayCommand<PackedDataFormatEnum>(ChangeFormat);
                RunTestCommand = new RelayCommand(RunTest);
                ToggleInputColumnsCommand = new RelayCommand(ToggleInputColumnsSelected);

                // The stored format is read as an int, with Delimited passed as the default, and
                // then cast back to the enum.
                var packedDataFormat = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Packed Data Format", (int)PackedDataFormatEnum.Delimited);
                _packedDataFormat = (PackedDataFormatEnum)packedDataFormat;


                // Reading UiSteps here builds the step list, so the Settings step title matches
                // the stored format from the start.
                SetSettingsStepName(_packedDataFormat);
                TestText = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Test Text", string.Empty);
                // Assigned to the field directly, so no change notification is raised while the
                // dialog is still being built.
                _settingsViewModel = GetFormatViewModel(_packedDataFormat);
                _errorRowDisposition = _metaData.InputCollection[0].ErrorRowDisposition;
                // The dialog opens on the General step; the other two visibility flags stay false.
                IsGeneralVisible = true;
            }
            catch (Exception e)
            {
                dialogService.ShowErrorMessage(e.Message, "Error");
            }
        }

        /// <summary>
        /// Built once and then kept, because SetSettingsStepName edits the Text of the Settings
        /// entry in place.
        /// </summary>
        public ObservableCollection<ListItem> UiSteps
        {
            get
            {
                if (_uiSteps != null)
                {
                    return _uiSteps;
                }

                _uiSteps = new ObservableCollection<ListItem>()
                {
                    new ListItem("File Format", UiStep.General),
                    new ListItem("Settings / Columns", UiStep.Settings),
                    new ListItem("Test Unpack", UiStep.TestUnpack)
                };

                return _uiSteps;
            }
        }

        public bool IsGeneralVisible
        {
            get { return _isGeneralVisible; }
            set
            {
                _isGeneralVisible = value;
                RaisePropertyChanged(() => IsGeneralVisible);
            }
        }

        public bool IsSettingsVisible
        {
            get { return _isSettingsVisible; }
            set
            {
                _isSettingsVisible = value;
                RaisePropertyChanged(() => IsSettingsVisible);
            }
        }

        /// <summary>
        /// Unlike the other two flags, this one only raises a notification when the value really
        /// changes.
        /// </summary>
        public bool IsTestUnpackVisible
        {
            get { return _isTestUnpackVisible; }
            set
            {
                if (_isTestUnpackVisible == value)
                {
                    return;
                }
                _isTestUnpackVisible = value;
                RaisePropertyChanged(() => IsTestUnpackVisible);
            }
        }

        /// <summary>
        /// The numeric values are what ListItem.Value holds, and StepChanged casts them back into
        /// this enum.
        /// </summary>
        public enum UiStep
        {
            [Description("General")]
            General = 1,
            [Description("Settings / Columns")]
            Settings = 2,
            [Description("Test Unpack")]
            TestUnpack = 3
        }

        /// <summary>
        /// Exactly one flag ends up true for a known step; for example, Settings (2) sets
        /// IsSettingsVisible and clears General and TestUnpack.
        /// </summary>
        public void StepChanged(ListItem item)
        {
            var step = (UiStep)item.Value;
            IsGeneralVisible = step == UiStep.General;
            IsSettingsVisible = step == UiStep.Settings;
            IsTestUnpackVisible = step == UiStep.TestUnpack;
        }

        public IFormatSettings SettingsViewModel
        {
            get { return _settingsViewModel; }
            set
            {
                _settingsViewModel = value;
                RaisePropertyChanged(() => SettingsViewModel);
            }
        }

        public DataTable TestResults
        {
            get { return _testResults; }
            set
            {
                _testResults = value;
                RaisePropertyChanged(() => TestResults);
            }
        }

        /// <summary>
        /// Plain auto-property with no notification; RunTest reads it and Save stores it in the
        /// "Test Text" custom property.
        /// </summary>
        public string TestText { get; set; }

        public InputColumn PackedDataColumn
        {
            // The first time it is read, it picks the first candidate whose copied properties
            // include the "Is Packed Data Column" marker written by SavePackedColumn. Only the
            // name is checked, not the value, and a null result is searched again on the next
            // read.
            get { return _packedDataColumn ?? (_packedDataColumn = InputColumnsForPackedData.FirstOrDefault(x => x.Properties.Any(y => y.Name == "Is Packed Data Column"))); }
            set
            {
                _packedDataColumn = value;
                RaisePropertyChanged(() => PackedDataColumn);
            }
        }

        /// <summary>
        /// Only string, text and image columns can be chosen as the packed-data source; the
        /// filtered list is cached after the first read.
        /// </summary>
        public ObservableCollection<InputColumn> InputColumnsForPackedData
        {
            get
            {
                if (_packedDataColumns != null)
                {
                    return _packedDataColumns;
                }

                _packedDataColumns = new ObservableCollection<InputColumn>();

                foreach (var column in _inputColumns.Where(x => x.DataType == DataType.DT_STR ||
                                                                x.DataType == DataType.DT_WSTR ||
                                                                x.DataType == DataType.DT_NTEXT ||
                                                                x.DataType == DataType.DT_TEXT
                                                                || x.DataType == DataType.DT_IMAGE))
                {
                    _packedDataColumns.Add(column);
                }

                return _packedDataColumns;
            }
        }

        /// <summary>
        /// On first read, each column is marked selected when some unpacked output column links
        /// back to its lineage ID, which restores the choices from the last save.
        /// </summary>
        public ObservableCollection<InputColumn> InputColumnsToIncludeInOutput
        {
            get
            {
                if (_inputColumnsToIncludeInOutput != null)
                {
                    return _inputColumnsToIncludeInOutput;
                }
                _inputColumnsToIncludeInOutput = new ObservableCollection<InputColumn>();

                foreach (var inputColumn in _inputColumns)
                {
                    var output = FindOutputByLineageIDProperty(inputColumn.LineageID);
                    var isSelected = output != null;
                    inputColumn.IsSelected = isSelected;

                    _inputColumnsToIncludeInOutput.Add(inputColumn);
                }

                return _inputColumnsToIncludeInOutput;
            }
            // ToggleInputColumnsSelected assigns a new collection here so that bound lists
            // refresh.
            set
            {
                _inputColumnsToIncludeInOutput = value;
                RaisePropertyChanged(() => InputColumnsToIncludeInOutput);
            }
        }

        public DTSRowDisposition ErrorRowDisposition
        {
            get { return _errorRowDisposition; }
            set
            {
                _errorRowDisposition = value;
                RaisePropertyChanged(() => ErrorRowDisposition);
            }
        }

        public List<ListItem> ErrorRowDispositions
        {
            get
            {
                if (_errorRowDispositions == null)
                {
                    _errorRowDispositions = GetListOfItemsFromEnum(typeof(DTSRowDisposition));
                }
                return _errorRowDispositions;
            }
        }

        /// <summary>
        /// Changing the format replaces the settings view model with a new instance for that format
        /// and retitles the Settings step.
        /// </summary>
        public PackedDataFormatEnum PackedDataFormat
        {
            get { return _packedDataFormat; }
            set
            {
                _packedDataFormat = value;
                SettingsViewModel = GetFormatViewModel(_packedDataFormat);
                SetSettingsStepName(_packedDataFormat);
                RaisePropertyChanged(() => PackedDataFormat);
            }
        }

        private void SetSettingsStepName(PackedDataFormatEnum packedDataFormat)
        {
            // The Settings entry always exists in UiSteps, so FirstOrDefault finds it; for Json
            // the step reads "Json Properties".
            UiSteps.FirstOrDefault(x => (UiStep)x.Value == UiStep.Settings).Text = string.Format("{0} Properties", Enum.GetName(typeof(PackedDataFormatEnum),packedDataFormat));
            RaisePropertyChanged(()=>UiSteps);
        }

        public List<ListItem> PackedDataFormats
        {
            get { return _packedDataFormats ?? (_packedDataFormats = GetListOfItemsFromEnum(typeof(PackedDataFormatEnum))); }
        }

        /// <summary>
        /// Reads "Deselect All Columns" only when every column is selected. A mix, no selection or
        /// an empty list (where All is true) gives "Select All Columns"; for example, 2 of 3
        /// selected gives "Select All Columns".
        /// </summary>
        public string SelectAllColumnsCaption
        {
            get
            {
                var caption = "Deselect All Columns";

                if (InputColumnsToIncludeInOutput == null)
                {
                    return caption;
                }

                if (InputColumnsToIncludeInOutput.Any(x => x.IsSelected) &&
                    InputColumnsToIncludeInOutput.Any(x => !x.IsSelected) || InputColumnsToIncludeInOutput.All(x => !x.IsSelected))
                {
                    caption = "Select All Columns";
                }

                return caption;
            }
        }

        public RelayCommand ToggleInputColumnsCommand { get; private set; }
        
        /// <summary>
        /// Does nothing until the pass-through list has been built by its getter.
        /// </summary>
        public void ToggleInputColumnsSelected()
        {
            if (_inputColumnsToIncludeInOutput == null)
            {
                return;
            }

            var includedInputColumns = _inputColumnsToIncludeInOutput.ToList();

            // The three clauses come down to "not every column is selected": all selected gives
            // false and clears every flag, while a mix or none selected gives true and selects
            // every column.
            var selectAll = !includedInputColumns.Any(x => x.IsSelected) ||
                            (includedInputColumns.Any(x => x.IsSelected) && includedInputColumns.Any(x => !x.IsSelected)) ||
                            includedInputColumns.All(x => !x.IsSelected);

            foreach (var inputColumn in includedInputColumns)
            {
                inputColumn.IsSelected = selectAll;
            }

            // The InputColumn objects are the same ones, but a new collection instance goes
            // through the setter so the bound view sees a change; the caption depends on the new
            // flags, so it is notified too.
            InputColumnsToIncludeInOutput = new ObservableCollection<InputColumn>(includedInputColumns);
            RaisePropertyChanged(() => SelectAllColumnsCaption);
        }

        public RelayCommand SaveCommand { get; private set; }
        public RelayCommand RunTestCommand { get; private set; }

        /// <summary>
        /// Tests the current, unsaved settings: builds an unpacker from the settings view model,
        /// makes one DataTable column per unpacked column name, and turns each unpacked dictionary
        /// into a row. Empty test text leaves the previous results in place.
        /// </summary>
        public void RunTest()
        {
            if (string.IsNullOrEmpty(TestText))
            {
                return;
            }

            try
            {
                var unpacker = GetUnpacker(PackedDataFormat);

                // The DataTable column names come from the same UnpackedOutputColumns that
                // GetUnpacker uses as dictionary keys.
                var unpackedColumns = SettingsViewModel.UnpackedOutputColumns;

                var testResults = new DataTable();

                foreach (var column in unpackedColumns.Select(setting => new DataColumn(setting.Name)))
                {
                    testResults.Columns.Add(column);
                }

                // The result is a list of dictionaries, one dictionary per unpacked row
                // keyed by column name.
                var unpackedData = unpacker.UnpackData(TestText);

                foreach (Dictionary<string, object> data in unpackedData)
                {
                    var row = testResults.NewRow();
                    foreach (var kvp in data)
                    {
                        // Null values are shown as empty strings. A key that is not a DataTable
                        // column makes the row indexer throw, which ends up in the catch below.
                        row[kvp.Key] = kvp.Value ?? string.Empty;
                    }
                    testResults.Rows.Add(row);
                }

                TestResults = testResults;
            }
            catch (Exception e)
            {
                // Any failure, such as bad delimiter settings or input that does not parse, is
                // shown as a message and keeps the previous results.
                _dialogService.ShowMessage(string.Format("An error occurred while running the test. Error was '{0}'", e.Message), "Test Failed");
            }
        }

        public ICommand CloseCommand
        {
            // Built lazily on first read; CanClose always returns true, so the command is always
            // enabled.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(() => Close(), () => CanClose())); }
        }

        public event EventHandler RequestClose;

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
        public RelayCommand<PackedDataFormatEnum> ChangeFormatCommand { get; private set; }

        /// <summary>
        /// Builds the unpacker from the settings dictionary of the current settings view model.
        /// ToDictionary throws if two unpacked columns share a name.
        /// </summary>
        private IUnpacker GetUnpacker(PackedDataFormatEnum packedDataFormat)
        {
            var settings = SettingsViewModel.Settings;
            switch (packedDataFormat)
            {
                case PackedDataFormatEnum.Delimited:
                    // Delimited columns map each name to ColumnMetadata converted to an int.
                    // Convert.ToChar on a string throws unless it is exactly one character long.
                    return new DelimitedUnpacker(SettingsViewModel.UnpackedOutputColumns.ToDictionary(column => column.Name, column => Convert.ToInt32(column.ColumnMetadata)),
                                                           Convert.ToChar(settings["ColumnDelimiter"]),
                                                           Convert.ToChar(settings["RowDelimiter"]),
                                                           Convert.ToBoolean(settings["DoesDataContainHeaders"]),
                                                           Convert.ToChar(settings["TextQualifier"]));
                case PackedDataFormatEnum.Xml:
                    // For Xml, each column's metadata is used as a string, together with the root
                    // XPath query and the namespace list from the settings.
                    return new XmlUnpacker(SettingsViewModel.UnpackedOutputColumns.ToDictionary(column => column.Name, column => (string)column.ColumnMetadata),
                                                     (string)settings["RootXPathQuery"],
                                                     (List<XmlNamespace>)settings["Namespaces"]);
                case PackedDataFormatEnum.Json:
                    // For Json, each column's metadata is used as a string, together with the root
                    // token path.
                    return new JsonUnpacker(SettingsViewModel.UnpackedOutputColumns.ToDictionary(column => column.Name, column => (string)column.ColumnMetadata),
                                                      (string)settings["RootTokenPath"]);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Each call creates a new settings view model over the same metadata and dialog service.
        /// </summary>
        private IFormatSettings GetFormatViewModel(PackedDataFormatEnum packedDataFormat)
        {
            switch (packedDataFormat)
            {

                case PackedDataFormatEnum.Delimited:
                    return new DelimitedFormatSettingsViewModel(_metaData, _dialogService, UnpackedOutputIndex);
                case PackedDataFormatEnum.Xml:
                    return new XmlFormatSettingsViewModel(_metaData, _dialogService);
                case PackedDataFormatEnum.Json:
                    return new JsonFormatSettingsViewModel(_metaData, _dialogService);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Creates one InputColumn for every column in the virtual input, that is, every upstream
        /// column available to the component. Only columns already added as read-only inputs get
        /// IsInputColumn and a copy of their custom properties, which is how the packed-data marker
        /// reaches PackedDataColumn.
        /// </summary>
        private ObservableCollection<InputColumn> BuildVirtualInputColumns()
        {
            var virtualInput = _metaData.InputCollection[0].GetVirtualInput();

            var columns = new ObservableCollection<InputColumn>();

            foreach (IDTSVirtualInputColumn100 virtualColumn in virtualInput.VirtualInputColumnCollection)
            {
                var inputColumn = new InputColumn()
                                  {
                                      Name = virtualColumn.Name,
                                      LineageID = virtualColumn.LineageID,
                                      DataType = virtualColumn.DataType
                                  };

                if (virtualColumn.UsageType == DTSUsageType.UT_READONLY)
                {
                    inputColumn.IsInputColumn = true;
                    // The column is already part of the input because its usage type is read-only,
                    // so the lookup by lineage ID finds it.
                    var inputDefinition = _metaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(virtualColumn.LineageID);

                    foreach (IDTSCustomProperty100 customProperty in inputDefinition.CustomPropertyCollection)
                    {
                        inputColumn.Properties.Add(new CustomProperty
                        {
                            Name = customProperty.Name,
                            Value = customProperty.Value
                        });
                    }
                }

                columns.Add(inputColumn);
            }
            return columns;
        }

        private void ChangeFormat(PackedDataFormatEnum format)
        {
            PackedDataFormat = format;
        }

        /// <summary>
        /// Concatenates the messages from all checks; an empty string means Save may go on.
        /// </summary>
        private string Validate()
        {
            var validationErrors = string.Empty;

            if (PackedDataColumn == null)
            {
                validationErrors += "Please choose the 'Column With Packed Data'\n.";
            }

            validationErrors += SettingsViewModel.Validate();
            validationErrors += CheckForDuplicateNames();

            return validationErrors;
        }

        /// <summary>
        /// Compares each selected pass-through column with the unpacked output names using
        /// case-sensitive ==, so "Id" and "Id" are reported but "id" and "Id" are not.
        /// </summary>
        private string CheckForDuplicateNames()
        {
            var validationErrors = string.Empty;

            var outputColumns = SettingsViewModel.UnpackedOutputColumns;

            foreach(var column in InputColumnsToIncludeInOutput.Where(x=>x.IsSelected))
            {
                var duplicateColumnName = outputColumns.FirstOrDefault(x => x.Name == column.Name);

                if (duplicateColumnName != null)
                {
                    validationErrors += string.Format("Input column '{0}' was selected to be included in the Unpacked Output and has the same name as the Unpacked Output Column '{1}'. Change the name of the Unpacked Output Column.\n", column.Name, duplicateColumnName.Name);
                }
            }

            return validationErrors;
        }

        /// <summary>
        /// The order matters. Validation comes first so a failure changes no metadata. The old
        /// packed column is cleared before the new one is added, and the pass-through columns are
        /// written after the packed column so they can tell it apart.
        /// </summary>
        private void Save()
        {
            try
            {
                var validationErrors = Validate();

                if (!string.IsNullOrEmpty(validationErrors))
                {
                    _dialogService.ShowMessage(validationErrors, "Validation Failed");
                    return;
                }

                var input = _metaData.InputCollection[0];
                var virtualInput = input.GetVirtualInput();

                // If this ran after SavePackedColumn and the user kept the same column, it would
                // remove the input column and marker just written.
                ClearCurrentPackedColumn(input);

                SavePackedColumn(virtualInput, input);

                // The enum is stored here and read back as an int by the constructor.
                _metaData.CustomPropertyCollection["Packed Data Format"].Value = _packedDataFormat;
                _metaData.CustomPropertyCollection["Test Text"].Value = TestText;
                input.ErrorRowDisposition = ErrorRowDisposition;

                SaveInputColumnsToInclude(virtualInput, input);

                SettingsViewModel.Save();
                
                // Closing only happens after every metadata write has succeeded; any exception
                // before this point is reported and the dialog stays open.
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception e)
            {
                _dialogService.ShowErrorMessage(e.Message, "Error Occurred");
            }
        }

        /// <summary>
        /// First removes links for deselected columns, then writes input and output columns for the
        /// selected ones.
        /// </summary>
        private void SaveInputColumnsToInclude(IDTSVirtualInput100 virtualInput, IDTSInput100 input)
        {
            //Check for unselected columns to remove from columns to include
            foreach (var column in InputColumnsToIncludeInOutput.Where(x => !x.IsSelected))
            {
                // Only columns already added as read-only inputs can have anything to remove.
                if (virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(column.LineageID).UsageType == DTSUsageType.UT_READONLY)
                {
                    var includedInput = input.InputColumnCollection.GetInputColumnByLineageID(column.LineageID);
                    var includedOutput = FindOutputByLineageIDProperty(column.LineageID);

                    if (includedOutput == null)
                    {
                        continue;
                    }
                    // The packed-data column has to stay in the input as the unpack source, so
                    // only its link property and its output column are removed. PackedDataColumn
                    // is not null here because Validate checked it.
                    if (column.LineageID == PackedDataColumn.LineageID)
                    {
                        var lineageIDProperty = MetadataHelpers.GetCustomPropertyInCollection(includedOutput.CustomPropertyCollection, "Input Column Lineage Id");
                        if (lineageIDProperty == null)
                        {
                            return;
                        }
                        includedOutput.CustomPropertyCollection.RemoveObjectByID(lineageIDProperty.ID);
                        _unpackedOutput.OutputColumnCollection.RemoveObjectByID(includedOutput.ID);
                    }
                    else
                    {
                        input.InputColumnCollection.RemoveObjectByID(includedInput.ID);
                        _unpackedOutput.OutputColumnCollection.RemoveObjectByID(includedOutput.ID);
                    }
                }
            }

            // Every selected column is set as a read-only input again and gets a linked output
            // column, either reused or new.
            foreach (var column in InputColumnsToIncludeInOutput.Where(x => x.IsSelected))
            {
                var savedInputColumn = SaveIncludedInputColumn(column, virtualInput, input);
                SaveIncludedOutputColumn(savedInputColumn);
            }
        }

        private IDTSInputColumn100 SaveIncludedInputColumn(InputColumn column, IDTSVirtualInput100 virtualInput, IDTSInput100 input)
        {
            var virtualInputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(column.LineageID);

            // SetUsageType adds the upstream column to the input, or keeps it there, and returns
            // the resulting input column.
            return _designTimeComponent.SetUsageType(input.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY);

        }

        /// <summary>
        /// Output columns link back to their source by storing "#&lt;lineageId&gt;" in the "Input
        /// Column Lineage Id" property; for example, "#42" has the "#" removed and matches lineage
        /// ID 42.
        /// </summary>
        private IDTSOutputColumn100 FindOutputByLineageIDProperty(int lineageId)
        {

            foreach (IDTSOutputColumn100 outputColumn in _unpackedOutput.OutputColumnCollection)
            {
                // Columns with no custom properties are skipped without calling the throwing
                // indexer.
                if (outputColumn.CustomPropertyCollection.Count > 0)
                {
                    IDTSCustomProperty100 customProperty = null;
                    try
                    {
                        // The collection indexer throws when the property is missing; the empty
                        // catch treats that as no link.
                        customProperty = outputColumn.CustomPropertyCollection["Input Column Lineage Id"];
                    }
                    catch
                    {
                    }

                    if (customProperty != null && customProperty.Value.ToString().StartsWith("#") &&
                        Convert.ToInt32(customProperty.Value.ToString().Replace("#", string.Empty)) == lineageId)
                    {
                        return outputColumn;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Reuses the output column already linked to this input column, or creates one with the
        /// input column's name and data type, length, precision, scale and code page.
        /// </summary>
        private void SaveIncludedOutputColumn(IDTSInputColumn100 column)
        {
            IDTSOutputColumn100 outputColumn = null;
            try
            {
                outputColumn = FindOutputByLineageIDProperty(column.LineageID);
            }
            catch { }

            if (outputColumn == null)
            {
                outputColumn = _unpackedOutput.OutputColumnCollection.New();
                outputColumn.Name = column.Name;
                outputColumn.SetDataTypeProperties(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage);
            }

            // Clears every custom property so the column ends up with exactly one link property.
            outputColumn.CustomPropertyCollection.RemoveAll();

            var customProperty = MetadataHelpers.CreateCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Input Column Lineage Id", "Input Column Lineage Id", string.Format("#{0}", column.LineageID), string.Empty, false);
            // ContainsID marks the "#"-prefixed value as a lineage ID reference for SSIS.
            customProperty.ContainsID = true;
        }

        /// <summary>
        /// Adds the chosen column to the input as read-only and tags it with the marker that
        /// BuildVirtualInputColumns and PackedDataColumn look for when the dialog is next opened.
        /// </summary>
        private void SavePackedColumn(IDTSVirtualInput100 virtualInput, IDTSInput100 input)
        {
            var virtualInputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(PackedDataColumn.LineageID);
            var inputColumn = _designTimeComponent.SetUsageType(input.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY);
            MetadataHelpers.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "Is Packed Data Column", "Is Packed Data Column", true, string.Empty, false);
        }

        /// <summary>
        /// Finds the previously marked column from the properties copied when the dialog was built,
        /// so edits made in this session do not affect which column is cleared. When no column was
        /// marked yet, there is nothing to clear.
        /// </summary>
        private void ClearCurrentPackedColumn(IDTSInput100 input)
        {
            var packedDataColumn = InputColumnsForPackedData.FirstOrDefault(x => x.Properties.Any(y => y.Name == "Is Packed Data Column"));

            if (packedDataColumn == null)
            {
                return;
            }

            var currentPackedDataColumn = input.InputColumnCollection.GetInputColumnByLineageID(packedDataColumn.LineageID);
            // The marker and any other properties are dropped before the input column is removed;
            // SavePackedColumn then adds the chosen column again with a new marker.
            currentPackedDataColumn.CustomPropertyCollection.RemoveAll();
            input.InputColumnCollection.RemoveObjectByID(currentPackedDataColumn.ID);
        }
    }
}
