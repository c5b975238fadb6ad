using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Helpers;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    ///     The output settings that are used for a float field. This allows
    ///     users to either use an explicit value, use a random value, or use
    ///     progressive values. In addition the options allow users to select
    ///     a minimum and maximum value for the random and progressive values.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class NullableFloatSettings : NullableRangeBaseSettings<float?>
    {
        /// <summary>
        /// Every instance shares this ID, so a saved element written by one instance can be loaded
        /// by any other of this type.
        /// </summary>
        private readonly Guid _id = new Guid(SettingsId);
        private float? _maxValue;
        private float? _minValue;

        /// <summary>
        ///     The default constructor for a column of type float. This sets the default
        ///     minimum value to zero and the default maximum value to the largest float.
        /// </summary>
        public NullableFloatSettings()
        {
            // The default range runs from zero to the largest float, so random values are
            // non-negative until the range is changed or limited by a column.
            _maxValue = float.MaxValue;
            _minValue = 0;
        }

        /// <summary>
        ///     Always returns true since for a float value you can always choose to set
        ///     an explicit value.
        /// </summary>
        [Browsable(false)]
        public override bool CanGenerateExplicitValues
        {
            get { return true; }
        }

        /// <summary>
        ///     Always returns true since for a float value you can always choose to generate a
        ///     random value.
        /// </summary>
        [Browsable(false)]
        public override bool CanGenerateRandomValues
        {
            get { return true; }
        }

        /// <summary>
        ///     Always returns true since for a float value you can always choose to
        ///     generate sequential values.
        /// </summary>
        [Browsable(false)]
        public override bool CanGenerateSequentialValues
        {
            get { return true; }
        }

        /// <summary>
        ///     The value for the ID that is used to save and load the values that were
        ///     stored on a specific connection. The value is the same for all instances
        ///     of the same type of settings.
        /// </summary>
        [Browsable(false)]
        public override Guid Id
        {
            get { return _id; }
        }

        /// <summary>
        ///     The maximum value that should be used when generating random values
        ///     for this type of settings.
        /// </summary>
        [Display(ResourceType = typeof (Strings), Name = "MaximumValue")]
        public override float? MaxValue
        {
            get { return _maxValue; }
            set
            {
                // Nullable equality treats two nulls as equal, so assigning the same value,
                // including null, does not validate again or raise a change notification.
                if (value.Equals(_maxValue))
                {
                    return;
                }

                _maxValue = value;
                // Validation runs before the notification, so listeners see the error state that
                // matches the new maximum.
                ValidateValues();
                RaisePropertyChanged();
            }
        }

        /// <summary>
        ///     The minimum value that should be used when generating random values
        ///     for this type of settings.
        /// </summary>
        [Display(ResourceType = typeof (Strings), Name = "MinimumValue")]
        public override float? MinValue
        {
            get { return _minValue; }
            set
            {
                if (Equals(value, _minValue))
                {
                    return;
                }

                // Validation runs before the notification, so listeners see the error state that
                // matches the new minimum.
                _minValue = value;
                ValidateValues();
                RaisePropertyChanged();
            }
        }

        /// <summary>
        ///     Returns a copy of this object. Note this is not a deep copy in that the references
        ///     to related items can be done.
        /// </summary>
        /// <returns>A copy of this object.</returns>
        public override object Clone()
        {
            // MaxValue is assigned before MinValue, and each setter validates. The pair can
            // therefore be checked briefly against the constructor defaults, 0 and float.MaxValue,
            // before the copy holds the source's range.
            return new NullableFloatSettings
            {
                ExplicitValue = ExplicitValue,
                IsIncludeNullValues = IsIncludeNullValues,
                IsUseExplicitValue = IsUseExplicitValue,
                MaxValue = MaxValue,
                MinValue = MinValue
            };
        }

        /// <summary>
        ///     Performs the action of loading the settings from an XElement. This is
        ///     used when loading a saved generation specification from a file.
        /// </summary>
        /// <param name="element">The element to load the values from.</param>
        public override void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // The element name must match exactly. An element written by another settings type is
            // rejected before its ID is read.
            if (element.Name.LocalName == null || element.Name.LocalName != "NullableFloatSettings")
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        "NullableFloatSettings"), "element");
            }

            // If the Id attribute is missing or cannot be parsed, parsedId stays Guid.Empty and
            // the ID check below fails.
            var parsedId = Guid.Empty;
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));
            if (parsedId != Id)
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                        Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, GetType().Name),
                    "element");
            }

            element.ParseChildAttribute("IsIncludeNullValues", XAttributeParsers.Boolean(x => IsIncludeNullValues = x));
            element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));
            var explicitValue = element.Element("ExplicitValue");

            float fExplicitValue;
            // An explicit value that is missing, blank or unparsable leaves the current
            // ExplicitValue unchanged. Invariant culture matches the format ToXElement writes.
            if (explicitValue != null && !string.IsNullOrWhiteSpace(explicitValue.Value) &&
                float.TryParse(explicitValue.Value, NumberStyles.Float | NumberStyles.AllowThousands,
                    CultureInfo.InvariantCulture, out fExplicitValue))
            {
                ExplicitValue = fExplicitValue;
            }

            var xMaxValue = element.Element("MaxValue");
            // TryParse overwrites maxValue in every case, so this fallback is never assigned to
            // MaxValue. Only a parsed value reaches the setter.
            var maxValue = MaxValue ?? float.MaxValue;
            // An empty MaxValue element, which ToXElement writes for a null maximum, leaves the
            // current maximum in place rather than restoring null.
            if (xMaxValue != null && !string.IsNullOrWhiteSpace(xMaxValue.Value) &&
                float.TryParse(xMaxValue.Value, NumberStyles.Float | NumberStyles.AllowThousands,
                    CultureInfo.InvariantCulture, out maxValue))
            {
                MaxValue = maxValue;
            }

            var xMinValue = element.Element("MinValue");
            var minValue = MinValue ?? float.MinValue;
            // An empty MinValue element, which ToXElement writes for a null minimum, restores null.
            if (xMinValue != null && !string.IsNullOrWhiteSpace(xMinValue.Value) &&
                float.TryParse(xMinValue.Value, NumberStyles.Float | NumberStyles.AllowThousands,
                    CultureInfo.InvariantCulture, out minValue))
            {
                MinValue = minValue;
            }
            else if (xMinValue != null && string.IsNullOrWhiteSpace(xMinValue.Value))
            {
                MinValue = null;
            }
        }

        /// <summary>
        ///     Applies the given constraint from the underlying column.
        /// </summary>
        /// <param name="column">The column whose constraints should be applied.</param>
        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }

            // Nullability is copied from the column even when its value limits are ignored below.
            IsIncludeNullValues = column.IsNullable;

            if (!column.IsLimitedValues)
            {
                return;
            }

            // The column limits are cast to float, so they may lose precision compared with the
            // column's own values.
            var minConstraint = (float) column.NumericMinLimit;
            var maxConstraint = (float) column.NumericMaxLimit;
            // A lifted comparison with a null MinValue is false, so a null minimum is never
            // replaced by the column's limit. The range is only narrowed, never widened.
            if (minConstraint > MinValue)
            {
                MinValue = minConstraint;
            }

            // A null MaxValue likewise stays null. It is clamped only when the column's maximum is
            // smaller.
            if (maxConstraint < MaxValue)
            {
                MaxValue = maxConstraint;
            }
        }

        /// <summary>
        ///     The method that is responsible for making the output generation for the underlying column.
        /// </summary>
        public override float? GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
            {
                return ExplicitValue;
            }
            // A null bound means unbounded. A null minimum falls back to float.MinValue, not to
            // the constructor's default of zero.
            var myMaxValue = MaxValue ?? float.MaxValue;
            var myMinValue = MinValue ?? float.MinValue;
            // The column limits are applied again at generation time and cast to float, so a range
            // set after ApplyConstraintsFrom still stays inside them.
            var maxValue = DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues
                ? myMaxValue
                : (myMaxValue > DataGenerationColumn.NumericMaxLimit
                    ? (float) DataGenerationColumn.NumericMaxLimit
                    : myMaxValue);
            var minValue = DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues
                ? myMinValue
                : (myMinValue < DataGenerationColumn.NumericMinLimit
                    ? (float) DataGenerationColumn.NumericMinLimit
                    : myMinValue);

            return Random.NextFloat(minValue, maxValue);
        }

        /// <summary>
        ///     Performs the action of producing an XElement from these settings.
        /// </summary>
        public override XElement ToXElement()
        {
            XName name = "NullableFloatSettings";
            var xMaxValue = new XElement("MaxValue");
            var maxValue = MaxValue;
            // A null bound is written as an empty element; FromXElement reads an empty MinValue
            // back as null and skips an empty MaxValue.
            xMaxValue.Value = maxValue != null ? maxValue.Value.ToString(CultureInfo.InvariantCulture) : string.Empty;
            var xMinValue = new XElement("MinValue");
            var minValue = MinValue;
            xMinValue.Value = minValue != null ? minValue.Value.ToString(CultureInfo.InvariantCulture) : string.Empty;
            var xExplicitValue = new XElement("ExplicitValue");
            var explicitValue = ExplicitValue;
            xExplicitValue.Value = explicitValue != null
                ? explicitValue.Value.ToString(CultureInfo.InvariantCulture)
                : string.Empty;
            // Elements are written in a fixed order: ID and flags as attributes, then explicit
            // value, maximum and minimum as child elements.
            return new XElement(name,
                Id.ToXAttribute("Id"),
                IsIncludeNullValues.ToXAttribute("IsIncludeNullValues"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                xExplicitValue,
                xMaxValue,
                xMinValue);
        }

        /// <summary>
        ///     The value for the ID that is used to save and load the values that were
        ///     stored on a specific connection.
        /// </summary>
        public const string SettingsId = "A85C0C97-2C3C-4F63-B0B1-E60C35C1145F";
    }
}
