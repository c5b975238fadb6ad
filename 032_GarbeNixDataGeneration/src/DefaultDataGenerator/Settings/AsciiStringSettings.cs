/*
 * Generates random ASCII strings from a length range, a flag that allows control characters, and
 * the nullable and explicit-value options inherited from the base class. Setting either length
 * revalidates both lengths and then raises a change notification for all properties, so the error
 * state follows every edit. An attached column's CharacterMaxLength also feeds that validation.
 * GenerateTypeOutput returns either the explicit value or a string of characters drawn from codes
 * 0 to 127. ToXElement and FromXElement write and read the same element layout, which is checked
 * by element name and Id.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.CustomDataTypes;
using GarbeNix.DataGeneration.Helpers;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    /// Exported through MEF under the settings interface, so composition can discover this type
    /// alongside the other output settings.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class AsciiStringSettings : NullableBaseSettings<AsciiString>
    {
        // ReSharper disable once InconsistentNaming
        public const string SettingsId = "BF87BA82-0374-4715-9FC7-75D75A7DC792";

        // ReSharper disable once InconsistentNaming
        private readonly Guid _id = new Guid(SettingsId);
        /// <summary>
        /// Backing fields; the constructor writes these directly, so the defaults are set without
        /// the validation and notification that the property setters perform.
        /// </summary>
        private bool _isIncludeNonPrintableCharacters;
        private int _maxLength;
        private int _minLength;

        public AsciiStringSettings()
        {
            _maxLength = int.MaxValue;
            _minLength = 0;
        }

        /// <summary>
        /// All three generation modes report support; Browsable(false) keeps these flags out of
        /// property grids.
        /// </summary>
        [Browsable(false)]
        public override bool CanGenerateExplicitValues
        {
            get { return true; }
        }

        [Browsable(false)]
        public override bool CanGenerateRandomValues
        {
            get { return true; }
        }

        [Browsable(false)]
        public override bool CanGenerateSequentialValues
        {
            get { return true; }
        }

        [Browsable(false)]
        public override Guid Id
        {
            get { return _id; }
        }

        [Display
            (ResourceType = typeof (Strings), Name = "IsIncludeNonPrintableCharacters")]
        public bool IsIncludeNonPrintableCharacters
        {
            get { return _isIncludeNonPrintableCharacters; }
            set
            {
                if (value.Equals(_isIncludeNonPrintableCharacters))
                {
                    return;
                }
                _isIncludeNonPrintableCharacters = value;

                RaisePropertyChanged("IsIncludeNonPrintableCharacters");
            }
        }

        [Range(0, int.MaxValue)]
        [Display
            (ResourceType = typeof(Strings), Name = "MaximumLength")]
        public int MaxLength
        {
            get { return _maxLength; }
            set
            {
                if (value == _maxLength)
                {
                    return;
                }
                _maxLength = value;

                // Both lengths are revalidated because the error on each bound depends on the
                // other. The null property name then tells listeners that every property,
                // including the other length, may have changed.
                ValidateLengths();
                RaisePropertyChanged(null);
            }
        }

        [Range(0, int.MaxValue)]
        [Display
            (ResourceType = typeof(Strings), Name = "MinimumLength")]
        public int MinLength
        {
            get { return _minLength; }
            set
            {
                if (value == _minLength)
                {
                    return;
                }
                _minLength = value;
                // Same order as MaxLength: revalidate both bounds, then notify for all properties.
                ValidateLengths();
                RaisePropertyChanged(null);
            }
        }

        [Display
            (ResourceType = typeof (Strings), Name = "ExplicitValue")]
        public string ExplicitTypedValue
        {
            // Exposes the explicit string for editing. A missing explicit value reads as null, and
            // every assignment wraps the string, null included, in a new AsciiString.
            get { return ExplicitValue == null ? null : ExplicitValue.Value; }
            set { ExplicitValue = new AsciiString {Value = value}; }
        }

        /// <summary>
        ///     Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        ///     A new object that is a copy of this instance.
        /// </returns>
        public override object Clone()
        {
            // Copies through the property setters in this order, so MaxLength is set before
            // MinLength and each length assignment runs validation on the clone.
            return new AsciiStringSettings
            {
                ExplicitValue = ExplicitValue,
                IsIncludeNonPrintableCharacters = IsIncludeNonPrintableCharacters,
                IsIncludeNullValues = IsIncludeNullValues,
                IsNullable = IsNullable,
                IsUseExplicitValue = IsUseExplicitValue,
                MaxLength = MaxLength,
                MinLength = MinLength
            };
        }

        public override void FromXElement(System.Xml.Linq.XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");
            // The element's local name and its Id attribute must both match this type; either
            // mismatch throws ArgumentException with the same message.
            if (element.Name.LocalName != "AsciiStringSettings")
                throw new ArgumentException
                    (string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "AsciiStringSettings"), "element");
            var parsedId = Guid.Empty;
            element.ParseChildAttribute("Id",
                    XAttributeParsers.Guid(x => parsedId = x));
            if (parsedId != Id)
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, GetType().Name), "element");
            element.ParseChildAttribute("IsIncludeNonPrintableCharacters",
                XAttributeParsers.Boolean(x => IsIncludeNonPrintableCharacters = x));
            element.ParseChildAttribute("IsIncludeNullValues",
                XAttributeParsers.Boolean(x => IsIncludeNullValues = x));
            element.ParseChildAttribute("IsNullable",
                XAttributeParsers.Boolean(x => IsNullable = x));
            element.ParseChildAttribute("IsUseExplicitValue",
                XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

            // When an ExplicitValue element is present, its text always replaces the explicit
            // value; when it is absent, the current one stays.
            var explicitElement = element.Element("ExplicitValue");
            if (explicitElement != null)
                ExplicitValue = new AsciiString {Value = explicitElement.Value};
            var maxLengthElement = element.Element("MaxLength");
            // A length keeps its current value when its element is missing, empty or not an
            // integer. MaxLength is applied before MinLength, and because each setter revalidates
            // both bounds, the final error state reflects the pair as loaded.
            var parsedMax = MaxLength;
            if (maxLengthElement != null && !string.IsNullOrEmpty(maxLengthElement.Value) &&
                int.TryParse(maxLengthElement.Value, out parsedMax))
                MaxLength = parsedMax;
            var minLengthElement = element.Element("MinLength");
            var parsedMin = MinLength;
            if (minLengthElement != null && !string.IsNullOrEmpty(minLengthElement.Value) &&
                int.TryParse(minLengthElement.Value, out parsedMin))
                MinLength = parsedMin;
        }

        /// <summary>
        ///     Takes the maximum length and the nullability from the column.
        /// </summary>
        /// <param name="column">The column.</param>
        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null)
                throw new ArgumentNullException("column");

            // Only a positive column length overrides MaxLength; zero or negative leaves the
            // current maximum. Nullability sets both IsNullable and IsIncludeNullValues, so a
            // non-nullable column also stops GenerateOutput from returning null.
            if (column.CharacterMaxLength > 0)
                MaxLength = column.CharacterMaxLength;
            IsIncludeNullValues = IsNullable = column.IsNullable;
        }

        public override AsciiString GenerateTypeOutput()
        {
            // In explicit mode with no explicit value set, the result is an AsciiString whose
            // Value is null rather than a null result.
            if (IsUseExplicitValue)
                return ExplicitValue ?? new AsciiString {Value = null};

            // The length is capped at 5000 and the upper bound is made inclusive. For example, min
            // 3 and max 10 gives 3..10, while min = max = 8000 gives 5000. If MinLength is greater
            // than the capped maximum, it is lowered to it.
            var length = MinLength == MaxLength
                ? MaxLength > 5000 ? 5000 : MaxLength
                : Random.Next(Math.Min(MinLength, MaxLength > 5000 ? 5000 : MaxLength), (MaxLength > 5000 ? 5000 : MaxLength) + 1);

            var output = new char[length];

            // Rejection sampling: each slot draws codes 0 to 127 until one is accepted. Control
            // characters (0 to 31 and 127) are rejected unless IsIncludeNonPrintableCharacters is
            // set, so by default only the 95 printable codes appear. A length of 0 skips the loop
            // entirely.
            for (var i = 0; i < length; ++i)
            {
                while (true)
                {
                    var newChar = (char) Random.Next(0, 128);

                    if (!char.IsControl(newChar) || IsIncludeNonPrintableCharacters)
                    {
                        output[i] = newChar;
                        break;
                    }
                }
            }
            return new AsciiString {Value = new string(output)};
        }

        public override System.Xml.Linq.XElement ToXElement()
        {
            // Element and attribute names here must match those read by FromXElement. Lengths use
            // invariant culture, and a null explicit value is written as empty text.
            return new System.Xml.Linq.XElement
                (
                "AsciiStringSettings",
                Id.ToXAttribute("Id"),
                IsIncludeNonPrintableCharacters.ToXAttribute("IsIncludeNonPrintableCharacters"),
                IsIncludeNullValues.ToXAttribute("IsIncludeNullValues"),
                IsNullable.ToXAttribute("IsNullable"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                new System.Xml.Linq.XElement("ExplicitValue")
                {
                    Value = ExplicitValue != null && ExplicitValue.Value != null ? ExplicitValue.Value : string.Empty
                },
                new System.Xml.Linq.XElement("MaxLength") {Value = MaxLength.ToString(CultureInfo.InvariantCulture)},
                new System.Xml.Linq.XElement("MinLength") {Value = MinLength.ToString(CultureInfo.InvariantCulture)}
                );
        }

        /// <summary>
        /// Minimum is checked first, then maximum. Each check removes its old error before possibly
        /// adding it again, so the error map holds only current problems.
        /// </summary>
        private void ValidateLengths()
        {
            ValidateMinLength();
            ValidateMaxLength();
        }

        private void ValidateMaxLength()
        {
            RemoveError("MaxLength");

            // MaxLength is invalid when it is below MinLength or, once a column is attached, above
            // the column's CharacterMaxLength. For example, a column length of 50 with MaxLength
            // 100 is flagged.
            if (MaxLength < MinLength || (
                                             DataGenerationColumn != null &&
                                             MaxLength > DataGenerationColumn.CharacterMaxLength
                                         )
                )
            {
                AddError("MaxLength", Strings.MaxLengthArgumentMessage);
            }
        }

        private void ValidateMinLength()
        {
            RemoveError("MinLength");

            // The setter does not enforce the Range attribute, so a negative minimum is caught
            // here, as well as a minimum above the maximum.
            if (MinLength < 0 || MinLength > MaxLength)
            {
                AddError("MinLength", Strings.MinLengthArgumentMessage);
            }
        }
    }
}
