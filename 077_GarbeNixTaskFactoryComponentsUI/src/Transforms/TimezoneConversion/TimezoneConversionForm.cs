/*
 * Builds the design-time editor for a data-flow transform that converts a date column from one
 * timezone to another, using DevExpress controls and the SSIS pipeline design-time API. The
 * constructor fills the lookups and combo boxes, sets defaults and then calls
 * LoadCustomProperties, which overwrites the defaults with whatever the component's metadata
 * already holds. Each of the two timezones can come from a static value, a variable or an input
 * column, and the EditValueChanged handlers show the matching editor. On OK the form validates its
 * inputs and writes custom properties, column usage types and the single result column back to the
 * metadata. It then closes with DialogResult.OK. The `_isLoading` flag is shared between the
 * constructor and the variable combo handlers so that filling the combos does not trigger the
 * create-variable prompt.
 */
#region Using Directives

using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;

using GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion;

using DevExpress.LookAndFeel;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using DevExpress.Skins;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using System.IO;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Transforms.TimezoneConversion
{
    #region

    public partial class TimezoneConversionForm : BaseForm
    {
        /// <summary>
        /// Date types offered for the source, replace and output columns. GetAvailableDateDataTypes
        /// casts these members straight to DataType, so each numeric value must equal the DataType
        /// member of the same name.
        /// </summary>
        private enum AvailableDateType
        {
            DT_DATE = 7,
            DT_DBTIMESTAMP = 135,
            DT_DBTIMESTAMP2 = 304
        }

        #region Private Data

        
        /// <summary>
        /// Design-time context passed in by the host. Only `_variables`, `_metaData` and
        /// `_serviceProvider` are read after construction.
        /// </summary>
        private Connections _connections;
        private Variables _variables;
        private IDTSComponentMetaData100 _metaData;
        /// <summary>
        /// Design-time wrapper created from `_metaData` in the constructor. Every SetUsageType call
        /// goes through it, so it must exist before OKButton_Click or RemoveUnusedLineageIds run.
        /// </summary>
        private CManagedComponentWrapper _designTimeComponent;
        private IServiceProvider _serviceProvider;

        /// <summary>
        /// True only while the constructor fills the controls. The variable combo
        /// SelectedIndexChanged handlers check it so that loading items does not open the
        /// create-variable prompt.
        /// </summary>
        private bool _isLoading = false;

        #endregion

        #region Base Form Implementation

        /// <summary>
        /// Returns a fixed help key. The setter is empty, so any assignment is ignored.
        /// </summary>
        protected override string HelpLinkURL
        {
            get { return "taskfactory-help-timezoneconversion"; }
            set { }
        }

        /// <summary>
        /// Always reports true. The empty setter discards assignments, including the one made in
        /// the constructor.
        /// </summary>
        protected override bool IsProTask
        {
            get { return true; }
            set { }
        }

        #endregion

        /// <summary>
        /// Turns each AvailableDateType member into a DataType by its numeric value. The list comes
        /// out in ascending value order (DT_DATE, DT_DBTIMESTAMP, DT_DBTIMESTAMP2) because
        /// Enum.GetValues returns members sorted by value.
        /// </summary>
        private List<DataType> GetAvailableDateDataTypes()
        {
            List<DataType> availableDataTypes = new List<DataType>();
            foreach(AvailableDateType dataType in Enum.GetValues(typeof(AvailableDateType)))
            {
                availableDataTypes.Add((DataType)dataType);
            }
            return availableDataTypes;
        }

        #region Constructor

        /// <summary>
        /// Order matters here: skinning is applied before InitializeComponent, then the controls
        /// are filled and given defaults, and LoadCustomProperties runs last so that saved settings
        /// win over the defaults.
        /// </summary>
        public TimezoneConversionForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // Any exception from skin setup is swallowed, so the form still opens with the default
            // look.
            try
            {
                IsProTask = true;
                UserLookAndFeel.Default.SkinName = "Black";
                SkinManager.EnableFormSkins();
                LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch (Exception) { }

            InitializeComponent();

            // A failure in this block is shown as a message box and the form still opens, partly
            // filled. The finally clause clears `_isLoading` on both paths.
            try
            {
                _isLoading = true;

                _connections = connections;
                _variables = variables;
                _metaData = metaData;
                _serviceProvider = serviceProvider;
                // Creates the design-time component whose SetUsageType calls OKButton_Click and
                // RemoveUnusedLineageIds use to change column usage.
                _designTimeComponent = _metaData.Instantiate();

                // Timezone columns may only be string types, while the date source and replace
                // lookups use the date types from GetAvailableDateDataTypes.
                List<DataType> availableDataTypes = new List<DataType> { DataType.DT_STR, DataType.DT_WSTR };

                LoadVirtualColumnsIntoLookupEdit(_metaData, ReplaceColumnLookupEdit, GetAvailableDateDataTypes(), false);
                LoadVirtualColumnsIntoLookupEdit(_metaData, DataSourceColumnLookupEdit, GetAvailableDateDataTypes(), false);
                LoadVirtualColumnsIntoLookupEdit(_metaData, OriginalTimezoneColumnLookupEdit, availableDataTypes, false);
                LoadVirtualColumnsIntoLookupEdit(_metaData, ConvertedTimezoneColumnLookupEdit, availableDataTypes, false);

                // Setting SelectedIndex to 0 changes each radio group's EditValue to the first
                // item value, which runs the EditValueChanged handlers. Those handlers show the
                // static-value editor and the new-column controls as the starting layout.
                OriginalTimezoneSourceRadioGroup.SelectedIndex = 0;
                ConvertedTimezoneSourceRadioGroup.SelectedIndex = 0;
                OutputActionRadioGroup.SelectedIndex = 0;
                OutputColumnNameTextbox.Text = "ConvertedTimezoneDate";

                // The list always holds at least UTC and GMT, so the static timezone text boxes
                // receive suggestions even when the timezone file is missing.
                var autoComplete = GetTimezonesForAutoComplete();
                if (autoComplete != null && autoComplete.Count > 0)
                {
                    SetAutoCompleteMode(OriginalTimezoneStaticValueTextEdit, AutoCompleteSource.CustomSource, AutoCompleteMode.Suggest, autoComplete);
                    SetAutoCompleteMode(ConvertedTimezoneStaticValueTextbox, AutoCompleteSource.CustomSource, AutoCompleteMode.Suggest, autoComplete);
                }

                // The output type lookup lists the AvailableDateType members. It defaults to
                // DT_DBTIMESTAMP unless LoadCustomProperties finds an existing output column.
                LoadLookupEditWithEnum(OutputColumnDataTypeLookupEdit, typeof(AvailableDateType), "Select DataType");
                OutputColumnDataTypeLookupEdit.EditValue = AvailableDateType.DT_DBTIMESTAMP;

                // Both timezone variable combos list only String variables. The handlers further
                // down reload them whenever a variable is created.
                LoadVariablesIntoComboBox(OriginalTimezoneVariableCombobox, String.Empty, _variables, TypeCode.String);
                LoadVariablesIntoComboBox(ConvertedTimezoneVariableCombobox, String.Empty, _variables, TypeCode.String);

                LoadCustomProperties();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
            finally
            {
                _isLoading = false;
            }
        }

        /// <summary>
        /// Builds the suggestion list from a `zone.tab` file whose folder comes from a registry
        /// value. Each line that does not start with "#" is matched against a pattern of two
        /// letters, a tab, a coordinate field of digits and signs, a tab and then the zone name,
        /// which is captured. For example, "XX\t+0000+00000\tArea/City" yields "Area/City".
        /// </summary>
        private AutoCompleteStringCollection GetTimezonesForAutoComplete()
        {
            // If the registry value or its key is missing, the fallback `\DB\` is used instead.
            var timezoneDBLocation = Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "TimezoneDB", @"\DB\") ?? @"\DB\";
            var timezoneDBPath = timezoneDBLocation.ToString();
            // GetDirectoryName drops the last path segment, so the stored value must end in a
            // separator. For example, `C:\Tz\DB\` gives `C:\Tz\DB\zone.tab`, but `C:\Tz\DB` would
            // look in `C:\Tz\zone.tab`.
            var parentDir = Path.GetDirectoryName(timezoneDBPath);
            var timezoneDBFilePath = parentDir + "\\zone.tab";

            var autoTextCollection = new AutoCompleteStringCollection();
            // With no file at that path, no zones are read and only the two fixed entries below
            // are returned.
            if (File.Exists(timezoneDBFilePath))
            {
                using (var file = new StreamReader(timezoneDBFilePath))
                {
                    while (file.Peek() >= 0)
                    {
                        var line = file.ReadLine();
                        if (!line.StartsWith("#"))
                        {
                            var timezonePattern = @"[a-zA-Z]{2}\t[0-9\-\+]+\t([a-zA-Z/_\-]+)";
                            var regex = new Regex(timezonePattern);
                            var result = regex.Match(line);
                            if (result != null && result.Groups.Count > 1)
                            {
                                autoTextCollection.Add(result.Groups[1].Value);
                            }
                        }
                    }
                }
            }

            autoTextCollection.Add("UTC");
            autoTextCollection.Add("GMT");

            return autoTextCollection;
        }


        /// <summary>
        /// Copies saved custom properties back into the controls. Column references are stored as
        /// "#" followed by a lineage ID, and the "#" is stripped before the ID is used as a lookup
        /// EditValue. For example, "#42" becomes "42". An empty property string leaves the
        /// constructor's default in place.
        /// </summary>
        private void LoadCustomProperties()
        {
            if (_metaData.CustomPropertyCollection["OriginalTimezoneSource"].Value.ToString().Length > 0)
            {
                // The radio items carry the double values 0, 1 and 2, so the stored source is
                // converted to double before it is assigned as EditValue. The same value, cast to
                // TimeZoneSourceEnum, then picks which editor receives the saved timezone.
                double originalSourceValue = Convert.ToDouble(_metaData.CustomPropertyCollection["OriginalTimezoneSource"].Value);
                OriginalTimezoneSourceRadioGroup.EditValue = originalSourceValue;
                if (_metaData.CustomPropertyCollection["OriginalTimeZoneValue"].Value.ToString().Length > 0)
                {
                    string originalTimezone = _metaData.CustomPropertyCollection["OriginalTimeZoneValue"].Value.ToString();
                    switch ((TimezoneConversionTransform.TimeZoneSourceEnum)originalSourceValue)
                    {
                        case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                            OriginalTimezoneStaticValueTextEdit.Text = originalTimezone;
                            break;
                        case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                            // For variable sources the saved value is the variable's qualified
                            // name, the same string OKButton_Click stores from SelectedItem.
                            OriginalTimezoneVariableCombobox.SelectedItem = originalTimezone;
                            break;
                        case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                            OriginalTimezoneColumnLookupEdit.EditValue = originalTimezone.Replace("#", "");
                            break;
                    }
                }
            }

            // Mirrors the original-timezone block above for the converted timezone, using its own
            // property names and controls.
            if (_metaData.CustomPropertyCollection["ConvertedTimezoneSource"].Value.ToString().Length > 0)
            {
                double convertedSourceValue = Convert.ToDouble(_metaData.CustomPropertyCollection["ConvertedTimezoneSource"].Value);
                ConvertedTimezoneSourceRadioGroup.EditValue = convertedSourceValue;
                if (_metaData.CustomPropertyCollection["ConvertedTimeZoneValue"].Value.ToString().Length > 0)
                {
                    string convertedTimezone = _metaData.CustomPropertyCollection["ConvertedTimeZoneValue"].Value.ToString();
                    switch ((TimezoneConversionTransform.TimeZoneSourceEnum)convertedSourceValue)
                    {
                        case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                            ConvertedTimezoneStaticValueTextbox.Text = convertedTimezone;
                            break;
                        case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                            ConvertedTimezoneVariableCombobox.SelectedItem = convertedTimezone;
                            break;
                        case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                            ConvertedTimezoneColumnLookupEdit.EditValue = convertedTimezone.Replace("#", "");
                            break;
                    }
                }
            }

            // Only the "#" is removed, leaving the lineage ID text to match a value in the date
            // source lookup.
            if (_metaData.CustomPropertyCollection["SourceColumnID"].Value.ToString().Length > 0)
            {
                DataSourceColumnLookupEdit.EditValue = _metaData.CustomPropertyCollection["SourceColumnID"].Value.ToString().Replace("#", "");
            }

            // The mode is recovered from where the "IsOutput" marker lives. An output column
            // carrying it means new-column mode, and its name and type are restored into the
            // controls.
            bool outputIsSet = false;
            foreach (IDTSOutputColumn100 column in _metaData.OutputCollection[0].OutputColumnCollection)
            {
                foreach(IDTSCustomProperty100 customProperty in column.CustomPropertyCollection)
                {
                    if(customProperty.Name == "IsOutput")
                    {
                        outputIsSet = true;
                        OutputActionRadioGroup.SelectedIndex = 0;
                        OutputColumnNameTextbox.Text = column.Name;
                        OutputColumnDataTypeLookupEdit.EditValue = (AvailableDateType)column.DataType;
                        // This break only leaves the property loop. The outer loop keeps going, so
                        // if several output columns carry the marker, the last one wins.
                        break;
                    }
                }
            }
            

            // Without a marked output column, an input column carrying "IsOutput" means replace
            // mode. If neither is found, the constructor defaults of new-column mode and
            // "ConvertedTimezoneDate" stay in place.
            if (outputIsSet == false)
            {
                foreach (IDTSInputColumn100 inputColumn in _metaData.InputCollection[0].InputColumnCollection)
                {
                    foreach(IDTSCustomProperty100 customProperty in inputColumn.CustomPropertyCollection)
                    {
                        if(customProperty.Name == "IsOutput")
                        {
                            ReplaceColumnLookupEdit.EditValue = inputColumn.LineageID.ToString();
                            OutputActionRadioGroup.SelectedIndex = 1;
                            break;
                        }
                    }
                }
            }

        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Left empty. Switching the visible editor happens in
        /// OriginalTimezoneSourceRadioGroup_EditValueChanged instead.
        /// </summary>
        private void OriginalTimezoneSourceRadioGroup_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        private void ConvertedTimezoneSourceRadioGroup_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        private void OutputActionRadioGroup_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        #endregion

        /// <summary>
        /// Validates the form before OKButton_Click
        /// </summary>
        private string ValidateFormSettings()
        {
            // A null EditValue converts to 0, which is StaticValue, so validation falls back to
            // checking the static text box.
            TimezoneConversionTransform.TimeZoneSourceEnum originalTimezoneSource = (TimezoneConversionTransform.TimeZoneSourceEnum)Convert.ToInt32(OriginalTimezoneSourceRadioGroup.EditValue);

            // Messages are appended, each followed by a blank line, so every problem is reported
            // at once. An empty result means the settings are valid.
            string returnError = String.Empty;

            switch(originalTimezoneSource)
            {
                case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                    if(OriginalTimezoneStaticValueTextEdit.Text.Trim().Length == 0)
                    {
                        returnError += "Enter a value for the original timezone source.\n\n";
                    }
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                    if (String.IsNullOrEmpty(Convert.ToString(OriginalTimezoneColumnLookupEdit.EditValue)))
                    {
                        returnError += "Select a column for the original timezone source.\n\n";
                    }
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                    string originalTimezoneVariable = Convert.ToString(OriginalTimezoneVariableCombobox.SelectedItem);
                    // An empty selection, or the SelectNewVariable entry from the base form,
                    // counts as no variable chosen.
                    if (String.IsNullOrEmpty(originalTimezoneVariable) || originalTimezoneVariable == SelectNewVariable)
                    {
                        returnError += "Select a variable for the original timezone source.\n\n";
                    }
                    break;
            }

            // Same checks as above for the converted timezone.
            TimezoneConversionTransform.TimeZoneSourceEnum convertedTimezoneSource = (TimezoneConversionTransform.TimeZoneSourceEnum)Convert.ToInt32(ConvertedTimezoneSourceRadioGroup.EditValue);
            switch (convertedTimezoneSource)
            {
                case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                    if (ConvertedTimezoneStaticValueTextbox.Text.Trim().Length == 0)
                    {
                        returnError += "Enter a value for the converted timezone source.\n\n";
                    }
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                    if (String.IsNullOrEmpty(Convert.ToString(ConvertedTimezoneColumnLookupEdit.EditValue)))
                    {
                        returnError += "Select a column for the converted timezone source.\n\n";
                    }
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                    string convertedTimezoneVariable = Convert.ToString(ConvertedTimezoneVariableCombobox.SelectedItem);
                    if (String.IsNullOrEmpty(convertedTimezoneVariable) || convertedTimezoneVariable == SelectNewVariable)
                    {
                        returnError += "Select a variable for the converted timezone source.\n\n";
                    }
                    break;
            }

            if (String.IsNullOrEmpty(Convert.ToString(DataSourceColumnLookupEdit.EditValue)))
            {
                returnError += "Select a column for the date data source.\n\n";
            }

            // Index 0 is new-column mode and needs a non-blank name. Any other index is replace
            // mode and needs a chosen replace column.
            if(OutputActionRadioGroup.SelectedIndex == 0)
            {
                if (OutputColumnNameTextbox.Text.Trim().Length == 0)
                {
                    returnError += "Enter the name of the output column.\n\n";
                }
            }
            else
            {
                if (String.IsNullOrEmpty(Convert.ToString(ReplaceColumnLookupEdit.EditValue)))
                {
                    returnError += "Select an output column for the results output.\n\n";
                }
            }

            return returnError;
        }

        #region Button Events

        /// <summary>
        /// Validates the form, then writes the settings to the metadata and closes with
        /// DialogResult.OK. Any exception is shown and leaves the dialog open, so metadata changes
        /// made before the failure are kept. `lineageIds` collects every input column the settings
        /// use, and RemoveUnusedLineageIds later sets all other input columns to ignored.
        /// </summary>
        private void OKButton_Click(object sender, EventArgs e)
        {
            try
            {
                string validationErrorMessage = ValidateFormSettings();
                if (!String.IsNullOrEmpty(validationErrorMessage))
                {
                    MessageBox.Show(validationErrorMessage);
                    return;
                }
                
                // A single virtual input snapshot is reused for the lookups below.
                IDTSVirtualInput100 virtualInput = _metaData.InputCollection[0].GetVirtualInput();

                TimezoneConversionTransform.TimeZoneSourceEnum originalTimeZoneSource = (TimezoneConversionTransform.TimeZoneSourceEnum)Convert.ToInt32(OriginalTimezoneSourceRadioGroup.EditValue);
                var lineageIds = new List<int>();
                string originalTimezone = String.Empty;
                switch (originalTimeZoneSource)
                {
                    case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                        originalTimezone = OriginalTimezoneStaticValueTextEdit.Text;
                        break;
                    case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                        // Column sources are stored as "#" plus the lineage ID, the form
                        // LoadCustomProperties strips back. The column is also added to the input
                        // as read-only so its value is available to the transform.
                        originalTimezone = String.Format("#{0}", OriginalTimezoneColumnLookupEdit.EditValue);
                        lineageIds.Add(Convert.ToInt32(OriginalTimezoneColumnLookupEdit.EditValue));
                        IDTSVirtualInputColumn100 originalTimezoneColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(OriginalTimezoneColumnLookupEdit.EditValue));
                        _designTimeComponent.SetUsageType(_metaData.InputCollection[0].ID, virtualInput, originalTimezoneColumn.LineageID, DTSUsageType.UT_READONLY);
                        break;
                    case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                        // Validation has already made sure a variable is selected, so SelectedItem
                        // is not null here.
                        originalTimezone = OriginalTimezoneVariableCombobox.SelectedItem.ToString();
                        break;
                }

                TimezoneConversionTransform.TimeZoneSourceEnum convertedTimeZoneSource = (TimezoneConversionTransform.TimeZoneSourceEnum)Convert.ToInt32(ConvertedTimezoneSourceRadioGroup.EditValue);
                string convertedTimezone = String.Empty;
                switch (convertedTimeZoneSource)
                {
                    case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                        convertedTimezone = ConvertedTimezoneStaticValueTextbox.Text;
                        break;
                    case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                        convertedTimezone = String.Format("#{0}", ConvertedTimezoneColumnLookupEdit.EditValue);
                        lineageIds.Add(Convert.ToInt32(ConvertedTimezoneColumnLookupEdit.EditValue));
                        IDTSVirtualInputColumn100 convertedTimezoneColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(ConvertedTimezoneColumnLookupEdit.EditValue));
                        _designTimeComponent.SetUsageType(_metaData.InputCollection[0].ID, virtualInput, convertedTimezoneColumn.LineageID, DTSUsageType.UT_READONLY);
                        break;
                    case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                        convertedTimezone = ConvertedTimezoneVariableCombobox.SelectedItem.ToString();
                        break;
                }

                _metaData.CustomPropertyCollection["OriginalTimezoneSource"].Value = originalTimeZoneSource;
                _metaData.CustomPropertyCollection["OriginalTimeZoneValue"].Value = originalTimezone;
                _metaData.CustomPropertyCollection["ConvertedTimezoneSource"].Value = convertedTimeZoneSource;
                _metaData.CustomPropertyCollection["ConvertedTimeZoneValue"].Value = convertedTimezone;

                // The date source column is always recorded and made read-only, whichever output
                // mode is chosen.
                _metaData.CustomPropertyCollection["SourceColumnID"].Value = String.Format("#{0}", DataSourceColumnLookupEdit.EditValue);
                lineageIds.Add(Convert.ToInt32(DataSourceColumnLookupEdit.EditValue));
                IDTSVirtualInputColumn100 dateColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(DataSourceColumnLookupEdit.EditValue));
                _designTimeComponent.SetUsageType(_metaData.InputCollection[0].ID, virtualInput, dateColumn.LineageID, DTSUsageType.UT_READONLY);
                // New-column mode. If an output column with the same name and type already exists,
                // the output and input metadata are left as they are.
                if(OutputActionRadioGroup.SelectedIndex == 0)
                {
                    bool exactColumnMatchExists = false;
                    foreach(IDTSOutputColumn100 column in _metaData.OutputCollection[0].OutputColumnCollection)
                    {
                        if(column.Name == OutputColumnNameTextbox.Text 
                            && column.DataType == (DataType)OutputColumnDataTypeLookupEdit.EditValue)
                        {
                            exactColumnMatchExists = true;
                        }
                    }

                    if (!exactColumnMatchExists)
                    {
                        // Otherwise the output is rebuilt with exactly one column marked
                        // "IsOutput". Every custom property on every input column is then removed,
                        // which clears any "IsOutput" marker left over from replace mode.
                        _metaData.OutputCollection[0].OutputColumnCollection.RemoveAll();
                        IDTSOutputColumn100 outputColumn = _metaData.OutputCollection[0].OutputColumnCollection.New();
                        // Only the data type is set. Length, precision, scale and code page are
                        // passed as 0.
                        outputColumn.SetDataTypeProperties((DataType)OutputColumnDataTypeLookupEdit.EditValue, 0, 0, 0, 0);
                        outputColumn.Name = OutputColumnNameTextbox.Text;
                        IDTSCustomProperty100 customProp = outputColumn.CustomPropertyCollection.New();
                        customProp.Name = "IsOutput";
                        customProp.Value = true;
                        
                        foreach (IDTSInputColumn100 column in _metaData.InputCollection[0].InputColumnCollection)
                        {
                            column.CustomPropertyCollection.RemoveAll();
                        }
                    }
                }
                else
                {
                    // Replace mode. Output columns are dropped, and the chosen input column is
                    // made read-write so the transform can overwrite it. This call uses a fresh
                    // virtual input rather than the earlier snapshot.
                    _metaData.OutputCollection[0].OutputColumnCollection.RemoveAll();
                    _designTimeComponent.SetUsageType(_metaData.InputCollection[0].ID, _metaData.InputCollection[0].GetVirtualInput(), Convert.ToInt32(ReplaceColumnLookupEdit.EditValue), DTSUsageType.UT_READWRITE);
                    bool replaceColumnExists = false;
                    foreach(IDTSInputColumn100 column in _metaData.InputCollection[0].InputColumnCollection)
                    {
                        // Marks the matching input column with "IsOutput", which
                        // LoadCustomProperties uses to restore replace mode. CreateCustomProperty
                        // reuses an existing marker instead of adding a duplicate.
                        if(column.LineageID == Convert.ToInt32(ReplaceColumnLookupEdit.EditValue))
                        {
                            lineageIds.Add(Convert.ToInt32(ReplaceColumnLookupEdit.EditValue));
                            CreateCustomProperty(column.CustomPropertyCollection, "IsOutput", true);
                            replaceColumnExists = true;
                        }
                    }

                    // Fallback for when no input column with that lineage ID was found: the column
                    // is added as read-write through SetUsageType and the returned input column is
                    // marked.
                    if(replaceColumnExists == false)
                    {
                        lineageIds.Add(Convert.ToInt32(ReplaceColumnLookupEdit.EditValue));
                        IDTSVirtualInputColumn100 outputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(ReplaceColumnLookupEdit.EditValue));
                        IDTSInputColumn100 inputOutputColumn = _designTimeComponent.SetUsageType(_metaData.InputCollection[0].ID, virtualInput, outputColumn.LineageID, DTSUsageType.UT_READWRITE);
                        CreateCustomProperty(inputOutputColumn.CustomPropertyCollection, "IsOutput", true);
                    }
                }

                // Must come after all usage changes, because only lineage IDs collected above
                // survive. For example, switching from replace to new-column mode drops the old
                // replace column unless it is also a source column.
                RemoveUnusedLineageIds(lineageIds);
                DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Sets every input column whose lineage ID is not in `lineageIds` to ignored. The IDs are
        /// gathered first and changed afterwards, because setting a column to ignored removes it
        /// from the input column collection being enumerated.
        /// </summary>
        private void RemoveUnusedLineageIds(List<int> lineageIds)
        {
            var removeLineageIds = new List<int>();
            foreach (IDTSInputColumn100 column in _metaData.InputCollection[0].InputColumnCollection)
            {
                if (!lineageIds.Contains(column.LineageID))
                {
                    removeLineageIds.Add(column.LineageID);
                }
            }

            // A fresh virtual input is taken after OKButton_Click's usage changes, and each column
            // is looked up by lineage ID before being set to ignored.
            var virtualInput = _metaData.InputCollection[0].GetVirtualInput();
            foreach (var lineageId in removeLineageIds)
            {
                var columnToRemove = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageId);
                _designTimeComponent.SetUsageType(_metaData.InputCollection[0].ID, virtualInput, columnToRemove.LineageID, DTSUsageType.UT_IGNORED);
            }          
        }

        /// <summary>
        /// Sets a named custom property, reusing the first property with that name if one exists
        /// and creating it otherwise. Despite its name, the flag is true when an existing property
        /// was found, so creation happens only when it stays false.
        /// </summary>
        private void CreateCustomProperty(IDTSCustomPropertyCollection100 properties, string nameOfProperty, object value)
        {
            bool createNewCustomProperty = false;
            IDTSCustomProperty100 isOutput = null;
            foreach (IDTSCustomProperty100 customProperty in properties)
            {
                if (customProperty.Name == nameOfProperty)
                {
                    isOutput = customProperty;
                    createNewCustomProperty = true;
                    break;
                }
            }

            if (!createNewCustomProperty)
            {
                isOutput = properties.New();
                isOutput.Name = nameOfProperty;
            }

            isOutput.Value = value;

        }
        #endregion

        #region radio group
        /// <summary>
        /// Hides all three editors, then shows the one for the chosen source and changes the shared
        /// label text to match. All three editors share one position, so only one may be visible. A
        /// value outside 0 to 2 leaves all of them hidden.
        /// </summary>
        private void OriginalTimezoneSourceRadioGroup_EditValueChanged(object sender, EventArgs e)
        {
            TimezoneConversionTransform.TimeZoneSourceEnum sourceSetting = (TimezoneConversionTransform.TimeZoneSourceEnum)Convert.ToInt32(OriginalTimezoneSourceRadioGroup.EditValue);
            OriginalTimezoneStaticValueTextEdit.Visible = false;
            OriginalTimezoneColumnLookupEdit.Visible = false;
            OriginalTimezoneVariableCombobox.Visible = false;

            switch (sourceSetting)
            {
                case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                    OriginalValueLabel.Text = "Enter Static Value:";
                    OriginalTimezoneStaticValueTextEdit.Visible = true;
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                    OriginalValueLabel.Text = "Select Input Column:";
                    OriginalTimezoneColumnLookupEdit.Visible = true;
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                    OriginalValueLabel.Text = "Select Variable:";
                    OriginalTimezoneVariableCombobox.Visible = true;
                    break;
            }
        }

        /// <summary>
        /// Same switching as OriginalTimezoneSourceRadioGroup_EditValueChanged, for the
        /// converted-timezone controls.
        /// </summary>
        private void ConvertedTimezoneSourceRadioGroup_EditValueChanged(object sender, EventArgs e)
        {
            TimezoneConversionTransform.TimeZoneSourceEnum sourceSetting = (TimezoneConversionTransform.TimeZoneSourceEnum)Convert.ToInt32(ConvertedTimezoneSourceRadioGroup.EditValue);
            ConvertedTimezoneStaticValueTextbox.Visible = false;
            ConvertedTimezoneColumnLookupEdit.Visible = false;
            ConvertedTimezoneVariableCombobox.Visible = false;
            switch (sourceSetting)
            {
                case TimezoneConversionTransform.TimeZoneSourceEnum.StaticValue:
                    ConvertedValueLabel.Text = "Enter Static Value:";
                    ConvertedTimezoneStaticValueTextbox.Visible = true;
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Column:
                    ConvertedValueLabel.Text = "Select Input Column:";
                    ConvertedTimezoneColumnLookupEdit.Visible = true;
                    break;
                case TimezoneConversionTransform.TimeZoneSourceEnum.Variable:
                    ConvertedValueLabel.Text = "Select Variable:";
                    ConvertedTimezoneVariableCombobox.Visible = true;
                    break;
            }
        }

        /// <summary>
        /// The output name box and the replace lookup share one position, so exactly one of them is
        /// shown. The type label and lookup appear only with the name box in new-column mode.
        /// </summary>
        private void OutputActionRadioGroup_EditValueChanged(object sender, EventArgs e)
        {
            if (OutputActionRadioGroup.SelectedIndex == 0)
            {
                OutputColumnNameTextbox.Visible = true;
                OutputColumnDataTypeLookupEdit.Visible = true;
                OutputColumnTypeLabel.Visible = true;
                ReplaceColumnLookupEdit.Visible = false;

            }
            else
            {
                OutputColumnNameTextbox.Visible = false;
                OutputColumnDataTypeLookupEdit.Visible = false;
                OutputColumnTypeLabel.Visible = false;
                ReplaceColumnLookupEdit.Visible = true;
            }
        }
        #endregion
        /// <summary>
        /// Fills the banner labels and icon that come from the base form.
        /// </summary>
        private void TimezoneConversionForm_Load(object sender, EventArgs e)
        {
            TaskNameLabel.Text = "Timezone Conversion Transform";
            TaskDescriptionLabel.Text = "Configure the properties below to convert dates from one timezone to another";
            IconPictureBox.Image = (Image)GarbeNix.TaskFactory.Components.UI.Properties.Resources.ResourceManager.GetObject("TimeZoneConversion");
        }

        /// <summary>
        /// When the create-new entry is picked, opens the host's variable dialog with a suggested
        /// name in the User namespace and no parent container. A new String variable is then
        /// selected in this combo, and the other combo is reloaded with its current selection kept
        /// so both lists show the new variable. A cancelled prompt or a non-string variable puts
        /// this combo back to index 0.
        /// </summary>
        private void ConvertedTimezoneVariableCombobox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Skipped while the constructor is filling the combos, so loading does not open
                // the prompt.
                if (_isLoading)
                {
                    return;
                }

                string selectedValue = ConvertedTimezoneVariableCombobox.SelectedItem.ToString();
                if (selectedValue == CreateNewVariable)
                {
                    DtsContainer dtsContainerParent = null;
                    IDtsVariableService variableService = _serviceProvider.GetService(typeof(IDtsVariableService)) as IDtsVariableService;

                    Variable createVariable = variableService.PromptAndCreateVariable(this, dtsContainerParent, "TimezoneConvertedSource", "User", typeof(string));
                    if (createVariable != null)
                    {
                        if (createVariable.DataType == TypeCode.String)
                        {
                            LoadVariablesIntoComboBox(ConvertedTimezoneVariableCombobox, createVariable.QualifiedName, _variables, TypeCode.String);
                            LoadVariablesIntoComboBox(OriginalTimezoneVariableCombobox, OriginalTimezoneVariableCombobox.SelectedItem.ToString(), _variables, TypeCode.String);
                        }
                        else
                        {
                            MessageBox.Show("You must add a string variable.");
                            ConvertedTimezoneVariableCombobox.SelectedIndex = 0;
                        }
                    }
                    else
                    {
                        ConvertedTimezoneVariableCombobox.SelectedIndex = 0;
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors here, including a missing variable service, are shown as a message only.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Same flow as ConvertedTimezoneVariableCombobox_SelectedIndexChanged, with the roles of
        /// the two combos swapped and a different suggested variable name.
        /// </summary>
        private void OriginalTimezoneVariableCombobox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (_isLoading)
                {
                    return;
                }

                string selectedValue = OriginalTimezoneVariableCombobox.SelectedItem.ToString();
                if(selectedValue == CreateNewVariable)
                {
                    DtsContainer dtsContainerParent = null;
                    IDtsVariableService variableService = _serviceProvider.GetService(typeof(IDtsVariableService)) as IDtsVariableService;

                    Variable createVariable = variableService.PromptAndCreateVariable(this, dtsContainerParent, "TimezoneSource", "User", typeof(string));
                    if(createVariable != null)
                    {
                        if(createVariable.DataType == TypeCode.String)
                        {
                            LoadVariablesIntoComboBox(OriginalTimezoneVariableCombobox, createVariable.QualifiedName, _variables, TypeCode.String);
                            // The converted combo is reloaded with its own current selection kept,
                            // so it also lists the new variable without losing the user's choice.
                            LoadVariablesIntoComboBox(ConvertedTimezoneVariableCombobox, ConvertedTimezoneVariableCombobox.SelectedItem.ToString(), _variables, TypeCode.String);
                        }
                        else
                        {
                            MessageBox.Show("You must add a string variable.");
                            OriginalTimezoneVariableCombobox.SelectedIndex = 0;
                        }
                    }
                    else
                    {
                        OriginalTimezoneVariableCombobox.SelectedIndex = 0;
                    }
                }
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

    }
    #endregion
}
