using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using System.Xml.Linq;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    /// The <see cref="GuidSettings"/> class.
    /// </summary>
    [Export(typeof(IDataGeneratorOutputSettings))]
    public class GuidSettings : IDataGeneratorOutputSettings<Guid>
    {
        /// <summary>
        /// A string representing the ID of these settings.
        /// </summary>
        public const string SettingsId = "03E72F81-A43A-4DAC-A8ED-ED8531997F0A";

        /// <summary>
        /// The fixed ID that FromXElement requires in the saved "Id" attribute, so changing it
        /// makes previously saved settings fail to load.
        /// </summary>
        private readonly Guid _id = new Guid(SettingsId);

        /// <summary>
        /// The builder is reused by every generated value, so a single instance must not generate
        /// values from more than one thread at once.
        /// </summary>
        private readonly StringBuilder _builder = new StringBuilder();
        /// <summary>
        /// Starts unseeded; ApplySeed replaces it so that the sequence of generated values can be
        /// repeated.
        /// </summary>
        private Random _random = new Random();
        private IDataGenerationColumn _dataGenerationColumn;

        private Guid _explicitValue;

        private Boolean _isUseExplicitValue;

        /// <summary>
        /// Gets a value indicating whether this generator can generate explicit values.
        /// </summary>
        [Browsable(false)]
        public Boolean CanGenerateExplicitValues
        {
            get { return true; }
        }

        /// <summary>
        /// Gets a value indicating whether this generator can generate random values.
        /// </summary>
        [Browsable(false)]
        public Boolean CanGenerateRandomValues
        {
            get { return true; }
        }

        /// <summary>
        /// Gets a value indicating whether this generator can generate sequential values.
        /// </summary>
        [Browsable(false)]
        public Boolean CanGenerateSequentialValues
        {
            // GUIDs have no ordering here, so sequential generation is not offered.
            get { return false; }
        }

        /// <summary>
        /// Gets the data generation column.
        /// </summary>
        [Browsable(false)]
        public IDataGenerationColumn DataGenerationColumn
        {
            get { return _dataGenerationColumn; }
            set
            {
                if (Object.Equals(value, _dataGenerationColumn))
                    return;
                _dataGenerationColumn = value;
                RaisePropertyChanged("DataGenerationColumn");
            }
        }

        /// <summary>
        /// Gets the type of the data.
        /// </summary>
        [Browsable(false)]
        public Type DataType
        {
            get { return typeof(Guid); }
        }

        /// <summary>
        /// Gets an error message indicating what is wrong with this object.
        /// </summary>
        public String Error
        {
            // There are no ranges to validate, so this instance never reports an error.
            get { return null; }
        }

        /// <summary>
        /// Gets or sets the value to be generated if <see cref="IsUseExplicitValue"/> is true.
        /// </summary>
        [Display(ResourceType = typeof(Strings), Name = "ExplicitValue")]
        public Guid ExplicitValue
        {
            get { return _explicitValue; }
            set
            {
                if (value.Equals(_explicitValue))
                    return;
                _explicitValue = value;
                RaisePropertyChanged("ExplicitValue");
            }
        }

        /// <summary>
        /// Gets the ID of these settings.
        /// </summary>
        [Browsable(false)]
        public Guid Id
        {
            get { return _id; }
        }

        /// <summary>
        /// Gets a value indicating whether an error state for this instance exists.
        /// </summary>
        [Browsable(false)]
        public Boolean IsErrorPresent
        {
            get { return false; }
        }

        /// <summary>
        /// Gets a value indicating whether the output is nullable.
        /// </summary>
        [Browsable(false)]
        public Boolean IsNullable
        {
            get { return false; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the value should be 
        /// an explicity set value or using the generated value.
        /// </summary>
        [Display(ResourceType = typeof(Strings), Name = "IsUseExplicitValue")]
        public Boolean IsUseExplicitValue
        {
            get { return _isUseExplicitValue; }
            set
            {
                if (value.Equals(_isUseExplicitValue))
                    return;
                _isUseExplicitValue = value;
                RaisePropertyChanged("IsUseExplicitValue");
            }
        }

        /// <summary>
        /// Gets the error message for the property with the propertyName.
        /// </summary>
        public String this[String columnName]
        {
            get { return null; }
        }

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new object that is a copy of this instance.
        /// </returns>
        public Object Clone()
        {
            // Only the explicit-value settings are copied. The copy gets its own unseeded random
            // generator and no data generation column.
            return new GuidSettings
            {
                ExplicitValue = ExplicitValue,
                IsUseExplicitValue = IsUseExplicitValue
            };
        }

        /// <summary>
        /// Deserializes the class from the <see cref="XElement"/> argument.
        /// </summary>
        /// <param name="element">The give <see cref="XElement"/>.</param>
        /// <exception cref="System.ArgumentNullException">The element cannot be null.</exception>
        /// <exception cref="System.ArgumentException">%element% is not an %XXX% element.</exception>
        /// <exception cref="System.ArgumentException">
        /// The ID of the output settings didn't match this generator's ID: {0}
        /// </exception>
        public void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");
            if (element.Name.LocalName != "GuidSettings")
                throw new ArgumentException(String.Format(CultureInfo.CurrentCulture,
                    Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                    "GuidSettings"), "element");

            // Stays empty when the attribute is absent or cannot be parsed, so the ID check below
            // rejects such an element.
            Guid parsedId = Guid.Empty;
            element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));
            if (parsedId != Id)
                throw new ArgumentException(String.Format(CultureInfo.CurrentCulture,
                    Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                    GetType().Name), "element");

            element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));


            // A missing, blank or unparsable value keeps the current explicit value. Guid.TryParse
            // accepts the braced "B" format that ToXElement writes.
            XElement _ExplicitValue = element.Element("ExplicitValue");
            Guid ex;
            if (_ExplicitValue != null && !String.IsNullOrWhiteSpace(_ExplicitValue.Value) &&
                Guid.TryParse(_ExplicitValue.Value, out ex))
                ExplicitValue = ex;
        }

        /// <summary>
        /// Generates the output.
        /// </summary>
        /// <returns>
        /// The generated output.
        /// </returns>
        public Object GenerateOutput()
        {
            return GenerateTypeOutput();
        }

        /// <summary>
        /// Applies the seed of the random generator.
        /// </summary>
        /// <param name="seed">The seed value.</param>
        public void ApplySeed(Int32 seed)
        {
            // A new instance with the same seed produces the same sequence of GUIDs.
            _random = new Random(seed);
        }

        /// <summary>
        /// Applies the constraints of the generation column to these instance.
        /// </summary>
        /// <param name="column">The column.</param>
        public void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            
        }

        /// <summary>
        /// Generates the type output.
        /// </summary>
        /// <returns>
        /// The generated type output.
        /// </returns>
        public Guid GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
                return ExplicitValue;
            // Cleared first, because the builder still holds the previous GUID's characters.
            _builder.Clear();
            // Thirty-two random lowercase hex digits form the "N" format that the Guid constructor
            // parses, so no version or variant bits are set.
            for (Int32 i = 0; i < 32; ++ i)
            {
                // Next never returns a negative number, so the remainder is always in the range 0
                // to 15.
                Int32 val = (_random.Next() % 16);
                // Values 0 to 9 map to the characters '0' to '9', and 10 to 15 map to 'a' to 'f'.
                // For example, 11 becomes 0x61 + 1, which is 'b'.
                Char next = (Char)(val < 10 ? 0x30 + val : 0x61 + (val - 10));
                _builder.Append(next);
            }
            return new Guid(_builder.ToString());
        }

        /// <summary>
        /// Serializes the class to the returned <see cref="XElement"/>.
        /// </summary>
        public XElement ToXElement()
        {
            // The explicit value is written in braced form, which FromXElement reads back with
            // Guid.TryParse.
            return new XElement("GuidSettings",
                new Object[]
                {
                    Id.ToXAttribute("Id"),
                    IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                    new XElement("ExplicitValue") {Value = ExplicitValue.ToString("B", CultureInfo.InvariantCulture)},
                });
        }

        /// <summary>
        /// Raises the <see cref="PropertyChanged"/> event.
        /// </summary>
        /// <param name="propertyName">The name of the changed property.</param>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is event raiser.")]
        [NotifyPropertyChangedInvocator]
        protected virtual void RaisePropertyChanged(String propertyName)
        {
            PropertyChanged.Raise(this, propertyName);
        }
    }
}
