using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    ///     Holds the user settings for generating nullable byte values.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class NullableByteSettings : NullableRangeBaseSettings<byte?>
    {
        private readonly Guid _id = new Guid(SettingsId);
        private byte? _maxValue;
        private byte? _minValue;

        /// <summary>
        ///     Specifies the settings ID of this class.
        /// </summary>
        public const string SettingsId = "5D5EB1D8-E952-4F6F-9B33-A8FCA5A08CDD";

        /// <summary>
        ///     Initializes a new instance of <see cref="NullableByteSettings" /> class.
        /// </summary>
        public NullableByteSettings()
        {
            // The full byte range is the default until a column or the user narrows it.
            _maxValue = byte.MaxValue;
            _minValue = byte.MinValue;
        }

        /// <summary>
        ///     Indicates whether this instance can generate explicit values.
        /// </summary>
        /// <returns>
        ///     True if this settings class can use explicit values. False, otherwise.
        /// </returns>
        [Browsable(false)]
        public override bool CanGenerateExplicitValues
        {
            get { return true; }
        }

        /// <summary>
        ///     Indicates whether this instance can generate random values.
        /// </summary>
        /// <returns>
        ///     True if this settings class can generate random values; false, otherwise.
        /// </returns>
        [Browsable(false)]
        public override bool CanGenerateRandomValues
        {
            get { return true; }
        }

        /// <summary>
        ///     Indicates whether this instance can generate sequential values.
        /// </summary>
        /// <returns>
        ///     True if this settings class can generate sequential values. False, otherwise.
        /// </returns>
        [Browsable(false)]
        public override bool CanGenerateSequentialValues
        {
            get { return true; }
        }

        /// <summary>
        ///     Stores the unique ID associated with this type of output settings.
        /// </summary>
        [Browsable(false)]
        public override Guid Id
        {
            get { return _id; }
        }

        /// <summary>
        ///     Gets or sets the maximum value to generate.
        /// </summary>
        [Display(ResourceType = typeof (Strings), Name = "MaximumValue")]
        public override byte? MaxValue
        {
            get { return _maxValue; }
            set
            {
                // Nullable Equals compares HasValue and value, so setting the same value, null
                // included, neither revalidates nor raises a notification.
                if (value.Equals(_maxValue))
                {
                    return;
                }

                _maxValue = value;

                ValidateValues();
                // A null property name tells WPF bindings that every property may have changed,
                // since validation can change error state as well as the value.
                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        ///     Gets or sets the minimum value to generate.
        /// </summary>
        [Display(ResourceType = typeof (Strings), Name = "MinimumValue")]
        public override byte? MinValue
        {
            get { return _minValue; }
            set
            {
                if (Equals(value, _minValue))
                {
                    return;
                }

                _minValue = value;

                ValidateValues();
                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        ///     Copies this <see cref="NullableByteSettings" /> instance.
        /// </summary>
        /// <returns>
        ///     A new instance of <see cref="NullableByteSettings" /> with all of the values set from this instance.
        /// </returns>
        public override object Clone()
        {
            // MaxValue is assigned before MinValue, and each setter validates, so the range is
            // checked while half-copied; the final state matches the source.
            return new NullableByteSettings
            {
                ExplicitValue = ExplicitValue,
                IsIncludeNullValues = IsIncludeNullValues,
                IsUseExplicitValue = IsUseExplicitValue,
                MaxValue = MaxValue,
                MinValue = MinValue,
            };
        }

        /// <summary>
        ///     Applies the state of this instance from the provided <paramref name="element" />.
        /// </summary>
        /// <param name="element">
        ///     The object containing the stored values to use to populate the data in this instance.
        /// </param>
        public override void FromXElement(XElement element)
        {
            // Check arguments
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            if (element.Name.LocalName != "NullableByteSettings")
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                        Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "NullableByteSettings"),
                    "element");
            }

            // Check ID
            var parsedId = Guid.Empty;
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));

            if (parsedId != Id)
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                        Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, GetType().Name),
                    "element");
            }

            // Load values
            element.ParseChildAttribute("IsIncludeNullValues", XAttributeParsers.Boolean(x => IsIncludeNullValues = x));
            element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

            var explicitValue = element.Element("ExplicitValue");
            var explicitValueTemp = byte.MinValue;
            // Only text that parses as 0..255 is taken; anything else keeps the current
            // ExplicitValue.
            if ((explicitValue != null) &&
                !string.IsNullOrWhiteSpace(explicitValue.Value) &&
                byte.TryParse(explicitValue.Value, out explicitValueTemp))
            {
                ExplicitValue = explicitValueTemp;
            }

            var maxValue = element.Element("MaxValue");
            // The seed is overwritten by TryParse either way, so it only matters as the value the
            // variable holds before the call.
            var maxValueTemp = MaxValue ?? byte.MaxValue;
            if ((maxValue != null) &&
                !string.IsNullOrWhiteSpace(maxValue.Value) &&
                byte.TryParse(maxValue.Value, out maxValueTemp))
            {
                // Max is loaded before min, so the pair may briefly look inverted during
                // validation when both narrow.
                MaxValue = maxValueTemp;
            }

            var minValue = element.Element("MinValue");
            var minValueTemp = MinValue ?? byte.MinValue;
            if ((minValue != null) &&
                !string.IsNullOrWhiteSpace(minValue.Value) &&
                byte.TryParse(minValue.Value, out minValueTemp))
            {
                MinValue = minValueTemp;
            }
        }

        /// <summary>
        ///     Applies the <see cref="IDataGenerationColumn" /> constraints to this instance.
        /// </summary>
        /// <param name="column">
        ///     The <see cref="IDataGenerationColumn" /> instance that was generated from the schema.
        /// </param>
        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            // Check arguments
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }

            IsIncludeNullValues = column.IsNullable;

            if (!column.IsLimitedValues)
            {
                return;
            }

            // The casts truncate: a column limit outside 0..255 wraps, e.g. 300 becomes 44.
            var minValue = (byte) column.NumericMinLimit;
            var maxValue = (byte) column.NumericMaxLimit;

            // Settings only ever narrow toward the column limits here; a wider user range shrinks,
            // a narrower one is kept. A null bound compares false and is left null.
            if (minValue > MinValue)
            {
                MinValue = minValue;
            }

            if (maxValue < MaxValue)
            {
                MaxValue = maxValue;
            }
        }

        /// <summary>
        ///     Generates data based on the settings provided to this instance.
        /// </summary>
        /// <returns>
        ///     A new instance of <see cref="byte" /> containing the output value
        ///     generated from these settings.
        /// </returns>
        public override byte? GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
            {
                return ExplicitValue;
            }

            // Produce a value
            var maxVal = MaxValue.GetValueOrDefault(byte.MaxValue);
            var minVal = MinValue.GetValueOrDefault(byte.MinValue);

            var realMaxVal = maxVal;
            var realMinVal = minVal;

            // Column limits are applied again at generation time without changing the stored
            // settings.
            if (DataGenerationColumn != null && DataGenerationColumn.IsLimitedValues)
            {
                if (maxVal > DataGenerationColumn.NumericMaxLimit)
                {
                    realMaxVal = (byte) DataGenerationColumn.NumericMaxLimit;
                }

                if (minVal < DataGenerationColumn.NumericMinLimit)
                {
                    realMinVal = (byte) DataGenerationColumn.NumericMinLimit;
                }
            }
            
            // Random.Next excludes its upper bound, so one is added to include MaxValue; with 0
            // and 255 the result is 0..255, and equal bounds always return that value.
            return (byte) Random.Next(realMinVal, realMaxVal + 1);
        }

        /// <summary>
        ///     Produces an XML element that holds the state of this instance.
        /// </summary>
        /// <returns>
        ///     An instance of <see cref="XElement" /> representing the state of this instance.
        /// </returns>
        public override XElement ToXElement()
        {
            // A null bound is saved as the type's limit, so on reload it comes back as 255 or 0
            // rather than null.
            return new XElement("NullableByteSettings",
                Id.ToXAttribute("Id"),
                IsIncludeNullValues.ToXAttribute("IsIncludeNullValues"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                new XElement("ExplicitValue", ExplicitValue.HasValue ? ExplicitValue.Value.ToString(CultureInfo.InvariantCulture) : string.Empty),
                new XElement("MaxValue", MaxValue.HasValue ? MaxValue.Value.ToString(CultureInfo.InvariantCulture) : byte.MaxValue.ToString(CultureInfo.InvariantCulture)),
                new XElement("MinValue", MinValue.HasValue ? MinValue.Value.ToString(CultureInfo.InvariantCulture) : byte.MinValue.ToString(CultureInfo.InvariantCulture))
                );
        }
    }
}
