using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Xml;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    ///     Holds the user settings for generating nullable char values.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class NullableCharSettings : NullableRangeBaseSettings<char?>
    {
        private readonly Guid _id = new Guid(SettingsId);
        private char? _maxValue;
        private char? _minValue;

        /// <summary>
        ///     Specifies the settings ID of this class.
        /// </summary>
        public const string SettingsId = "0F899629-67D5-413B-8823-03948A40A2A1";

        /// <summary>
        ///     Initializes a new instance of <see cref="NullableCharSettings" /> class.
        /// </summary>
        public NullableCharSettings()
        {
            // The default range spans every UTF-16 code unit, including ones the generator later
            // rejects.
            _maxValue = char.MaxValue;
            _minValue = char.MinValue;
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
        public override char? MaxValue
        {
            get { return _maxValue; }
            set
            {
                // Two nulls are equal and a null never equals a value.
                if (value == _maxValue)
                {
                    return;
                }

                _maxValue = value;

                ValidateValues();
                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        ///     Gets or sets the minimum value to generate.
        /// </summary>
        [Display(ResourceType = typeof (Strings), Name = "MinimumValue")]
        public override char? MinValue
        {
            get { return _minValue; }
            set
            {
                if (value == _minValue)
                {
                    return;
                }

                _minValue = value;

                ValidateValues();

                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        ///     Copies this <see cref="NullableCharSettings" /> instance.
        /// </summary>
        /// <returns>
        ///     A new instance of <see cref="NullableCharSettings" /> with all of the values set from this instance.
        /// </returns>
        public override object Clone()
        {
            // MaxValue is set before MinValue, each setter validating, matching the order in the
            // byte settings.
            return new NullableCharSettings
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

            if (element.Name.LocalName != "NullableCharSettings")
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                        Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "NullableCharSettings"),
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
            var explicitValueTemp = char.MinValue;
            // char.TryParse accepts only a single-character string; longer text leaves
            // ExplicitValue unchanged.
            if ((explicitValue != null) && !string.IsNullOrWhiteSpace(explicitValue.Value) && char.TryParse(XmlConvert.DecodeName(explicitValue.Value), out explicitValueTemp))
            {
                ExplicitValue = explicitValueTemp;
            }

            var maxValue = element.Element("MaxValue");
            // An empty MaxValue element, written for a null bound, is skipped, so the current
            // value stays.
            var maxValueTemp = MaxValue ?? char.MaxValue;
            if ((maxValue != null) && !string.IsNullOrWhiteSpace(maxValue.Value) && char.TryParse(XmlConvert.DecodeName(maxValue.Value), out maxValueTemp))
            {
                MaxValue = maxValueTemp;
            }

            var minValue = element.Element("MinValue");
            var minValueTemp = MinValue ?? char.MinValue;
            // A bound that is a space is saved encoded as _x0020_, so the IsNullOrWhiteSpace
            // check skips only an empty element.
            if ((minValue != null) && !string.IsNullOrWhiteSpace(minValue.Value) && char.TryParse(XmlConvert.DecodeName(minValue.Value), out minValueTemp))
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

            // A numeric limit above 65535 wraps when cast to char.
            var minValue = (char) column.NumericMinLimit;
            var maxValue = (char) column.NumericMaxLimit;

            // Lifted comparison with a null MinValue is false, so a null bound is left null.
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
        ///     A new instance of <see cref="char" /> containing the output value
        ///     generated from these settings.
        /// </returns>
        public override char? GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
            {
                return ExplicitValue;
            }

            // Produce a value
            // Deal with the case where the min and max are the same
            if (MinValue == MaxValue)
            {
                // Returning early also avoids Random.Next with equal bounds, which would always
                // give that one value anyway.
                return MinValue;
            }

            // define constants
            // max value is char.MaxValue
            // that is the upper limit
            const char upperLimit = char.MaxValue;

            // min value is char.MinValue
            const char lowerLimit = char.MinValue;

            // A range holding only rejected categories yields its lower bound instead of drawing.
            var rangeStart = MinValue ?? lowerLimit;
            var rangeEnd = MaxValue ?? upperLimit;
            var hasAcceptableValue = false;
            for (var i = (int) rangeStart; i <= rangeEnd && !hasAcceptableValue; i++)
            {
                hasAcceptableValue = !IsRejectedCategory(char.GetUnicodeCategory((char) i));
            }

            if (!hasAcceptableValue)
            {
                return rangeStart;
            }

            UnicodeCategory charCategory;
            char charValue;
            do
            {
                // Random.Next excludes its upper bound, so one is added to include MaxValue itself.
                charValue = (char) Random.Next(MinValue ?? lowerLimit, (MaxValue ?? upperLimit) + 1);
                // Unassigned, private-use, surrogate, control and format characters are redrawn so
                // the output is a printable single code unit.
                charCategory = char.GetUnicodeCategory(charValue);
            } while (IsRejectedCategory(charCategory));
            return charValue;
        }

        private static bool IsRejectedCategory(UnicodeCategory charCategory)
        {
            return (charCategory == UnicodeCategory.OtherNotAssigned) ||
                   (charCategory == UnicodeCategory.PrivateUse) ||
                   (charCategory == UnicodeCategory.Surrogate) ||
                   (charCategory == UnicodeCategory.Control) ||
                   (charCategory == UnicodeCategory.Format);
        }

        /// <summary>
        ///     Produces an XML element that holds the state of this instance.
        /// </summary>
        /// <returns>
        ///     An instance of <see cref="XElement" /> representing the state of this instance.
        /// </returns>
        public override XElement ToXElement()
        {
            return new XElement("NullableCharSettings",
                Id.ToXAttribute("Id"),
                IsIncludeNullValues.ToXAttribute("IsIncludeNullValues"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                new XElement("ExplicitValue", ExplicitValue.HasValue ? XmlConvert.EncodeNmToken(ExplicitValue.Value.ToString(CultureInfo.InvariantCulture)) : string.Empty),
                new XElement("MaxValue", MaxValue.HasValue ? XmlConvert.EncodeNmToken(char.ToString(MaxValue.Value)) : string.Empty),
                new XElement("MinValue", MinValue.HasValue ? XmlConvert.EncodeNmToken(char.ToString(MinValue.Value)) : string.Empty)
                );
        }
    }
}
