/*
 * Implements a synchronous pipeline transform that converts a date column from one timezone to
 * another using a timezone database file. SetupComponent creates one input, one synchronous output
 * and the custom properties, and Validate with ValidateDesignTimeSettings checks them at design
 * time. SetupForExecute reads those properties once, builds the converter from the chosen database
 * path and stores buffer column indexes in fields that ProcessBuffer then uses for every row. Each
 * timezone name comes from static text, a variable or a column, and the converted date is written
 * to the column that carries an IsOutput property. UpgradeComponent adds the database path
 * property to metadata saved at version 1 or below.
 */
#region using


#region Namespaces
using System;
using System.ComponentModel;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Timezone = GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion;
using Microsoft.Win32;
using System.IO;
#endregion

#endregion

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion
{
    /// <summary>
    /// CurrentVersion here is read back by UpgradeComponent and compared with the version stored in
    /// the component metadata, so raising it triggers an upgrade of saved packages.
    /// </summary>
    [
        EditorBrowsable(EditorBrowsableState.Never),
        DtsPipelineComponent
        (
            
            DisplayName = "TF Timezone Conversion Transform",
            Description  = "The Timezone Conversion Transform converts a date between two timezones using the tzdatabase",
            UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.TimezoneConversion.TimezoneConversionUI,GarbeNix.TaskFactory.Components120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
            CurrentVersion = 2,
             IconResource = "GarbeNix.TaskFactory.Components.Resources.TimeZoneConversion.ico",
            ComponentType = ComponentType.Transform
        )
    ]
    public sealed class TimezoneConversionTransform : ComponentBase
    {
        #region constants
        /// <summary>
        /// Error code passed with both errors that Validate fires.
        /// </summary>
        private const int ValidationErrorCode = -1073548540;
        #endregion

        #region private members
        /// <summary>
        /// Source kinds for the two timezones, read from custom properties in SetupForExecute; they
        /// keep the enum default StaticValue when a property is missing.
        /// </summary>
        private TimeZoneSourceEnum _originalSource;
        private TimeZoneSourceEnum _convertedSource;
        /// <summary>
        /// Hold the static text, the variable value read once at setup, or for Column sources the
        /// "#lineageID" reference text, which ProcessBuffer ignores in favour of the row value.
        /// </summary>
        private string _originalSourceValue = String.Empty;
        private string _convertedSourceValue = String.Empty;
        /// <summary>
        /// Buffer column indexes resolved in SetupForExecute and read for every row; each stays 0
        /// until it is resolved.
        /// </summary>
        private int _originalSourceBufferIndex;
        private int _convertedSourceBufferIndex;
        private int _inputBufferIndex;
        private int _outputBufferIndex;
        /// <summary>
        /// Created in SetupForExecute, so it is null until execution setup has run.
        /// </summary>
        private Timezone.TimezoneConversion _converter = null;
        #endregion

        #region public enumerations

        /// <summary>
        /// Stored in custom properties and cast back from the saved value, so the numbers 0, 1 and
        /// 2 decide how existing packages are read.
        /// </summary>
        public enum TimeZoneSourceEnum
        {
            [Description("Static Value")]
            StaticValue = 0,
            Variable = 1,
            Column = 2
        }
        #endregion

        #region public methods   

        /// <summary>
        /// Used to set the column data type.
        /// </summary>
        /// <param name="outputID">The ID of the output the column exists in.</param>
        /// <param name="outputColumnID">The ID of the column to set.</param>
        /// <param name="dataType">The data type.</param>
        /// <param name="length">The column length.</param>
        /// <param name="precision">The numeric precision.</param>
        /// <param name="scale">The scale.</param>
        /// <param name="codePage">The code page.</param>
        public override void SetOutputColumnDataTypeProperties(int outputID, int outputColumnID, DataType dataType, int length, int precision, int scale, int codePage)
        {
            // Looks up the output and column by ID and applies whatever type the designer
            // requests, with no check on the type.
            IDTSOutput100 currentOutput = ComponentMetaData.OutputCollection.GetObjectByID(outputID);
            IDTSOutputColumn100 currentColumn = currentOutput.OutputColumnCollection.GetObjectByID(outputColumnID);
            currentColumn.SetDataTypeProperties(dataType, length, precision, scale, codePage);
        }

        /// <summary>
        /// Validate the component settings
        /// </summary>
        /// <returns></returns>
        public override DTSValidationStatus Validate()
        {
            // License check runs before any metadata check.
            Licensing.CheckLicense("IsTimezoneConversionEnabled");
            bool cancel = false;

            // Exactly one input is allowed, which is what SetupComponent creates.
            if (ComponentMetaData.InputCollection.Count != 1)
            {
                ErrorSupport.FireErrorWithArgs(ValidationErrorCode, out cancel, "Incorrect number of inputs. Only one is allowed");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Any non-empty message means the settings are incomplete and the component is
            // reported as broken.
            string validationMessage = ValidateDesignTimeSettings();
            if (validationMessage.Length > 0)
            {
                ErrorSupport.FireErrorWithArgs(ValidationErrorCode, out cancel, validationMessage);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Returned when the input columns no longer match the upstream metadata, so the
            // designer can refresh them.
            if (ComponentMetaData.AreInputColumnsValid == false)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return DTSValidationStatus.VS_ISVALID;
        }

        /// <summary>
        /// Checks the status of the properties
        /// </summary>
        /// <returns></returns>
        private string ValidateDesignTimeSettings()
        {
            // Returns the first problem found as a message, or an empty string when every setting
            // is present.
            IDTSCustomProperty100 originalTimeZoneSource = ComponentMetaData.CustomPropertyCollection["OriginalTimezoneSource"];
            var originalTimeZoneSourceValue = (TimeZoneSourceEnum)(originalTimeZoneSource.Value);
            var originalTimeZoneValueString = Convert.ToString(ComponentMetaData.CustomPropertyCollection["OriginalTimeZoneValue"].Value);
            // An empty or null value gives a message that depends on the source kind, e.g. Column
            // with no value gives "You must select a column...". A source value outside the enum
            // matches no case and the check goes on.
            if (String.IsNullOrEmpty(originalTimeZoneValueString))
            {
                switch (originalTimeZoneSourceValue)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        return "Enter a value for the original timezone source.\n\n";
                    case TimeZoneSourceEnum.Column:
                        return "You must select a column for the original timezone source.\n\n";
                    case TimeZoneSourceEnum.Variable:
                        return "You must select a variable for the original timezone source.\n\n";
                }
            }

            var convertedTimeZoneSource = (TimeZoneSourceEnum)(ComponentMetaData.CustomPropertyCollection["ConvertedTimezoneSource"].Value);
            string convertedTimeZoneValue = Convert.ToString(ComponentMetaData.CustomPropertyCollection["ConvertedTimeZoneValue"].Value);
            if (String.IsNullOrEmpty(convertedTimeZoneValue))
            {
                switch (convertedTimeZoneSource)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        return "Enter a value for the converted timezone source.\n\n";
                    case TimeZoneSourceEnum.Column:
                        return "You must select a column for the converted timezone source.\n\n";
                    case TimeZoneSourceEnum.Variable:
                        return "You must select a variable for the converted timezone source.\n\n";
                }
            }
            // A date source column is required for any source settings.
            if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["SourceColumnID"]))
            {
                return "You must select a date source column";
            }

            // Searches output columns first and then input columns for a custom property named
            // IsOutput; only the name is checked, not its value.
            bool flagFound = false;
            foreach (IDTSOutputColumn100 col in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                foreach (IDTSCustomProperty100 prop in col.CustomPropertyCollection)
                {
                    if (prop.Name == "IsOutput")
                    {
                        flagFound = true;
                        break;
                    }
                }
                if (flagFound)
                    break;
            }

            if(!flagFound)
            {
                foreach (IDTSInputColumn100 col in ComponentMetaData.InputCollection[0].InputColumnCollection)
                {
                    foreach (IDTSCustomProperty100 prop in col.CustomPropertyCollection)
                    {
                        if (prop.Name == "IsOutput")
                        {
                            flagFound = true;
                            break;
                        }
                    }
                    if (flagFound)
                        break;
                }                
            }

            // Neither an output nor an input column is marked, so there is nowhere to write the
            // converted date.
            if(!flagFound)
                return "Could not find the output column or input column to be replaced with the converted timezone date. Please open the UI and click 'OK' to refresh the metadata.";
            
            return String.Empty;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Setup the component for execution
        /// </summary>
        protected override void SetupForExecute()
        {
            // Point towards the timezone database

            var databasePath = String.Format(@"{0}\Tzdb.nzd", Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "TimezoneDB", @"\DB\").ToString());
            // The default path is the registry folder followed by \Tzdb.nzd, using \DB\ when that
            // registry value is absent. The TimeZone Database Path property can override it.
            var timezonePathProp = ComponentMetaData.CustomPropertyCollection["TimeZone Database Path"];
            if (timezonePathProp != null && timezonePathProp.Value != null)
            {
                string path = timezonePathProp.Value.ToString();
                // A value containing a backslash or "//" is taken as a full path and used only if
                // the file exists; otherwise a warning is fired and the default path stays.
                if (path.Contains(@"\") || path.Contains(@"//"))
                {
                    if (File.Exists(timezonePathProp.Value.ToString()))
                    {
                        databasePath = timezonePathProp.Value.ToString();
                    }
                    else
                    {
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name,
                            String.Format("Could not find file '{0}'. Using default database.", timezonePathProp.Value.ToString()),
                            "", 0);
                    }
                }
                else
                {
                    // A plain file name is appended directly to the registry folder with no
                    // separator, e.g. folder \DB\ and "custom.nzd" give \DB\custom.nzd; a missing
                    // file gives a warning and the default.
                    string value = String.Format("{0}{1}", Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "TimezoneDB", @"\DB\").ToString(), path);
                    if (File.Exists(value))
                    {
                        databasePath = value;
                    }
                    else
                    {
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name,
                            String.Format("Could not find file '{0}'. Using default database.", value),
                            "", 0);
                    }
                }
            }

            // One converter is built per execution from the chosen path and shared by all rows.
            _converter = new Timezone.TimezoneConversion(databasePath);

            IDTSCustomProperty100 originalSourceProp = ComponentMetaData.CustomPropertyCollection["OriginalTimezoneSource"];
            // The source kinds are read before the values because the switches below depend on
            // them.
            if (originalSourceProp != null && originalSourceProp.Value != null)
            {
                _originalSource = (TimeZoneSourceEnum)originalSourceProp.Value;
            }

            IDTSCustomProperty100 convertedSourceProp = ComponentMetaData.CustomPropertyCollection["ConvertedTimezoneSource"];
            if (convertedSourceProp != null && convertedSourceProp.Value != null)
            {
                _convertedSource = (TimeZoneSourceEnum)convertedSourceProp.Value;
            }


            IDTSCustomProperty100 originalSourceValueProp = ComponentMetaData.CustomPropertyCollection["OriginalTimeZoneValue"];
            if (originalSourceValueProp != null && originalSourceValueProp.Value != null)
            {
                switch (_originalSource)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        _originalSourceValue = Convert.ToString(originalSourceValueProp.Value);
                        break;
                    case TimeZoneSourceEnum.Column:
                        _originalSourceValue = Convert.ToString(originalSourceValueProp.Value);
                        // A column reference is stored as "#lineageID", e.g. "#123" becomes
                        // lineage ID 123, which is mapped to the input column and then to its
                        // index in the input buffer.
                        IDTSInputColumn100 tzInput = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(_originalSourceValue.Replace(@"#", String.Empty)));
                        _originalSourceBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, tzInput.LineageID);
                        break;
                    case TimeZoneSourceEnum.Variable:
                        // The variable is read once here, so every row uses the value it had at
                        // setup.
                        _originalSourceValue = GetVariableValue<string>(Convert.ToString(originalSourceValueProp.Value));
                        break;
                }
            }

            IDTSCustomProperty100 convertedSourceValueProp = ComponentMetaData.CustomPropertyCollection["ConvertedTimeZoneValue"];
            if (convertedSourceValueProp != null && convertedSourceValueProp.Value != null)
            {
                switch (_convertedSource)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        _convertedSourceValue = Convert.ToString(convertedSourceValueProp.Value);
                        break;
                    case TimeZoneSourceEnum.Column:
                        _convertedSourceValue = Convert.ToString(convertedSourceValueProp.Value);
                        IDTSInputColumn100 tzInput = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(_convertedSourceValue.Replace(@"#", String.Empty)));
                        _convertedSourceBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, tzInput.LineageID);
                        break;
                    case TimeZoneSourceEnum.Variable:
                        _convertedSourceValue = GetVariableValue<string>(Convert.ToString(convertedSourceValueProp.Value));
                        break;
                }
            }

            // An input column marked IsOutput is found first, in which case the converted date
            // replaces that column's value in place.
            foreach (IDTSInputColumn100 col in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                foreach (IDTSCustomProperty100 prop in col.CustomPropertyCollection)
                {
                    if (prop.Name == "IsOutput")
                    {
                        _outputBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, col.LineageID);
                        break;
                    }
                }
            }
            
            // An index still at 0 means no input column was marked, so output columns are
            // searched; their lineage IDs are found in the input buffer because the output is
            // synchronous and shares it.
            if(_outputBufferIndex == 0)
                foreach (IDTSOutputColumn100 col in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
                {
                    foreach (IDTSCustomProperty100 prop in col.CustomPropertyCollection)
                    {
                        if (prop.Name == "IsOutput")
                        {
                            _outputBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, col.LineageID);
                            break;
                        }
                    }
                }

            IDTSCustomProperty100 inputSourceProp = ComponentMetaData.CustomPropertyCollection["SourceColumnID"];
           
            if (inputSourceProp != null && inputSourceProp.Value != null)
            {
                // The date column reference uses the same "#lineageID" form, with the "#" removed
                // before it is parsed.
                _inputBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, Convert.ToInt32((inputSourceProp.Value).ToString().Replace(@"#", String.Empty)));
            }
        }

        /// <summary>
        /// Initial properties when the component is dragged onto the design surface
        /// </summary>
        protected override string InitialName
        {
            get { return "TF Timezone Conversion Transform"; }
        }

        /// <summary>
        /// Initial Description when the component is dragged onto the design surface
        /// </summary>
        protected override string InitialDescription
        {
            get { return "The Timezone Conversion Transform converts a date between two timezones using the tzdatabase"; }
        }

        /// <summary>
        /// Create the component custom properties
        /// </summary>
        protected override void SetupComponent()
        {
            // Row errors on the input fail the component.
            var input =  ComponentMetaData.InputCollection.New();
            input.Name = "Input";
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            var output = ComponentMetaData.OutputCollection.New();
            output.Name = "Output";
            output.IsErrorOut = false;
            // Synchronous output: output rows are the input rows, so added output columns live in
            // the input buffer that SetupForExecute searches.
            output.SynchronousInputID = input.ID;

            var originalTimezoneSource = CreateCustomProperty<TimeZoneSourceEnum>("OriginalTimezoneSource",
                                        "The source of the originating time zone before the conversion", TimeZoneSourceEnum.StaticValue, String.Empty, true);
            // The type converter lets the designer show the enum names instead of numbers.
            originalTimezoneSource.TypeConverter = typeof(TimeZoneSourceEnum).AssemblyQualifiedName;

            var originalTimezoneValue = CreateCustomProperty<String>("OriginalTimeZoneValue",
                                        "The value of the originating time zone before the conversion", String.Empty, String.Empty, true);
            // Marks the value as holding a lineage ID reference, the "#id" form that
            // SetupForExecute parses when the source is Column.
            originalTimezoneValue.ContainsID = true;
            var convertedTimezoneSource = CreateCustomProperty<TimeZoneSourceEnum>("ConvertedTimezoneSource",
                                        "The source of the converted time zone after the conversion", TimeZoneSourceEnum.StaticValue, String.Empty, true);
            convertedTimezoneSource.TypeConverter = typeof(TimeZoneSourceEnum).AssemblyQualifiedName;

            var convertedTimezoneValue = CreateCustomProperty<String>("ConvertedTimeZoneValue",
                                        "The value of the converted time zone after the conversion", String.Empty, String.Empty, true);
            convertedTimezoneValue.ContainsID = true;

            var inputDate = CreateCustomProperty<String>("SourceColumnID",
                                        "The identifier of the source data for the conversion", String.Empty, String.Empty, true);
            inputDate.ContainsID = true;

            // Same name, description and empty value as the property UpgradeComponent adds to
            // older metadata; SetupForExecute finds it by this name.
            var tzTableLocationProp = ComponentMetaData.CustomPropertyCollection.New();
            tzTableLocationProp.Name = "TimeZone Database Path";
            tzTableLocationProp.Description = "Use this path to override the default path of the timezone database stored in the program files directory";
            tzTableLocationProp.Value = String.Empty;
        }

        #endregion

        #region callbacks

        /// <summary>
        /// Accepts every column selection without extra processing.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Accepts every usage type without extra checks.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Process the input buffer
        /// </summary>
        /// <param name="inputId"></param>
        /// <param name="buffer"></param>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // Each row resolves both timezone names, then converts the date or sets a null result.
            while (buffer.NextRow())
            {
                string origVal;
                // A Column source is read from the current row, other sources use the value fixed
                // at setup.
                if (_originalSource == TimeZoneSourceEnum.Column)
                {
                    // The cast requires the timezone column to hold a string value.
                    origVal = (string)buffer[_originalSourceBufferIndex];
                }
                else
                {
                    origVal = _originalSourceValue;
                }

                string convVal;
                if (_convertedSource == TimeZoneSourceEnum.Column)
                {
                    convVal = (string)buffer[_convertedSourceBufferIndex];
                }
                else
                {
                    convVal = _convertedSourceValue;
                }
                
                // A null date sets the output to null without calling the converter.
                if (buffer[_inputBufferIndex] == null)
                {
                    buffer.SetNull(_outputBufferIndex);
                    continue;
                }

                // The date column value is cast to DateTime before conversion.
                var resultDate = _converter.ConvertTimezone(origVal, convVal, (DateTime) buffer[_inputBufferIndex]);

                buffer[_outputBufferIndex] = resultDate;
            }
        }

        /// <summary>
        /// Nothing is buffered between rows, so there is no work at the end of input.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Perform the component upgrades.
        /// </summary>
        /// <param name="version">The version to upgrade to.</param>
        protected override void UpgradeComponent(int version)
        {

            // The target version comes from the class attribute, currently 2.
            DtsPipelineComponentAttribute attribute =
                (DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false);
            int currentVersion = attribute.CurrentVersion;
            int componentMetaDataVersion = ComponentMetaData.Version;
            if(currentVersion != componentMetaDataVersion)
            { 
                // E.g. metadata at version 1 gets the TimeZone Database Path property added and is
                // stamped 2; metadata already at 2 skips this block.
                if(componentMetaDataVersion <= 1)
                {
                    var tzTableLocationProp = ComponentMetaData.CustomPropertyCollection.New();
                    tzTableLocationProp.Name = "TimeZone Database Path";
                    tzTableLocationProp.Description =
                        "Use this path to override the default path of the timezone database stored in the program files directory";
                    tzTableLocationProp.Value = String.Empty;
                }
                // Stamping the new version keeps the property from being added again on a later
                // load.
                ComponentMetaData.Version = currentVersion;
            }
        }
        #endregion
    }
}
