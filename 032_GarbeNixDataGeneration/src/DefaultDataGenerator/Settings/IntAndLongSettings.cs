/*
 * Two settings classes, one for int and one for long, produce random whole numbers on the same
 * pattern: a MinValue and MaxValue range, an explicit-value mode, and an optional column whose
 * numeric limits narrow the range. Changing either bound runs ValidateValues and then notifies all
 * properties. GenerateTypeOutput returns the explicit value when that mode is on; otherwise it
 * clamps the range to the column's limits, lowers the minimum if it passes the maximum, and draws
 * from the base Random that ApplySeed can replace. ToXElement and FromXElement round-trip the
 * settings, rejecting an element whose name or Id does not match the class.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Helpers;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    /// Exported through MEF as an output settings type; the Guid constant becomes its serialized
    /// Id.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class IntSettings : RangeBaseSettings<int>
    {
        // ReSharper disable once InconsistentNaming
        public const string SettingsId = "D04E8BB7-6362-44D5-8D91-5192ED4C25D0";

        // ReSharper disable once InconsistentNaming
        private readonly Guid _id = new Guid(SettingsId);

        /// <summary>
        /// Backing fields, written directly in the constructor so the defaults are set without
        /// validation or change notification.
        /// </summary>
        private int _maxValue;
        private int _minValue;

        /// <summary>
        ///     Initializes a new instance of the <see cref="IntSettings"/> class.
        /// </summary>
        public IntSettings()
        {
            // Defaults can be set in this manner.
            _maxValue = int.MaxValue;
            // The range starts at 0 to int.MaxValue until ApplyConstraintsFrom or an edit narrows
            // it.
            _minValue = 0;
        }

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
            (ResourceType = typeof(Strings), Name = "MaximumValue")]
        public override int MaxValue
        {
            get { return _maxValue; }
            set
            {
                if (value.Equals(_maxValue))
                {
                    return;
                }
                _maxValue = value;

                // Validation runs after the field is updated. The null property name then tells
                // listeners that every property, including MinValue, may have changed.
                ValidateValues();
                RaisePropertyChanged(null);
            }
        }

        [Display
            (ResourceType = typeof(Strings), Name = "MinimumValue")]
        public override int MinValue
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
        ///     Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        ///     A new object that is a copy of this instance.
        /// </returns>
        public override object Clone()
        {
            // The clone copies only the explicit value, the explicit mode and the range. MaxValue
            // is assigned before MinValue, and each assignment runs validation on the clone.
            return new IntSettings {ExplicitValue = ExplicitValue, IsUseExplicitValue = IsUseExplicitValue, MaxValue = MaxValue, MinValue = MinValue};
        }

        public override void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");
            // Name and Id must both match this class, otherwise ArgumentException is thrown; both
            // failures use the same message.
            if (element.Name.LocalName != "IntSettings")
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "IntSettings"), "element");
            var parsedId = Guid.Empty;
            element.ParseChildAttribute("Id",
                    XAttributeParsers.Guid(x => parsedId = x));
            if (parsedId != Id)
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, GetType().Name), "element");
            element.ParseChildAttribute("IsUseExplicitValue",
                XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

            // The explicit value changes only when its element holds text that parses as an int; a
            // missing, blank or invalid element leaves the current value.
            var explicitElement = element.Element("ExplicitValue");
            int parsedExplicit;
            if (explicitElement != null &&
                !string.IsNullOrWhiteSpace(explicitElement.Value) &&
                int.TryParse(explicitElement.Value, out parsedExplicit))
                ExplicitValue = parsedExplicit;

            // The bounds follow the same rule and are applied maximum first. Because each setter
            // revalidates, the loaded pair decides the final validation result.
            var maxValueElement = element.Element("MaxValue");
            var parsedMax = MaxValue;
            if (maxValueElement != null && !string.IsNullOrWhiteSpace(maxValueElement.Value) &&
                int.TryParse(maxValueElement.Value, out parsedMax))
                MaxValue = parsedMax;

            var minValueElement = element.Element("MinValue");
            var parsedMin = MinValue;
            if (minValueElement != null && !string.IsNullOrWhiteSpace(minValueElement.Value) &&
                int.TryParse(minValueElement.Value, out parsedMin))
                MinValue = parsedMin;
        }

        /// <summary>
        /// Narrows the range only, and only for columns with limited values. MinValue rises to the
        /// column minimum when that minimum is higher, and MaxValue falls to the column maximum
        /// when that maximum is lower. For example, the range 0 to int.MaxValue against column
        /// limits -128 to 127 keeps MinValue at 0 and sets MaxValue to 127.
        /// </summary>
        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null) throw new ArgumentNullException("column");

            if (!column.IsLimitedValues)
                return;

            var minLimit = (int) column.NumericMinLimit;
            var maxLimit = (int) column.NumericMaxLimit;
            if (minLimit > MinValue)
                MinValue = minLimit;
            if (maxLimit < MaxValue)
                MaxValue = maxLimit;
        }

        public override int GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
                return ExplicitValue;

            int maxValue, minValue;
            // Without a column, or when the column's values are not limited, the configured range
            // is used as is. Otherwise it is clamped to the column limits again here, so bounds
            // edited after ApplyConstraintsFrom still stay inside the column's range.
            if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
            {
                maxValue = MaxValue;
                minValue = MinValue;
            }
            else
            {
                maxValue = MaxValue <= DataGenerationColumn.NumericMaxLimit
                    ? MaxValue
                    : (int) DataGenerationColumn.NumericMaxLimit
                    ;

                minValue = MinValue >= DataGenerationColumn.NumericMinLimit
                    ? MinValue
                    : (int) DataGenerationColumn.NumericMinLimit
                    ;
            }

            // Keeps the lower bound from passing the upper one, which Random.Next would reject
            // with ArgumentOutOfRangeException. For example, MinValue 50 against a column maximum
            // of 20 gives 20 to 20, so 20 is returned.
            if (minValue > maxValue)
                minValue = maxValue;

            // The upper bound is exclusive. For example, min 1 and max 10 yield values 1 through
            // 9. Random.Next returns min when they are equal.
            return Random.Next(minValue, maxValue);
        }

        public override XElement ToXElement()
        {
            // Names match what FromXElement reads. Numbers use invariant culture, and the explicit
            // value is always written because an int cannot be null.
            return new XElement
                (
                "IntSettings",
                Id.ToXAttribute("Id"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                new XElement("ExplicitValue") {Value = ExplicitValue.ToString(CultureInfo.InvariantCulture)},
                new XElement("MaxValue") {Value = MaxValue.ToString(CultureInfo.InvariantCulture)},
                new XElement("MinValue") {Value = MinValue.ToString(CultureInfo.InvariantCulture)}
                );
        }
    }

    /// <summary>
    /// Long counterpart of IntSettings, exported the same way with its own Guid Id; it differs in
    /// value type, element name and the NextLong draw.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class LongSettings : RangeBaseSettings<long>
    {
        // ReSharper disable once InconsistentNaming
        public const string SettingsId = "60315379-39CA-4B1D-A88C-8E222CE4AA28";

        // ReSharper disable once InconsistentNaming
        private readonly Guid _id = new Guid(SettingsId);

        /// <summary>
        /// Backing fields set directly in the constructor, bypassing validation and notification.
        /// </summary>
        private long _maxValue;
        private long _minValue;

        /// <summary>
        ///     Initializes a new instance of the <see cref="LongSettings"/> class.
        /// </summary>
        public LongSettings()
        {
            // Defaults can be set in this manner.
            _maxValue = long.MaxValue;
            _minValue = 0;
        }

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

        [Display(ResourceType = typeof(Strings), Name = "MaximumValue")]
        public override long MaxValue
        {
            get { return _maxValue; }
            set
            {
                if (value.Equals(_maxValue))
                {
                    return;
                }
                _maxValue = value;

                // Same order as in IntSettings: validate after storing, then notify all properties
                // with a null name.
                ValidateValues();
                RaisePropertyChanged(null);
            }
        }

        [Display(ResourceType = typeof(Strings), Name = "MinimumValue")]
        public override long MinValue
        {
            get { return _minValue; }
            set
            {
                if (value.Equals(_minValue))
                {
                    return;
                }
                _minValue = value;

                ValidateValues();
                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        ///     Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        ///     A new object that is a copy of this instance.
        /// </returns>
        public override object Clone()
        {
            // Copies the explicit value, the explicit mode and the range, maximum before minimum,
            // through the validating setters.
            return new LongSettings {ExplicitValue = ExplicitValue, IsUseExplicitValue = IsUseExplicitValue, MaxValue = MaxValue, MinValue = MinValue};
        }

        public override void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");
            // Requires the element name LongSettings, so an IntSettings element is rejected even
            // before the Id check.
            if (element.Name.LocalName != "LongSettings")
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "LongSettings"), "element");
            var parsedId = Guid.Empty;
            element.ParseChildAttribute("Id",
                    XAttributeParsers.Guid(x => parsedId = x));
            if (parsedId != Id)
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, GetType().Name), "element");
            element.ParseChildAttribute("IsUseExplicitValue",
                XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

            // The explicit value and the bounds are replaced only by text that parses as a long;
            // anything missing, blank or invalid leaves the current value.
            var explicitElement = element.Element("ExplicitValue");
            long parsedExplicit;
            if (explicitElement != null &&
                !string.IsNullOrWhiteSpace(explicitElement.Value) &&
                long.TryParse(explicitElement.Value, out parsedExplicit))
                ExplicitValue = parsedExplicit;

            var maxValueElement = element.Element("MaxValue");
            var parsedMax = MaxValue;
            if (maxValueElement != null && !string.IsNullOrWhiteSpace(maxValueElement.Value) &&
                long.TryParse(maxValueElement.Value, out parsedMax))
                MaxValue = parsedMax;

            var minValueElement = element.Element("MinValue");
            var parsedMin = MinValue;
            if (minValueElement != null && !string.IsNullOrWhiteSpace(minValueElement.Value) &&
                long.TryParse(minValueElement.Value, out parsedMin))
                MinValue = parsedMin;
        }

        /// <summary>
        /// Same narrowing as IntSettings: column limits can raise MinValue or lower MaxValue but
        /// never widen the range.
        /// </summary>
        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null) throw new ArgumentNullException("column");

            if (!column.IsLimitedValues)
                return;

            var minLimit = (long) column.NumericMinLimit;
            var maxLimit = (long) column.NumericMaxLimit;
            if (minLimit > MinValue)
                MinValue = minLimit;
            if (maxLimit < MaxValue)
                MaxValue = maxLimit;
        }

        public override long GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
                return ExplicitValue;

            long maxValue, minValue;
            if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
            {
                maxValue = MaxValue;
                minValue = MinValue;
            }
            else
            {
                // Clamps to the column limits again at generation time, as IntSettings does.
                maxValue = MaxValue <= DataGenerationColumn.NumericMaxLimit
                    ? MaxValue
                    : (long) DataGenerationColumn.NumericMaxLimit
                    ;

                minValue = MinValue >= DataGenerationColumn.NumericMinLimit
                    ? MinValue
                    : (long) DataGenerationColumn.NumericMinLimit
                    ;
            }

            // Lowering the minimum keeps the pair ordered before it reaches NextLong, so a
            // MinValue above the column maximum collapses to that maximum.
            if (minValue > maxValue)
                minValue = maxValue;

            // NextLong is called on the same Random instance that ApplySeed replaces, with the
            // ordered bounds.
            return Random.NextLong(minValue, maxValue);
        }

        public override XElement ToXElement()
        {
            // Written with invariant culture under the element and attribute names that
            // FromXElement expects.
            return new XElement
                (
                "LongSettings",
                Id.ToXAttribute("Id"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                new XElement("ExplicitValue") {Value = ExplicitValue.ToString(CultureInfo.InvariantCulture)},
                new XElement("MaxValue") {Value = MaxValue.ToString(CultureInfo.InvariantCulture)},
                new XElement("MinValue") {Value = MinValue.ToString(CultureInfo.InvariantCulture)}
                );
        }
    }
}
