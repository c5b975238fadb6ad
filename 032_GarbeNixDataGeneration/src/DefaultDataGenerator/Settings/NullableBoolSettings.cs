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
    ///     Holds the user settings for generating nullable bool values.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class NullableBoolSettings : NullableBaseSettings<bool?>
    {
        /// <summary>
        /// Built from the public constant, so every instance reports the same ID and saved XML from
        /// one instance loads into any other.
        /// </summary>
        private readonly Guid _id = new Guid(SettingsId);

        /// <summary>
        ///     Specifies the settings ID of this class.
        /// </summary>
        public const string SettingsId = "293A40CE-C70E-4333-B7F4-BF811BF46AE1";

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
            // This type only ever has two non-null values, so it offers no sequential mode.
            get { return false; }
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
        ///     Indicates if this instance currently has any errors.
        /// </summary>
        [Browsable(false)]
        public override bool IsErrorPresent
        {
            // A yes/no value has no range to get wrong, so this type never reports an error.
            get { return false; }
        }

        /// <summary>
        ///     Stores an explicit value to use instead of a randomly-generated value.
        /// </summary>
        [Display(ResourceType = typeof (Strings), Name = "ExplicitValue")]
        public bool? ExplicitTypedValue
        {
            get { return ExplicitValue; }
            set { ExplicitValue = value; }
        }

        /// <summary>
        ///     Copies this <see cref="NullableBoolSettings" /> instance.
        /// </summary>
        /// <returns>
        ///     A new instance of <see cref="NullableBoolSettings" /> with all of the values set from this instance.
        /// </returns>
        public override object Clone()
        {
            // IsNullable is copied here but never written by ToXElement, so a copy keeps it and a
            // reload from XML does not.
            return new NullableBoolSettings
            {
                ExplicitValue = ExplicitValue,
                IsIncludeNullValues = IsIncludeNullValues,
                IsNullable = IsNullable,
                IsUseExplicitValue = IsUseExplicitValue,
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

            // The element name is checked before the ID, so XML saved by a sibling settings type
            // is rejected even if its ID attribute happened to parse.
            if (element.Name.LocalName != "NullableBoolSettings")
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                        Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "NullableBoolSettings"),
                    "element");
            }

            // Check ID
            var parsedId = Guid.Empty;
            // If the attribute is absent or unparsable, parsedId stays Guid.Empty and the ID check
            // below throws.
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
            // A missing or unreadable flag leaves the current value unchanged rather than
            // resetting it.
            element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));
            
            // ToXElement writes an empty element when ExplicitValue is null; that text fails the
            // check below and leaves ExplicitValue as it was, so null is not restored on load.
            var explicitValue = element.Element("ExplicitValue");
            bool parseTemp;
            if ((explicitValue != null) && !string.IsNullOrWhiteSpace(explicitValue.Value) && bool.TryParse(explicitValue.Value, out parseTemp))
            {
                ExplicitValue = parseTemp;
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

            // Both flags follow the column, so a non-nullable column also turns off null output.
            IsIncludeNullValues = IsNullable = column.IsNullable;
        }

        /// <summary>
        ///     Generates data based on the settings provided to this instance.
        /// </summary>
        /// <returns>
        ///     A new instance of <see cref="bool" /> containing the output value
        ///     generated from these settings.
        /// </returns>
        public override bool? GenerateTypeOutput()
        {
            // With an explicit value chosen, a null ExplicitValue is returned as null; otherwise
            // the result is never null here.
            return IsUseExplicitValue
                ? ExplicitValue
                : Random.NextBoolean();
        }

        /// <summary>
        ///     Produces an XML element that holds the state of this instance.
        /// </summary>
        /// <returns>
        ///     An instance of <see cref="XElement" /> representing the state of this instance.
        /// </returns>
        public override XElement ToXElement()
        {
            return new XElement("NullableBoolSettings",
                Id.ToXAttribute("Id"),
                IsIncludeNullValues.ToXAttribute("IsIncludeNullValues"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                new XElement("ExplicitValue", ExplicitValue.HasValue ? ExplicitValue.Value.ToString(CultureInfo.InvariantCulture) : string.Empty)
                );
        }
    }
}
