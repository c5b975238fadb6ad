/*
 * Adds an SSIS data flow transform that converts a date column from one time zone to another using
 * a time zone database file. SetupComponent creates one input, one synchronous output and the
 * custom properties, and Validate checks that those properties are filled in. SetupForExecute
 * resolves the database path, how each zone name is supplied and the buffer column indexes, and
 * stores them in fields. ProcessBuffer then reads those fields for every row and writes the
 * converted date into the marked column. UpgradeComponent adds the database path property to
 * metadata saved at version 1 or lower.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.Win32;
using GarbeNix.Common;
using GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion;

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion
{
    /// <summary>
    /// CurrentVersion is read back through reflection in UpgradeComponent, so raising it makes
    /// existing packages go through the upgrade path.
    /// </summary>
    [DtsPipelineComponentAttribute(
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.TimezoneConversion.TimezoneConversionUI,GarbeNix.TaskFactory.Components140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 2,
        DisplayName = "TF Timezone Conversion Transform",
        Description = "The Timezone Conversion Transform converts a date between two timezones using the tzdatabase",
        ComponentType = ComponentType.Transform,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.TimeZoneConversion.ico")]
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    public sealed class TimezoneConversionTransform : ComponentBase
    {
        /// <summary>
        /// Tells where a zone name comes from: StaticValue uses the property text, Variable uses
        /// the value of the named variable read once at setup, and Column uses a lineage ID in the
        /// property and reads the zone name from each row.
        /// </summary>
        public enum TimeZoneSourceEnum
        {
            [Description("Static Value")]
            StaticValue,
            Variable,
            Column
        }

        /// <summary>
        /// Buffer index that receives the converted date, found in SetupForExecute from the column
        /// carrying an IsOutput property; 0 also means no such input column was found.
        /// </summary>
        private int _outputColumnIndex;
        /// <summary>
        /// Buffer index of the date column that is read on every row.
        /// </summary>
        private int _outputSourceDateIndex;
        /// <summary>
        /// Set only when the original zone comes from a column; otherwise left unused.
        /// </summary>
        private int _outputOriginalTimezoneIndex;
        private int _outputConvertedTimezoneIndex;

        /// <summary>
        /// Copied from the custom properties at setup so ProcessBuffer can branch without property
        /// lookups; if a property is missing the field keeps its default, StaticValue.
        /// </summary>
        private TimeZoneSourceEnum _originalTimezoneSource;
        private TimeZoneSourceEnum _convertedTimezoneSource;

        /// <summary>
        /// Zone name for StaticValue or Variable; for Column it holds the lineage reference text,
        /// which ProcessBuffer ignores.
        /// </summary>
        private string _originalTimezoneValue = string.Empty;
        private string _convertedTimezoneValue = string.Empty;

        /// <summary>
        /// Built in SetupForExecute and must exist before ProcessBuffer runs.
        /// </summary>
        private TimezoneConversion _timezoneConversion;

        public TimezoneConversionTransform()
        {
        }

        public override void SetOutputColumnDataTypeProperties(int outputID, int outputColumnID, DataType dataType, int length, int precision, int scale, int codePage)
        {
            // Forwards the requested type straight to the output column found by ID, without
            // checking the combination.
            this.ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.GetObjectByID(outputColumnID).SetDataTypeProperties(dataType, length, precision, scale, codePage);
        }

        public override DTSValidationStatus Validate()
        {
            // Runs before any metadata check, so it is reached even when the rest of the setup is
            // incomplete.
            Licensing.CheckLicense("IsTimezoneConversionEnabled");
            bool cancel = false;

            // SetupComponent creates exactly one input; any other count makes the component
            // broken.
            if (ComponentMetaData.InputCollection.Count != 1)
            {
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Incorrect number of inputs. Only one is allowed");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // ValidateTransform returns at its first problem, so only one message is reported per
            // validation.
            string errors = ValidateTransform();
            if (errors.Length > 0)
            {
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, errors);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Reached only when the configuration is complete, asking the designer to refresh
            // stale input column metadata.
            if (ComponentMetaData.AreInputColumnsValid == false)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return DTSValidationStatus.VS_ISVALID;
        }

        /// <summary>
        /// Returns an empty string when everything is set, or else the first message, checking in
        /// this order: original zone, converted zone, date column, then a column marked IsOutput.
        /// </summary>
        private string ValidateTransform()
        {
            IDTSCustomProperty100 prop = ComponentMetaData.CustomPropertyCollection["OriginalTimezoneSource"];
            TimeZoneSourceEnum originalSource = (TimeZoneSourceEnum)prop.Value;
            // An empty value yields a message phrased for the chosen source kind, for example a
            // missing column for Column.
            if (string.IsNullOrEmpty(Convert.ToString(ComponentMetaData.CustomPropertyCollection["OriginalTimeZoneValue"].Value)))
            {
                switch (originalSource)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        return "Enter a value for the original timezone source.\n\n";
                    case TimeZoneSourceEnum.Column:
                        return "You must select a column for the original timezone source.\n\n";
                    case TimeZoneSourceEnum.Variable:
                        return "You must select a variable for the original timezone source.\n\n";
                }
            }
            TimeZoneSourceEnum convertedSource = (TimeZoneSourceEnum)ComponentMetaData.CustomPropertyCollection["ConvertedTimezoneSource"].Value;
            if (string.IsNullOrEmpty(Convert.ToString(ComponentMetaData.CustomPropertyCollection["ConvertedTimeZoneValue"].Value)))
            {
                switch (convertedSource)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        return "Enter a value for the converted timezone source.\n\n";
                    case TimeZoneSourceEnum.Column:
                        return "You must select a column for the converted timezone source.\n\n";
                    case TimeZoneSourceEnum.Variable:
                        return "You must select a variable for the converted timezone source.\n\n";
                }
            }
            if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["SourceColumnID"]))
            {
                return "You must select a date source column";
            }
            // Only the presence of a property named IsOutput counts; its value is never read.
            bool hasOutputColumn = false;
            foreach (IDTSOutputColumn100 col in this.ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                foreach (IDTSCustomProperty100 output in col.CustomPropertyCollection)
                {
                    if (output.Name == "IsOutput")
                    {
                        hasOutputColumn = true;
                        break;
                    }
                }
                if (hasOutputColumn) break;
            }
            // Input columns are searched only when no output column is marked, covering the case
            // where an input column is replaced in place.
            if (!hasOutputColumn)
            {
                foreach (IDTSInputColumn100 col in this.ComponentMetaData.InputCollection[0].InputColumnCollection)
                {
                    foreach (IDTSCustomProperty100 input in col.CustomPropertyCollection)
                    {
                        if (input.Name == "IsOutput")
                        {
                            hasOutputColumn = true;
                            break;
                        }
                    }
                    if (hasOutputColumn) break;
                }
            }
            if (!hasOutputColumn)
            {
                return "Could not find the output column or input column to be replaced with the converted timezone date. Please open the UI and click 'OK' to refresh the metadata.";
            }
            return string.Empty;
        }

        protected override void SetupForExecute()
        {
            // The default is Tzdb.nzd inside the folder stored in the registry value TimezoneDB,
            // with "\DB\" used when that value is absent; a folder of C:\TF\DB gives
            // C:\TF\DB\Tzdb.nzd.
            string dbPath = string.Format(@"{0}\Tzdb.nzd",
                                          Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory",
                                                            "TimezoneDB", @"\DB\").ToString());
            IDTSCustomProperty100 prop = ComponentMetaData.CustomPropertyCollection["TimeZone Database Path"];
            if (prop != null && prop.Value != null)
            {
                string value = prop.Value.ToString();
                // A value containing a backslash or "//" is treated as a full path; anything else
                // is taken as a file name under the registry folder.
                if (value.Contains("\\") || value.Contains("//"))
                {
                    if (File.Exists(prop.Value.ToString()))
                    {
                        dbPath = prop.Value.ToString();
                    }
                    else
                    {
                        // A missing override file only raises a warning, and the default path is
                        // kept.
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name, string.Format("Could not find file '{0}'. Using default database.", prop.Value.ToString()), "",
                                                      0);
                    }
                }
                else
                {
                    // The name is appended with no separator, so "C:\TF\DB\" plus "Custom.nzd"
                    // becomes "C:\TF\DB\Custom.nzd". When the value is empty, as SetupComponent
                    // leaves it, tmp is only the folder path, File.Exists returns false for it,
                    // and the warning fires before the default is used.
                    string tmp = string.Format(
                        @"{0}{1}",
                        Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "TimezoneDB", @"\DB\").ToString(),
                        value);
                    if (File.Exists(tmp))
                    {
                        dbPath = tmp;
                    }
                    else
                    {
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name, string.Format("Could not find file '{0}'. Using default database.", tmp), "", 0);
                    }
                }
            }
            // Created only after the path is settled, because the converter is bound to one
            // database file.
            _timezoneConversion = new TimezoneConversion(dbPath);

            prop = ComponentMetaData.CustomPropertyCollection["OriginalTimezoneSource"];
            if (prop != null && prop.Value != null)
            {
                _originalTimezoneSource = (TimeZoneSourceEnum)prop.Value;
            }
            prop = ComponentMetaData.CustomPropertyCollection["ConvertedTimezoneSource"];
            if (prop != null && prop.Value != null)
            {
                _convertedTimezoneSource = (TimeZoneSourceEnum)prop.Value;
            }

            // Sources are read first because this switch depends on _originalTimezoneSource.
            prop = ComponentMetaData.CustomPropertyCollection["OriginalTimeZoneValue"];
            if (prop != null && prop.Value != null)
            {
                TimeZoneSourceEnum source = _originalTimezoneSource;
                switch (source)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        _originalTimezoneValue = Convert.ToString(prop.Value);
                        break;
                    case TimeZoneSourceEnum.Column:
                        {
                            _originalTimezoneValue = Convert.ToString(prop.Value);
                            // Lineage IDs are stored with a "#" prefix, which is removed before
                            // parsing, so "#123" becomes 123 and then a buffer index.
                            IDTSInputColumn100 col = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(_originalTimezoneValue.Replace("#", string.Empty)));
                            _outputOriginalTimezoneIndex = this.BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, col.LineageID);
                            break;
                        }
                    case TimeZoneSourceEnum.Variable:
                        // The variable is read once here, and ProcessBuffer uses that stored value
                        // for every row.
                        _originalTimezoneValue = GetVariableValue<string>(Convert.ToString(prop.Value));
                        break;
                }
            }
            prop = ComponentMetaData.CustomPropertyCollection["ConvertedTimeZoneValue"];
            if (prop != null && prop.Value != null)
            {
                TimeZoneSourceEnum source = _convertedTimezoneSource;
                switch (source)
                {
                    case TimeZoneSourceEnum.StaticValue:
                        _convertedTimezoneValue = Convert.ToString(prop.Value);
                        break;
                    case TimeZoneSourceEnum.Column:
                        {
                            _convertedTimezoneValue = Convert.ToString(prop.Value);
                            IDTSInputColumn100 col = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(_convertedTimezoneValue.Replace("#", string.Empty)));
                            _outputConvertedTimezoneIndex = this.BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, col.LineageID);
                            break;
                        }
                    case TimeZoneSourceEnum.Variable:
                        _convertedTimezoneValue = GetVariableValue<string>(Convert.ToString(prop.Value));
                        break;
                }
            }

            // Only the inner loop breaks, so when several input columns are marked, the last
            // marked one sets the index.
            foreach (IDTSInputColumn100 col in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                foreach (IDTSCustomProperty100 prop2 in col.CustomPropertyCollection)
                {
                    if (prop2.Name == "IsOutput")
                    {
                        _outputColumnIndex = this.BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, col.LineageID);
                        break;
                    }
                }
            }
            // Output columns are searched only when no input column gave an index other than 0.
            if (_outputColumnIndex == 0)
            {
                foreach (IDTSOutputColumn100 col in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
                {
                    foreach (IDTSCustomProperty100 prop2 in col.CustomPropertyCollection)
                    {
                        if (prop2.Name == "IsOutput")
                        {
                            // A synchronous output shares the input's buffer, so the lookup still
                            // uses the input buffer.
                            _outputColumnIndex = this.BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, col.LineageID);
                            break;
                        }
                    }
                }
            }
            prop = ComponentMetaData.CustomPropertyCollection["SourceColumnID"];
            if (prop != null && prop.Value != null)
            {
                // Same "#" stripping as for timezone columns; without this property the date index
                // stays 0.
                _outputSourceDateIndex = this.BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, Convert.ToInt32(prop.Value.ToString().Replace("#", string.Empty)));
            }
        }

        protected override string InitialName
        {
            // Matches DisplayName in the class attribute.
            get { return "TF Timezone Conversion Transform"; }
        }

        protected override string InitialDescription
        {
            get { return "The Timezone Conversion Transform converts a date between two timezones using the tzdatabase"; }
        }

        protected override void SetupComponent()
        {
            IDTSInput100 input = this.ComponentMetaData.InputCollection.New();
            input.Name = "Input";
            // Any row error fails the whole component instead of redirecting rows.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            IDTSOutput100 output = this.ComponentMetaData.OutputCollection.New();
            output.Name = "Output";
            output.IsErrorOut = false;
            // Makes the output synchronous, so rows flow through the input buffer and the
            // converted date is written into an existing buffer column.
            output.SynchronousInputID = input.ID;

            // The enum's type name is set as TypeConverter so the designer offers the enum members
            // as choices.
            CreateCustomProperty<TimeZoneSourceEnum>(
                "OriginalTimezoneSource",
                "The source of the originating time zone before the conversion",
                TimeZoneSourceEnum.StaticValue, string.Empty, true).TypeConverter = typeof(TimeZoneSourceEnum).AssemblyQualifiedName;

            // ContainsID marks the value as holding "#"-prefixed lineage IDs, matching the
            // stripping in SetupForExecute.
            CreateCustomProperty<string>(
                "OriginalTimeZoneValue",
                "The value of the originating time zone before the conversion",
                string.Empty, string.Empty, true).ContainsID = true;

            CreateCustomProperty<TimeZoneSourceEnum>(
                "ConvertedTimezoneSource",
                "The source of the converted time zone after the conversion",
                TimeZoneSourceEnum.StaticValue, string.Empty, true).TypeConverter = typeof(TimeZoneSourceEnum).AssemblyQualifiedName;
            CreateCustomProperty<string>(
                "ConvertedTimeZoneValue",
                "The value of the converted time zone after the conversion",
                string.Empty, string.Empty, true).ContainsID = true;

            CreateCustomProperty<string>(
                "SourceColumnID",
                "The identifier of the source data for the conversion",
                string.Empty, string.Empty, true).ContainsID = true;

            // Must use the same name that SetupForExecute and UpgradeComponent use, or the
            // override is never found.
            IDTSCustomProperty100 timezoneDatabasePath = ComponentMetaData.CustomPropertyCollection.New();
            timezoneDatabasePath.Name = "TimeZone Database Path";
            timezoneDatabasePath.Description = "Use this path to override the default path of the timezone database stored in the program files directory";
            timezoneDatabasePath.Value = string.Empty;
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            
        }

        /// <summary>
        /// Empty, so any usage type is accepted on any column.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // Each row chooses its zone names separately, so zones from columns may differ from
            // row to row.
            while (buffer.NextRow())
            {
                string originalTimezone;
                if (_originalTimezoneSource == TimeZoneSourceEnum.Column)
                {
                    // Cast straight to string, so the timezone column must hold text.
                    originalTimezone = (string)buffer[_outputOriginalTimezoneIndex];
                }
                else
                {
                    originalTimezone = _originalTimezoneValue;
                }

                string convertedTimezone;
                if (_convertedTimezoneSource == TimeZoneSourceEnum.Column)
                {
                    convertedTimezone = (string)buffer[_outputConvertedTimezoneIndex];
                }
                else
                {
                    convertedTimezone = _convertedTimezoneValue;
                }

                // A null date produces a null result instead of calling the converter.
                if (buffer[_outputSourceDateIndex] == null)
                {
                    buffer.SetNull(_outputColumnIndex);
                }
                else
                {
                    // The source value is unboxed as DateTime, so the date column must be one the
                    // buffer returns as DateTime.
                    DateTime converted = _timezoneConversion.ConvertTimezone(originalTimezone, convertedTimezone, (DateTime)buffer[_outputSourceDateIndex]);
                    buffer[_outputColumnIndex] = converted;
                }
                
            }
        }

        protected override void FinalizeInput(int inputId)
        {

        }

        protected override void UpgradeComponent(int version)
        {
            // Reads the version from this class's own attribute, currently 2.
            int currentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int metadataVersion = ComponentMetaData.Version;
            if (currentVersion != metadataVersion)
            {
                // Metadata saved at version 0 or 1 lacks the database path property, so it is
                // added with the same defaults as SetupComponent.
                if (metadataVersion <= 1)
                {
                    IDTSCustomProperty100 timezoneDatabasePath = ComponentMetaData.CustomPropertyCollection.New();
                    timezoneDatabasePath.Name = "TimeZone Database Path";
                    timezoneDatabasePath.Description = "Use this path to override the default path of the timezone database stored in the program files directory";
                    timezoneDatabasePath.Value = string.Empty;
                }

                // Stamping the new version keeps the upgrade from running again on the next load.
                ComponentMetaData.Version = currentVersion;
            }
        }
    }
}
