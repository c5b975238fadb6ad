using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Helpers;
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    /// The <see cref="DecimalSettings"/> class.
    /// </summary>
    [Export(typeof(IDataGeneratorOutputSettings))]
    public class DecimalSettings : RangeBaseSettings<Decimal>
    {
        /// <summary>
        /// The fixed ID that FromXElement requires in the saved "Id" attribute, so changing it
        /// makes previously saved settings fail to load.
        /// </summary>
        public const string SettingsId = "9FCD71FE-89A4-4C53-92BD-BC0FE839F9E5";

        private readonly Guid _id = new Guid(SettingsId);
        private Decimal _maxValue;

        private Decimal _minValue;

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalSettings"/> class.
        /// </summary>
        public DecimalSettings()
        {
            // Defaults span zero to the largest decimal, so random output is non-negative until a
            // range or column limit is applied.
            _maxValue = Decimal.MaxValue;
            _minValue = Decimal.Zero;
        }

        /// <summary>
        /// Gets a value indicating whether this generator can generate explicit values.
        /// </summary>
        [Browsable(false)]
        public override Boolean CanGenerateExplicitValues
        {
            get { return true; }
        }

        /// <summary>
        /// Gets a value indicating whether this generator can generate random values.
        /// </summary>
        [Browsable(false)]
        public override Boolean CanGenerateRandomValues
        {
            get { return true; }
        }

        /// <summary>
        /// Gets a value indicating whether this generator can generate sequential values.
        /// </summary>
        [Browsable(false)]
        public override Boolean CanGenerateSequentialValues
        {
            get { return true; }
        }

        /// <summary>
        /// Gets the ID of these settings.
        /// </summary>
        [Browsable(false)]
        public override Guid Id
        {
            get { return _id; }
        }

        /// <summary>
        /// Gets or sets the maximum allowed value to be generated.
        /// </summary>
        [Display(ResourceType = typeof(GarbeNix.DataGeneration.Properties.Strings), Name = "MaximumValue")]
        public override Decimal MaxValue
        {
            get { return _maxValue; }
            set
            {
                if (value.Equals(_maxValue))
                    return;
                _maxValue = value;
                ValidateValues();
                // A null property name tells listeners that every property may have changed, since
                // one bound can alter the validation state of the other.
                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        /// Gets or sets the minimum allowed value to be generated.
        /// </summary>
        [Display(ResourceType = typeof(GarbeNix.DataGeneration.Properties.Strings), Name = "MinimumValue")]
        public override Decimal MinValue
        {
            get { return _minValue; }
            set
            {
                if (Object.Equals(value, _minValue))
                    return;
                _minValue = value;
                ValidateValues();
                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        public override Object Clone()
        {
            // The bounds are assigned through their setters, so each assignment runs validation on
            // the copy; the data generation column is not copied.
            return new DecimalSettings
            {
                                         ExplicitValue = ExplicitValue,
                                         IsUseExplicitValue = IsUseExplicitValue,
                                         MaxValue = MaxValue,
                                         MinValue = MinValue
                                     };
        }

        /// <summary>
        /// Deserializes the class from the <see cref="XElement" /> argument.
        /// </summary>
        /// <param name="element">The give <see cref="XElement" />.</param>
        /// <exception cref="System.ArgumentException">The ID of the output settings didn't match this generator's ID: {0}</exception>
        public override void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");
            if (element.Name.LocalName != "DecimalSettings")
                throw new ArgumentException(String.Format(CultureInfo.CurrentCulture,
                                                           Properties.Strings
                                                                     .The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                                                           "DecimalSettings"), "element");

            // Stays empty when the attribute is absent or cannot be parsed, so the ID check below
            // rejects such an element.
            Guid parsedId = Guid.Empty;
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));
            if (parsedId != Id)
                throw new ArgumentException(String.Format(CultureInfo.CurrentCulture,
                                                           Properties.Strings
                                                                     .The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                                                           GetType().Name), "element");

            // Fields that are missing, blank or unparsable keep their current values instead of
            // failing the load.
            element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

            XElement _ExplicitValue = element.Element("ExplicitValue");
            Decimal ex;
            if (_ExplicitValue != null && !String.IsNullOrWhiteSpace(_ExplicitValue.Value) &&
                Decimal.TryParse(_ExplicitValue.Value, NumberStyles.Number, CultureInfo.InvariantCulture, out ex))
                ExplicitValue = ex;
            // Max is applied before min, and each setter validates against the other bound as it
            // stands at that moment.
            XElement maxE = element.Element("MaxValue");
            Decimal maxV = MaxValue;
            if (maxE != null && !String.IsNullOrWhiteSpace(maxE.Value) && Decimal.TryParse(maxE.Value, NumberStyles.Number, CultureInfo.InvariantCulture, out maxV))
                MaxValue = maxV;
            XElement minE = element.Element("MinValue");
            Decimal minV = MinValue;
            if (minE != null && !String.IsNullOrWhiteSpace(minE.Value) && Decimal.TryParse(minE.Value, NumberStyles.Number, CultureInfo.InvariantCulture, out minV))
                MinValue = minV;
        }

        /// <summary>
        /// Applies the constraints of the generation column to these instance.
        /// </summary>
        /// <param name="column">The column.</param>
        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null)
                throw new ArgumentNullException("column");

            if (!column.IsLimitedValues)
                return;

            // The column limits are converted to decimal here, and they only ever narrow the
            // range: a looser column bound leaves the current bound in place.
            Decimal colMin = Convert.ToDecimal(column.NumericMinLimit);
            Decimal colMax = Convert.ToDecimal(column.NumericMaxLimit);
            if (colMin > MinValue)
                MinValue = colMin;

            if (colMax < MaxValue)
                MaxValue = colMax;
        }

        /// <summary>
        /// Generates the type output.
        /// </summary>
        /// <returns>
        /// The generated type output.
        /// </returns>
        public override Decimal GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
                return ExplicitValue;

            Decimal tempMax;
            Decimal tempMin;
            // With a positive precision, the range is capped to what the column's digits can hold.
            // For example, precision 5 and scale 2 leave 3 integer digits, so integerLimit is 1000 and the
            // range becomes -999.99 to 999.99.
            if (DataGenerationColumn != null && DataGenerationColumn.NumericPrecision > 0)
            {
                Double integerLimit;
                if (DataGenerationColumn.NumericScale < 1)
                    integerLimit = Math.Pow(10, DataGenerationColumn.NumericPrecision);
                else
                    integerLimit = Math.Pow(10, DataGenerationColumn.NumericPrecision - DataGenerationColumn.NumericScale);
                // One unit of the last decimal place, for example 0.01 for scale 2.
                Decimal step = DataGenerationColumn.NumericScale > 0 ? new Decimal(1, 0, 0, false, (Byte)Math.Min(DataGenerationColumn.NumericScale, 28)) : Decimal.One;
                // All digits are fractional, as in precision 2 and scale 2, so the range falls
                // back to zero through one step below one.
                if (Math.Abs(integerLimit - 1) < Double.Epsilon)
                {
                    tempMax = Decimal.One - step;
                    tempMin = Decimal.Zero;
                }
                else
                {
                    // Computed in decimal; beyond what decimal can hold its limit is used, and the
                    // fraction is dropped when it would not fit exactly.
                    Int32 digits = DataGenerationColumn.NumericScale < 1 ? DataGenerationColumn.NumericPrecision : DataGenerationColumn.NumericPrecision - DataGenerationColumn.NumericScale;
                    tempMax = integerLimit >= (Double)Decimal.MaxValue ? Decimal.MaxValue : new Decimal(integerLimit) - (digits + DataGenerationColumn.NumericScale > 28 ? Decimal.One : step);
                    tempMin = -tempMax;
                }

                // Keeps the narrower of the digit range and the configured bounds.
                tempMax = MaxValue > tempMax ? tempMax : MaxValue;
                tempMin = MinValue < tempMin ? tempMin : MinValue;
            }
            else
            {
                tempMax = MaxValue;
                tempMin = MinValue;
            }

            Decimal newMax;
            Decimal newMin;
            if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
            {
                newMax = tempMax;
                newMin = tempMin;
            }
            else
            {
                // Column limits are compared as doubles and applied after the digit cap, so they
                // can only narrow the range further.
                newMax = (Double)tempMax > DataGenerationColumn.NumericMaxLimit ? Convert.ToDecimal(DataGenerationColumn.NumericMaxLimit) : tempMax;
                newMin = (Double)tempMin < DataGenerationColumn.NumericMinLimit ? Convert.ToDecimal(DataGenerationColumn.NumericMinLimit) : tempMin;
            }

            // Without a column scale, a random scale from 0 to 18 is picked; otherwise the scale
            // is at most the column's scale.
            Byte newScale = DataGenerationColumn == null || DataGenerationColumn.NumericScale < 1
                                ? Random.NextByte(0, 18)
                                : Random.NextByte(0, (Byte)DataGenerationColumn.NumericScale);

            return Random.NextDecimal(newMin, newMax, newScale);
        }

        /// <summary>
        /// Serializes the class to the returned <see cref="XElement" />.
        /// </summary>
        public override XElement ToXElement()
        {
            // Numbers are written in the invariant culture so that FromXElement, which parses them
            // invariantly, reads them back unchanged.
            return new XElement("DecimalSettings",
                new Object[]
                {
                    Id.ToXAttribute("Id"),
                    IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                    new XElement("ExplicitValue") {Value = ExplicitValue.ToString(CultureInfo.InvariantCulture)},
                    new XElement("MaxValue") {Value = MaxValue.ToString(CultureInfo.InvariantCulture)},
                    new XElement("MinValue") {Value = MinValue.ToString(CultureInfo.InvariantCulture)},
                });
        }

        /// <summary>
        /// Validats the max value.
        /// </summary>
        protected override void ValidateMaxValue()
        {
            RemoveError("MaxValue");
            // The bound is invalid if it falls below MinValue or goes past a limited column's
            // maximum.
            if (MaxValue < MinValue || (DataGenerationColumn != null && DataGenerationColumn.IsLimitedValues &&
                Decimal.Compare(MaxValue, Convert.ToDecimal(DataGenerationColumn.NumericMaxLimit)) > 0))
            {
                AddError("MaxValue", Properties.Strings.MaxValueArgumentMessage);
            }
        }

        /// <summary>
        /// Validats the min value.
        /// </summary>
        protected override void ValidateMinValue()
        {
            RemoveError("MinValue");
            // The bound is invalid if it exceeds MaxValue or falls below a limited column's
            // minimum.
            if (MinValue > MaxValue || (DataGenerationColumn != null && DataGenerationColumn.IsLimitedValues &&
                Decimal.Compare(MinValue, Convert.ToDecimal(DataGenerationColumn.NumericMinLimit)) < 0))
            {
                AddError("MinValue", Properties.Strings.MinValueArgumentMessage);
            }
        }
    }
}
