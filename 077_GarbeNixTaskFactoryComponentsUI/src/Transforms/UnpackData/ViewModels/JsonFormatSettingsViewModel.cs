/*
 * Lets a user edit the JSON unpack settings of a data-flow component: the root token path and the
 * columns of the component's second output, each mapped to a token path. The constructor reads the
 * current root path from the output's custom properties. UnpackedOutputColumns copies the editable
 * metadata columns into a bindable collection the first time it is read. The add and remove
 * commands change only that collection and a list of removed columns. Validate reports problems as
 * one string, and Save writes the path, the deletions and every listed column back into the
 * metadata.
 */
using System.Collections.ObjectModel;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Models;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;


namespace GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Windows.Forms;
    using static GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers.JsonUnpacker;

    public class JsonFormatSettingsViewModel : TfViewModelBase, IFormatSettings
    {
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private readonly IDTSOutput100 _unpackedOutput;
        /// <summary>
        /// Stays null until UnpackedOutputColumns is first read. After that it is the working copy
        /// that the commands edit and that Save writes back.
        /// </summary>
        private ObservableCollection<OutputColumn> _outputColumns;
        /// <summary>
        /// Columns the user confirmed for deletion. They leave the metadata only when
        /// SaveOutputColumns runs, so cancelling before Save changes nothing.
        /// </summary>
        private List<OutputColumn> _removedColumns;
        private string _rootTokenPath = string.Empty;
        private List<ListItem> _tokenTypes;
        private List<ListItem> _dataTypes;

        public JsonFormatSettingsViewModel(IDTSComponentMetaData100 metaData, ITfDialogService dialogService)
        {
            _metaData = metaData;
            _dialogService = dialogService;
            // Index 1 is the second output; its columns and custom properties are the only
            // metadata this model reads or writes.
            _unpackedOutput = _metaData.OutputCollection[1];
            _removedColumns = new List<OutputColumn>();
            // Falls back to an empty string when the output has no "Root Token Path" property yet.
            _rootTokenPath = MetadataHelpers.GetCustomPropertyValueInCollection(
                _unpackedOutput.CustomPropertyCollection, "Root Token Path", "");

            AddOutputCommand = new RelayCommand(AddOutput);
            RemoveOutputCommand = new RelayCommand<OutputColumn>(RemoveOutput);
        }

        /// <summary>
        /// A new dictionary is built on each read. Its key "RootTokenPath" has no spaces, unlike
        /// the metadata property name.
        /// </summary>
        public Dictionary<string, object> Settings
        {
            get
            {
                return new Dictionary<string, object>
                {
                    {"RootTokenPath", RootTokenPath}
                };
            }
        }

        public RelayCommand AddOutputCommand { get; private set; }

        public RelayCommand<OutputColumn> RemoveOutputCommand { get; private set; }

        [SuppressMessage("Microsoft.Usage", "CA2241:ProvideCorrectArgumentsToFormattingMethods")]
        private void AddOutput()
        {
            // Requires UnpackedOutputColumns to have been read once, because that getter creates
            // _outputColumns.
            _outputColumns.Add(
                new OutputColumn
                {
                    ColumnMetadata = string.Empty,
                    LineageID = 0,
                    DataType = DataType.DT_WSTR,
                    Length = 0,
                    Scale = 0,
                    Precision = 0,
                    Name = "NewColumn"
                });

            RaisePropertyChanged(() => UnpackedOutputColumns);
        }

        [SuppressMessage("Reliability", "CA2000: Dispose objects before losing scope")]
        private void RemoveOutput(OutputColumn output)
        {
            try
            {
                var result = _dialogService.ShowMessage(
                    "Are you sure you want to delete this output?", "Delete Output?",
                    MessageBoxButtons.YesNo);

                if (result != DialogResult.Yes)
                {
                    return;
                }

                // Recorded before it leaves the visible list, so Save can still find and delete
                // the metadata column by its lineage ID.
                _removedColumns.Add(output);
                _outputColumns.Remove(output);
                RaisePropertyChanged(() => UnpackedOutputColumns);
            }
            catch (Exception x)
            {
                // Any exception from the dialog or the removal is shown to the user instead of
                // propagating to the caller.
                _dialogService.ShowErrorMessage(x.Message, "Error occurred removing output");
            }
        }

        public string Validate()
        {
            // Messages are appended, so an empty result means every column passed. For example,
            // one column "A" with a blank path yields "You must define an token path for A.\n"
            // plus any data-type text.
            var message = string.Empty;
            foreach (var col in UnpackedOutputColumns)
            {
                if (string.IsNullOrEmpty(col.ColumnMetadata.ToString()))
                {
                    message += string.Format(CultureInfo.InvariantCulture,
                        "You must define an token path for {0}.\n", col.Name);
                }

                // Appended for every column, even when its path check already failed, so one
                // column can add two messages.
                message += ValidateForDatatype(col);
            }

            return message;
        }

        public void Save()
        {
            //remove old props
            foreach (var prop in _unpackedOutput.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Where(
                x => x.Name != "Root Token Path"))
            {
                _unpackedOutput.CustomPropertyCollection.RemoveObjectByID(prop.ID);
            }

            // The Value assignment afterwards writes the current path onto whatever property the
            // helper returns.
            MetadataHelpers.CreateCustomPropertyInCollection(_unpackedOutput.CustomPropertyCollection,
                "Root Token Path", "Root Token Path", _rootTokenPath, string.Empty, false).Value = _rootTokenPath;

            SaveOutputColumns();
        }

        private void SaveOutputColumns()
        {
            //remove deleted cols
            foreach (var col in _removedColumns.Where(x => x.LineageID > 0))
            {
                IDTSOutputColumn100 outputColumn = null;

                outputColumn = _unpackedOutput.OutputColumnCollection.GetOutputColumnByLineageID(col.LineageID);

                _unpackedOutput.OutputColumnCollection.RemoveObjectByID(outputColumn.ID);
            }

            //add newly created columns
            foreach (var col in UnpackedOutputColumns)
            {
                IDTSOutputColumn100 outputColumn = null;

                try
                {
                    // For a new column (LineageID 0) the lookup fails. The empty catch leaves
                    // outputColumn null, and the next block creates the column.
                    outputColumn = _unpackedOutput.OutputColumnCollection.GetOutputColumnByLineageID(col.LineageID);
                }
                catch
                {
                }

                if (outputColumn == null)
                {
                    outputColumn = _unpackedOutput.OutputColumnCollection.New();
                }

                outputColumn.Name = col.Name;
                // Only DT_STR and DT_TEXT take a code page; here 1252 is always used for them, and
                // every other type gets 0.
                var CodePage = col.DataType == DataType.DT_STR || col.DataType == DataType.DT_TEXT ? 1252 : 0;
                outputColumn.SetDataTypeProperties(col.DataType, col.Length, col.Precision, col.Scale,
                    CodePage);

                // All of the column's custom properties are cleared, so afterwards "Token Path" is
                // the only one it carries.
                outputColumn.CustomPropertyCollection.RemoveAll();

                var pathProperty = outputColumn.CustomPropertyCollection.New();
                pathProperty.Name = "Token Path";
                pathProperty.Value = col.ColumnMetadata.ToString();
            }
        }

        public ObservableCollection<OutputColumn> UnpackedOutputColumns
        {
            get
            {
                // Built once. Later adds and removes act on this same instance, so a second read
                // never reloads the metadata.
                if (_outputColumns != null)
                {
                    return _outputColumns;
                }

                _outputColumns = new ObservableCollection<OutputColumn>();
                foreach (IDTSOutputColumn100 outputColumn in _unpackedOutput.OutputColumnCollection)
                {
                    var SelectedIndex = MetadataHelpers.GetCustomPropertyValueInCollection(
                        outputColumn.CustomPropertyCollection, "Token Path", string.Empty);

                    // A column is editable only when its "Input Column Lineage Id" property is
                    // empty or missing. Other columns are not listed, so Save neither updates nor
                    // deletes them.
                    var Changeable =
                        MetadataHelpers.GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection,
                            "Input Column Lineage Id", string.Empty) == string.Empty;

                    if (!Changeable)
                    {
                        continue;
                    }

                    _outputColumns.Add(new OutputColumn
                    {
                        ColumnMetadata = SelectedIndex,
                        LineageID = outputColumn.LineageID,
                        DataType = outputColumn.DataType,
                        Scale = outputColumn.Scale,
                        Precision = outputColumn.Precision,
                        Length = outputColumn.Length,
                        Name = outputColumn.Name
                    });
                }

                return _outputColumns;
            }
        }

        public string RootTokenPath
        {
            get { return _rootTokenPath; }
            set
            {
                _rootTokenPath = value;
                RaisePropertyChanged(() => RootTokenPath);
            }
        }

        /// <summary>
        /// Built once from RootTypeEnum and cached. Each item shows the member's
        /// DescriptionAttribute text if present, otherwise the member name.
        /// </summary>
        public List<ListItem> TokenTypes
        {
            get
            {
                if (_tokenTypes != null)
                {
                    return _tokenTypes;
                }

                var type = typeof(RootTypeEnum);
                var result = new List<ListItem>();

                foreach (var value in Enum.GetValues(type))
                {
                    var memInfo = value.GetType().GetField(value.ToString());
                    var attributes = (DescriptionAttribute[]) memInfo.GetCustomAttributes(
                        typeof(DescriptionAttribute), false);
                    var shortname = string.Empty;
                    if (attributes.Length > 0)
                    {
                        shortname = attributes[0].Description;
                    }
                    else
                    {
                        shortname = Enum.GetName(type, value);
                    }

                    result.Add(new ListItem {Value = value, Text = shortname});
                }

                _tokenTypes = result;
                return _tokenTypes;
            }
        }

        /// <summary>
        /// Same caching and naming rule as TokenTypes, applied to the DataType enum. A member with
        /// no DescriptionAttribute is listed under its enum name.
        /// </summary>
        public List<ListItem> DataTypes
        {
            get
            {
                if (_dataTypes != null)
                {
                    return _dataTypes;
                }

                var type = typeof(DataType);
                var result = new List<ListItem>();

                foreach (var value in Enum.GetValues(type))
                {
                    var memInfo = value.GetType().GetField(value.ToString());
                    var attributes = (DescriptionAttribute[]) memInfo.GetCustomAttributes(
                        typeof(DescriptionAttribute), false);
                    var shortname = string.Empty;
                    if (attributes.Length > 0)
                    {
                        shortname = attributes[0].Description;
                    }
                    else
                    {
                        shortname = Enum.GetName(type, value);
                    }

                    result.Add(new ListItem {Value = value, Text = shortname});
                }

                _dataTypes = result;
                return _dataTypes;
            }
        }
    }
}
