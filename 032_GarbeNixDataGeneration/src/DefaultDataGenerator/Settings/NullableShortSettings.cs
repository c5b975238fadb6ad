/*
 * Holds the options for producing nullable short values and produces one per call: either the
 * fixed ExplicitValue or a random short between MinValue and MaxValue, clipped to the attached
 * column's numeric limits when that column is limited. ApplyConstraintsFrom tightens the stored
 * bounds from a column once, and GenerateTypeOutput clamps again on every call before handing the
 * pair to the NextShort helper. FromXElement and ToXElement round-trip the settings through an XML
 * element that must carry this class's name and Id. Setting either bound validates it through the
 * base class and then notifies listeners.
 */
namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    #region Using Directives

    using System;
    using System.ComponentModel;
    using System.ComponentModel.Composition;
    using System.ComponentModel.DataAnnotations;
    using System.Globalization;
    using System.Xml.Linq;
    using Common.Helper;
    using Contracts;
    using DataGeneration.Helpers;
    using DataGeneration.Properties;

    #endregion

    [Export(typeof (IDataGeneratorOutputSettings))]
    public class NullableShortSettings : NullableRangeBaseSettings<short?>
    {
        public const string SettingsId = "B30522EC-C5A8-49E2-B0EF-3186422B0236";
        /// <summary>
        /// FromXElement requires the loaded Id attribute to equal this value, which ties saved XML
        /// to this settings type.
        /// </summary>
        private readonly Guid _id = new Guid(SettingsId);
        private short? _maxValue;
        private short? _minValue;

        /// <summary>
        /// Assigns the fields without the setters, so a new instance starts at 0..32767 without
        /// validation or notification; the base constructor turns IsIncludeNullValues on.
        /// </summary>
        public NullableShortSettings()
        {
            _maxValue = short.MaxValue;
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

        [Display(ResourceType = typeof (Strings), Name = "MaximumValue")]
        public override short? MaxValue
        {
            get { return _maxValue; }
            set
            {
                // Nullable Equals returns true for null against null and for equal shorts, so
                // repeated assignments skip validation and notification.
                if (value.Equals(_maxValue))
                    return;

                _maxValue = value;

                // Validation precedes the notification so listeners read errors for the value just
                // set; the null name is not tied to MaxValue alone.
                ValidateValues();

                RaisePropertyChanged(null);
            }
        }

        [Display(ResourceType = typeof (Strings), Name = "MinimumValue")]
        public override short? MinValue
        {
            get { return _minValue; }
            set
            {
                // Boxed comparison: null against null or two equal shorts counts as unchanged.
                if (Equals(value, _minValue))
                    return;

                _minValue = value;

                ValidateValues();

                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        /// Goes through the setters, so each copied bound is validated in the new instance; only
        /// these five values carry over, and DataGenerationColumn is left as a new instance has it.
        /// </summary>
        public override object Clone()
        {
            return new NullableShortSettings
                {
                           ExplicitValue = ExplicitValue,
                           IsIncludeNullValues = IsIncludeNullValues,
                           IsUseExplicitValue = IsUseExplicitValue,
                           MaxValue = MaxValue,
                           MinValue = MinValue,
                };
        }

        public override void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            // The name and the Id are both checked before any assignment, so a mismatch throws
            // without altering this instance.
            if (element.Name.LocalName == null || element.Name.LocalName != "NullableShortSettings")
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                                  Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                                  "NullableShortSettings"), "element");

            var parsedId = Guid.Empty;
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));

            if (parsedId != Id)
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                                  Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                                  GetType().Name), "element");

            element.ParseChildAttribute("IsIncludeNullValues", XAttributeParsers.Boolean(x => IsIncludeNullValues = x));
            element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

            // Each value needs an existing, non-blank element that parses as short;
            // <MaxValue>40000</MaxValue> fails because 40000 exceeds 32767, so MaxValue keeps its
            // current value.
            var explicitValue = element.Element("ExplicitValue");
            short value;

            if (explicitValue != null && !string.IsNullOrWhiteSpace(explicitValue.Value) &&
                short.TryParse(explicitValue.Value, out value))
                ExplicitValue = value;

            var maxValue = element.Element("MaxValue");
            var maxTarget = MaxValue ?? short.MaxValue;

            if ((maxValue != null && !string.IsNullOrWhiteSpace(maxValue.Value)) &&
                short.TryParse(maxValue.Value, out maxTarget))
                MaxValue = maxTarget;

            // An empty MinValue element makes the bound null, which generation reads as
            // short.MinValue; a missing element leaves the bound untouched.
            var minValue = element.Element("MinValue");
            var minTarget = MinValue ?? short.MinValue;

            if ((minValue != null && !string.IsNullOrWhiteSpace(minValue.Value)) &&
                short.TryParse(minValue.Value, out minTarget))
                MinValue = minTarget;
            else if (minValue != null && string.IsNullOrWhiteSpace(minValue.Value))
                MinValue = null;
        }

        /// <summary>
        /// Copies nullability, then only narrows: with column limits 1..255 and the defaults
        /// 0..32767, 1 &gt; 0 raises MinValue to 1 and 255 &lt; 32767 lowers MaxValue to 255.
        /// </summary>
        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null)
                throw new ArgumentNullException("column");

            IsIncludeNullValues = column.IsNullable;

            if (column.IsLimitedValues == false)
                return;

            var min = (short) column.NumericMinLimit;
            var max = (short) column.NumericMaxLimit;

            // A null bound makes the lifted comparison false, so it stays null rather than taking
            // the column limit.
            if (min > MinValue)
                MinValue = min;

            if (max < MaxValue)
                MaxValue = max;
        }

        /// <summary>
        /// In explicit mode ExplicitValue comes back unchanged, possibly null; otherwise null
        /// bounds become the short extremes before the column clipping.
        /// </summary>
        public override short? GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
                return ExplicitValue;

            short mainMaxValue = MaxValue ?? short.MaxValue;
            short mainMinValue = MinValue ?? short.MinValue;
            short calcMaxValue;
            short calcMinValue;

            if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
            {
                calcMaxValue = mainMaxValue;
                calcMinValue = mainMinValue;
            }
            else
            {
                // Example: MaxValue 500, MinValue null and a column limited to 0..100 give
                // calcMaxValue 100, since 500 > 100, and calcMinValue 0, since short.MinValue < 0.
                calcMaxValue = mainMaxValue > DataGenerationColumn.NumericMaxLimit
                        ? (short) DataGenerationColumn.NumericMaxLimit
                        : mainMaxValue;
                calcMinValue = mainMinValue < DataGenerationColumn.NumericMinLimit
                        ? (short) DataGenerationColumn.NumericMinLimit
                        : mainMinValue;
            }

            // An inverted pair such as MinValue 90 with MaxValue 40 becomes 40..40, so NextShort
            // never receives a minimum above the maximum.
            if (calcMinValue > calcMaxValue)
                calcMinValue = calcMaxValue;

            return Random.NextShort(calcMinValue, calcMaxValue);
        }

        /// <summary>
        /// Writes null values as empty elements; FromXElement reads an empty MinValue back as null
        /// and skips the other empty elements;
        /// numbers use the invariant culture so any locale can load them.
        /// </summary>
        public override XElement ToXElement()
        {
            return new XElement("NullableShortSettings"
                                , Id.ToXAttribute("Id")
                                , IsIncludeNullValues.ToXAttribute("IsIncludeNullValues")
                                , IsUseExplicitValue.ToXAttribute("IsUseExplicitValue")
                                , new XElement("ExplicitValue",
                                               ExplicitValue == null
                                                       ? string.Empty
                                                       : ExplicitValue.Value.ToString(CultureInfo.InvariantCulture))
                                , new XElement("MaxValue",
                                               MaxValue == null ? string.Empty : MaxValue.Value.ToString(CultureInfo.InvariantCulture))
                                , new XElement("MinValue",
                                               MinValue == null ? string.Empty : MinValue.Value.ToString(CultureInfo.InvariantCulture)));
        }
    }
}
