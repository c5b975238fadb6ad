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
    /// The <see cref="DoubleSettings"/> class.
    /// </summary>
    [Export(typeof(IDataGeneratorOutputSettings))]
    public class DoubleSettings : RangeBaseSettings<Double>
    {
        /// <summary>
        /// The fixed ID that FromXElement requires in the saved "Id" attribute, so changing it
        /// makes previously saved settings fail to load.
        /// </summary>
        public const string SettingsId = "13D1A76C-0164-48EE-9BFA-736CB6611CE5";

        private readonly Guid _id = new Guid(SettingsId);
        private Double _maxValue;

        private Double _minValue;

        /// <summary>
        /// Initializes a new instance of the <see cref="DoubleSettings"/> class.
        /// </summary>
        public DoubleSettings()
        {
            // Defaults span zero to the largest double, so random output is non-negative until a
            // range or column limit is applied.
            _maxValue = Double.MaxValue;
            _minValue = 0d;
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
        public override Double MaxValue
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
        public override Double MinValue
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
            return new DoubleSettings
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
            if (element.Name.LocalName != "DoubleSettings")
                throw new ArgumentException(String.Format(CultureInfo.CurrentCulture,
                                                           Properties.Strings
                                                                     .The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                                                           "DoubleSettings"), "element");

            // Stays empty when the attribute is absent or cannot be parsed, so the ID check below
            // rejects such an element.
            Guid parsedId = Guid.Empty;
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));
            if (parsedId != Id)
                throw new ArgumentException(String.Format(CultureInfo.CurrentCulture,
                                                           Properties.Strings
                                                                     .The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                                                           GetType().Name), "element");

            // Fields that are missing, blank or unparsable keep their current values. Values are
            // parsed with the invariant culture, allowing exponents and thousands separators.
            element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

            XElement _ExplicitValue = element.Element("ExplicitValue");
            Double ex;
            if (_ExplicitValue != null && !String.IsNullOrWhiteSpace(_ExplicitValue.Value) &&
                Double.TryParse(_ExplicitValue.Value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out ex))
                ExplicitValue = ex;
            // Max is applied before min, and each setter validates against the other bound as it
            // stands at that moment.
            XElement maxE = element.Element("MaxValue");
            Double maxV = MaxValue;
            if (maxE != null && !String.IsNullOrWhiteSpace(maxE.Value) && Double.TryParse(maxE.Value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out maxV))
                MaxValue = maxV;
            XElement minE = element.Element("MinValue");
            Double minV = MinValue;
            if (minE != null && !String.IsNullOrWhiteSpace(minE.Value) && Double.TryParse(minE.Value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out minV))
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

            // Column limits only ever narrow the range; a looser column bound leaves the current
            // bound in place.
            if (column.NumericMinLimit > MinValue)
                MinValue = column.NumericMinLimit;
            if (column.NumericMaxLimit < MaxValue)
                MaxValue = column.NumericMaxLimit;
        }

        /// <summary>
        /// Generates the type output.
        /// </summary>
        /// <returns>
        /// The generated type output.
        /// </returns>
        public override Double GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
                return ExplicitValue;

            Double newMax;
            Double newMin;
            // Column limits apply only when the column marks its values as limited; otherwise the
            // configured bounds are used as they are.
            if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
            {
                newMax = MaxValue;
                newMin = MinValue;
            }
            else
            {
                newMax = MaxValue > DataGenerationColumn.NumericMaxLimit ? DataGenerationColumn.NumericMaxLimit : MaxValue;
                newMin = MinValue < DataGenerationColumn.NumericMinLimit ? DataGenerationColumn.NumericMinLimit : MinValue;
            }

            return Random.NextDouble(newMin, newMax);
        }

        /// <summary>
        /// Serializes the class to the returned <see cref="XElement" />.
        /// </summary>
        public override XElement ToXElement()
        {
            // Numbers are written in the invariant culture so that FromXElement, which parses them
            // invariantly, reads them back unchanged.
            return new XElement("DoubleSettings",
                new Object[]
                {
                    Id.ToXAttribute("Id"),
                    IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                    new XElement("ExplicitValue") {Value = ExplicitValue.ToString(CultureInfo.InvariantCulture)},
                    new XElement("MaxValue") {Value = MaxValue.ToString(CultureInfo.InvariantCulture)},
                    new XElement("MinValue") {Value = MinValue.ToString(CultureInfo.InvariantCulture)},
                });
        }
    }
}
