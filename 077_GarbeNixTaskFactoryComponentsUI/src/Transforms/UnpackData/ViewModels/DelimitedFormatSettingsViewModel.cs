/*
 * Edits the delimited-format settings and the list of unpacked columns for one output of an SSIS
 * pipeline component, as a dialog view model. The constructor reads the delimiter, header and
 * qualifier custom properties from the chosen output. UnpackedOutputColumns lazily copies that
 * output's columns into editable OutputColumn objects. The add and remove commands change that
 * list in memory only, and removals are queued in _removedColumns. Validate returns an empty
 * string when every check passes, and Save writes the settings back as custom properties and then
 * syncs the metadata columns, deleting the queued ones.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Models;
using System.Collections.ObjectModel;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.ViewModels
{
    public class DelimitedFormatSettingsViewModel : TfViewModelBase, IFormatSettings
    {
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private readonly IDTSOutput100 _unpackedOutput;
        private string _columnDelimiter = ",";
        private bool _doesDataContainHeaders;
        /// <summary>
        /// Holds the two characters backslash and n, the escaped text shown in the UI, not a
        /// newline. GetCharFromString turns it into the real character.
        /// </summary>
        private string _rowDelimiter = "\\n";
        private string _textQualifier = "\"";
        /// <summary>
        /// Left null until UnpackedOutputColumns first reads it, so AddOutput depends on that
        /// getter having run.
        /// </summary>
        private ObservableCollection<OutputColumn> _outputColumns;
        /// <summary>
        /// Columns removed in the UI, kept until Save deletes their metadata counterparts. Entries
        /// with LineageID 0 were never saved and are ignored there.
        /// </summary>
        private readonly List<OutputColumn> _removedColumns;
        private ObservableCollection<ListItem> _dataTypes;

        /// <summary>
        /// Built once and cached. Each DataType enum value becomes a ListItem whose text is its
        /// Description attribute, or else the enum member name.
        /// </summary>
        public ObservableCollection<ListItem> DataTypes
        {
            get
            {
                if (_dataTypes != null)
                    return _dataTypes;

                var type = typeof(DataType);
                var items = new ObservableCollection<ListItem>();
                foreach (var value in Enum.GetValues(type))
                {
                    // Reads the attribute from the enum member's field, because attributes on enum
                    // values live on the corresponding static field.
                    var attributes = value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof (DescriptionAttribute), false) as DescriptionAttribute[];
                    var name = string.Empty;
                    if (attributes!= null && attributes.Length > 0)
                    {
                        name = attributes[0].Description;
                    }
                    else
                    {
                        name = Enum.GetName(type, value);
                    }

                    items.Add(new ListItem { Value = value, Text = name});
                }

                _dataTypes = items;
                return _dataTypes;
            }
        }

        /// <summary>
        /// outputIndex selects the output in OutputCollection. Every later read and write goes
        /// through that single output.
        /// </summary>
        public DelimitedFormatSettingsViewModel(IDTSComponentMetaData100 metaData, ITfDialogService dialogService, int outputIndex)
        {
            _metaData = metaData;
            _dialogService = dialogService;
            _unpackedOutput = _metaData.OutputCollection[outputIndex];
            _removedColumns = new List<OutputColumn>();
            // Each fallback argument matches the field initializer's default, so an output without
            // the property gets the same value as a new instance.
            _columnDelimiter = MetadataHelpers.GetCustomPropertyValueInCollection(_unpackedOutput.CustomPropertyCollection, "Column Delimiter", ",");
            _doesDataContainHeaders = MetadataHelpers.GetCustomPropertyValueInCollection(_unpackedOutput.CustomPropertyCollection, "Does Data Contain Headers", false);
            _rowDelimiter = MetadataHelpers.GetCustomPropertyValueInCollection(_unpackedOutput.CustomPropertyCollection, "Row Delimiter", "\\n");
            _textQualifier = MetadataHelpers.GetCustomPropertyValueInCollection(_unpackedOutput.CustomPropertyCollection,
            "Quoted Text Character", "\"");

            AddOutputCommand = new RelayCommand(AddOutput);
            RemoveOutputCommand = new RelayCommand<OutputColumn>(RemoveOutput);
        }

        public RelayCommand AddOutputCommand { get; private set; }
        public RelayCommand<OutputColumn> RemoveOutputCommand { get; private set; }

        public bool DoesDataContainHeaders
        {
            get { return _doesDataContainHeaders; }

            set
            {
                _doesDataContainHeaders = value;
            }
        }
        public string TextQualifier
        {
            get { return _textQualifier; }
            set
            {
                _textQualifier = value;
            }
        }
        public string RowDelimiter
        {
            get { return _rowDelimiter; }
            set
            {
                _rowDelimiter = value;
            }
        }
        public string ColumnDelimiter
        {
            get { return _columnDelimiter; }
            set
            {
                _columnDelimiter = value;
            }
        }

        /// <summary>
        /// Built on first access and then reused, so later edits to the metadata are not reread.
        /// Only columns whose "Input Column Lineage Id" property is empty or missing are listed.
        /// </summary>
        public ObservableCollection<OutputColumn> UnpackedOutputColumns
        {
            get
            {
                if (_outputColumns != null)
                    return _outputColumns;

                _outputColumns = new ObservableCollection<OutputColumn>();

                foreach (IDTSOutputColumn100 o in _unpackedOutput.OutputColumnCollection)
                {
                    // The stored packed column index, defaulting to 0, becomes ColumnMetadata, the
                    // value that validation and SaveOutputColumns treat as the column index.
                    var customPropertyValue = MetadataHelpers.GetCustomPropertyValueInCollection(o.CustomPropertyCollection, "Packed Data Column Index", 0);
                    var lineageId = MetadataHelpers.GetCustomPropertyValueInCollection(o.CustomPropertyCollection, "Input Column Lineage Id", string.Empty);
                    if (lineageId == string.Empty)
                    {
                        _outputColumns.Add(new OutputColumn
                        {
                            ColumnMetadata = customPropertyValue,
                            LineageID = o.LineageID,
                            DataType = o.DataType,
                            Scale = o.Scale,
                            Precision = o.Precision,
                            Length = o.Length,
                            Name = o.Name
                        }
                        );
                    }
                }
                return _outputColumns;
            }
        }

        /// <summary>
        /// Retrieve the delimited format settings.
        /// </summary>
        public Dictionary<string, object> Settings
        {
            get
            {
                // Each character setting is unescaped to a single char. Text that does not reduce
                // to exactly one character arrives here as '\0'.
                var settings = new Dictionary<string, object>
                                   {
                                       {"DoesDataContainHeaders", DoesDataContainHeaders},
                                       {"ColumnDelimiter", GetCharFromString(ColumnDelimiter)},
                                       {"RowDelimiter", GetCharFromString(RowDelimiter)},
                                       {"TextQualifier", GetCharFromString(TextQualifier)},
                                   };
                return settings;
            }
        }

        /// <summary>
        /// Get the actual character value from the characters stored in the UI bindings (i.e. "\n"
        /// would return the newline character).
        /// </summary>
        /// <param name="charValue"></param>
        /// <returns></returns>
        private char GetCharFromString(string charValue)
        {
            char test;
            return char.TryParse(Regex.Unescape(charValue), out test) ? test : '\0';
        }

        /// <summary>
        /// Concatenates all messages, so an empty result means everything is valid. The
        /// single-character messages carry no trailing newline.
        /// </summary>
        public string Validate()
        {
            return "" +
                   ValidateSingleCharacter(_rowDelimiter, "Row delimiter") +
                   ValidateSingleCharacter(_columnDelimiter, "Column delimiter") +
                   ValidateSingleCharacter(_textQualifier, "Text qualifier") +
                   ValidateOutputColumns();
        }

        private string ValidateOutputColumns()
        {
            var validationMessage = string.Empty;
            // Reading the property here also forces the lazy column list to be built.
            foreach (var oc in UnpackedOutputColumns)
            {
                if (string.IsNullOrEmpty(oc.Name))
                {
                    validationMessage += "All columns must have a name\n";
                    // Stops at the first unnamed column, so that column's index and any later
                    // columns are not checked.
                    break;
                }

                if (!string.IsNullOrEmpty(oc.ColumnMetadata.ToString()))
                {
                    var result = 0;
                    // For example "3" passes, "-1" parses but is reported as below 0, and "x" is
                    // reported as an invalid index.
                    if (!Int32.TryParse(oc.ColumnMetadata.ToString(), out result))
                    {
                        validationMessage += string.Format(CultureInfo.InvariantCulture, "{0} has an invalid column index.\n", oc.Name);
                    }
                    else if (result < 0)
                    {
                        validationMessage += string.Format(CultureInfo.InvariantCulture, "{0} has a column index below 0\n.", oc.Name);
                    }
                }
                else
                {
                    validationMessage += string.Format(CultureInfo.InvariantCulture, "{0} must define a column index.\n", oc.Name);
                }

                // Adds whatever ValidateForDatatype returns for the column after the index checks.
                validationMessage += ValidateForDatatype(oc);
            }
            return validationMessage;
        }

        private string ValidateSingleCharacter(string characterValue, string characterName)
        {
            var validationMessage = string.Empty;
            if (string.IsNullOrEmpty(characterValue))
            {
                validationMessage += string.Format(CultureInfo.InvariantCulture, "{0} must contain a value", characterName);
            }
            else
            {
                char test;
                // Uses the same unescape-and-parse rule as GetCharFromString, so a value that
                // passes here never becomes '\0' in Settings.
                if (!char.TryParse(Regex.Unescape(characterValue), out test))
                {
                    validationMessage += string.Format(CultureInfo.InvariantCulture, "{0} should be a single character (e.g. | , ~ ) or escape character (e.g. \n or \u0010)", characterName);
                }
            }

            return validationMessage;
        }

        public void Save()
        {
            try
            {
                // Selects properties whose names are not in the list. The output's whole
                // collection is then cleared by RemoveAll anyway.
                var propertiesToRemove =
                    _unpackedOutput.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Where(
                        y => new[] {
                            "Row Delimiter", "Column Delimiter", "Column Delimiter", "Does Data Contain Headers", "Quoted Text Character"
                            }.All(x => !x.Equals(y.Name)));

                foreach (var propertyToRemove in propertiesToRemove)
                {
                    _unpackedOutput.CustomPropertyCollection.RemoveObjectByID(propertyToRemove.ID);
                }

                _unpackedOutput.CustomPropertyCollection.RemoveAll();

                // Properties are recreated under the same names the constructor reads, so saving
                // and reopening round-trips the values.
                var rowDelimiterCustomProperty = MetadataHelpers.CreateCustomPropertyInCollection(_unpackedOutput.CustomPropertyCollection, "Row Delimiter", "Row Delimiter", _rowDelimiter, string.Empty, true);
                rowDelimiterCustomProperty.Value = _rowDelimiter;

                var columnDelimiterCustomProperty = MetadataHelpers.CreateCustomPropertyInCollection(_unpackedOutput.CustomPropertyCollection, "Column Delimiter", "Column Delimiter", _columnDelimiter, string.Empty, true);
                columnDelimiterCustomProperty.Value = _columnDelimiter;

                var doesDataContainHeadersCustomProperty = MetadataHelpers.CreateCustomPropertyInCollection(_unpackedOutput.CustomPropertyCollection, "Does Data Contain Headers", "Does Data Contain Headers", _doesDataContainHeaders, string.Empty, true);
                doesDataContainHeadersCustomProperty.Value = _doesDataContainHeaders;

                var quotedTextCharacter = MetadataHelpers.CreateCustomPropertyInCollection(_unpackedOutput.CustomPropertyCollection, "Quoted Text Character", "Quoted Text Character", _textQualifier, string.Empty, true);
                quotedTextCharacter.Value = _textQualifier;

                SaveOutputColumns();
            }
            catch (Exception ex)
            {
                // Rethrows as a plain Exception that keeps only the inner message text.
                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not save Delimited Format Settings. Error was {0}", ex.Message));
            }
        }

        /// <summary>
        /// Deletions run before the update loop, so a removed column is not looked up again
        /// afterwards.
        /// </summary>
        private void SaveOutputColumns()
        {
            // delete removed columns
            foreach(var columnToDelete in _removedColumns.Where(x => x.LineageID > 0))
            {
                IDTSOutputColumn100 outputColumn = null;
                // Only columns that were loaded from or saved to metadata reach this lookup, since
                // unsaved ones carry LineageID 0.
                outputColumn = _unpackedOutput.OutputColumnCollection.GetOutputColumnByLineageID(columnToDelete.LineageID);
                _unpackedOutput.OutputColumnCollection.RemoveObjectByID(outputColumn.ID);
            }

            foreach (var outputColumn in UnpackedOutputColumns)
            {
                IDTSOutputColumn100 newOrUpdatedColumn = null;
                try
                {
                    // this is in a try catch because it tends to throw a generic COM error when not found
                    newOrUpdatedColumn = _unpackedOutput
                        .OutputColumnCollection
                        .GetOutputColumnByLineageID(outputColumn.LineageID);
                }
                catch
                {
                }

                // create a new output column if not found
                if (newOrUpdatedColumn == null)
                {
                    // New columns, including every column added with LineageID 0, get a fresh
                    // metadata column here.
                    newOrUpdatedColumn = _unpackedOutput.OutputColumnCollection.New();
                }

                newOrUpdatedColumn.Name = outputColumn.Name;
                // DT_STR and DT_TEXT columns are given code page 1252; every other type is saved
                // with code page 0.
                var codePage = outputColumn.DataType == DataType.DT_STR || outputColumn.DataType == DataType.DT_TEXT ? 1252 : 0;
                newOrUpdatedColumn.SetDataTypeProperties(outputColumn.DataType,
                    outputColumn.Length, outputColumn.Precision,
                    outputColumn.Scale,
                    codePage);

                // Clears every custom property on the column and writes back only the packed
                // index.
                newOrUpdatedColumn.CustomPropertyCollection.RemoveAll();
                var packedColumnProperty = newOrUpdatedColumn.CustomPropertyCollection.New();
                packedColumnProperty.Name = "Packed Data Column Index";
                // Convert.ToInt32 throws on index text that Validate would flag as invalid. Save
                // then wraps that error.
                packedColumnProperty.Value = Convert.ToInt32(outputColumn.ColumnMetadata);
            }
        }

        private void AddOutput()
        {
            // The new column's index defaults to the current count: with three columns listed, it
            // gets index 3. LineageID 0 marks it as not yet in the metadata.
            _outputColumns.Add(new OutputColumn
            {
                ColumnMetadata = _outputColumns.Count,
                LineageID = 0,
                DataType = DataType.DT_WSTR,
                Length = 0,
                Scale = 0,
                Precision = 0,
                Name = "NewColumn"
            });
            // Notifies bindings that the column collection changed.
            RaisePropertyChanged(() => UnpackedOutputColumns);
        }
        private void RemoveOutput(OutputColumn output)
        {
            try
            {
                if (_dialogService.ShowMessage("Are you sure you want to delete this output?", "Delete Output?", MessageBoxButtons.YesNo) != DialogResult.Yes)
                    return;

                // Queued so SaveOutputColumns can delete the matching metadata column. Nothing is
                // changed in the metadata until Save runs.
                _removedColumns.Add(output);
                _outputColumns.Remove(output);
                RaisePropertyChanged(() => UnpackedOutputColumns);
            }
            catch (Exception ex)
            {
                // Errors, including any from the confirmation dialog, are shown to the user
                // instead of propagating.
                _dialogService.ShowErrorMessage(ex.Message, "Error occurred removing output");
            }
        }
    }
}
