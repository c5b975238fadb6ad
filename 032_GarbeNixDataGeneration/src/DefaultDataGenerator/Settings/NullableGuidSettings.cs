using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    ///     The output settings that are used for a Guid field. This allows
    ///     users to either use an explicit value, or to use
    ///     random values.
    /// </summary>
    [Export(typeof (IDataGeneratorOutputSettings))]
    public class NullableGuidSettings : NullableBaseSettings<Guid?>
    {
        /// <summary>
        /// Every instance shares this ID, so a saved element written by one instance can be loaded
        /// by any other of this type.
        /// </summary>
        private readonly Guid _id = new Guid(SettingsId);

        /// <summary>
        ///     Always returns true since for a Guid you can always choose to set
        ///     an explicit value.
        /// </summary>
        [Browsable(false)]
        public override bool CanGenerateExplicitValues
        {
            get { return true; }
        }

        /// <summary>
        ///     Always returns true since for a Guid you can always choose to generate a
        ///     random value.
        /// </summary>
        [Browsable(false)]
        public override bool CanGenerateRandomValues
        {
            get { return true; }
        }

        /// <summary>
        ///     Always returns false since for a Guid you can't make sequential values.
        /// </summary>
        [Browsable(false)]
        public override bool CanGenerateSequentialValues
        {
            get { return false; }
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
        ///     Always returns false, since all values that can be put into this field are valid guids.
        /// </summary>
        [Browsable(false)]
        public override bool IsErrorPresent
        {
            get { return false; }
        }

        /// <summary>
        ///     The explicit value as a typed value for binding to visual elements.
        /// </summary>
        [Display(ResourceType = typeof (Strings), Name = "ExplicitValue")]
        public Guid? ExplicitTypedValue
        {
            // This passes straight through to ExplicitValue, so binding to it changes the same
            // stored value.
            get { return ExplicitValue; }
            set { ExplicitValue = value; }
        }

        /// <summary>
        ///     Returns a copy of this object. Note this is not a deep copy in that the references
        ///     to related items can be done.
        /// </summary>
        /// <returns>A copy of this object.</returns>
        public override object Clone()
        {
            // There is no range to copy, only the explicit value and the two flags.
            return new NullableGuidSettings
            {
                ExplicitValue = ExplicitValue,
                IsIncludeNullValues = IsIncludeNullValues,
                IsUseExplicitValue = IsUseExplicitValue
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
            if (element.Name.LocalName == null || element.Name.LocalName != "NullableGuidSettings")
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        "NullableGuidSettings"), "element");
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

            Guid guidExplicitValue;
            // Guid.TryParse accepts the braced "B" format that ToXElement writes. A missing, blank
            // or invalid value leaves ExplicitValue unchanged.
            if (explicitValue != null && !string.IsNullOrWhiteSpace(explicitValue.Value) &&
                Guid.TryParse(explicitValue.Value, out guidExplicitValue))
            {
                ExplicitValue = guidExplicitValue;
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

            // The chained assignment sets IsNullable and IsIncludeNullValues to the same column
            // value. No value limits apply to a Guid.
            IsIncludeNullValues = IsNullable = column.IsNullable;
        }

        /// <summary>
        ///     The method that is responsible for making the output generation for the underlying column.
        /// </summary>
        public override Guid? GenerateTypeOutput()
        {
            if (IsUseExplicitValue)
            {
                return ExplicitValue;
            }

            // Every random value is a fresh Guid, so values do not repeat between rows.
            return Guid.NewGuid();
        }

        /// <summary>
        ///     Performs the action of producing an XElement from these settings.
        /// </summary>
        public override XElement ToXElement()
        {
            XName name = "NullableGuidSettings";
            var xExplicitValue = new XElement("ExplicitValue");
            var explicitValue = ExplicitValue;
            // The "B" format writes the GUID wrapped in braces.
            xExplicitValue.Value = explicitValue != null
                ? explicitValue.Value.ToString("B", CultureInfo.InvariantCulture)
                : string.Empty;
            // A null explicit value is written as an empty element, and FromXElement skips empty
            // elements when it loads.
            return new XElement(name,
                Id.ToXAttribute("Id"),
                IsIncludeNullValues.ToXAttribute("IsIncludeNullValues"),
                IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"),
                xExplicitValue);
        }

        /// <summary>
        ///     The value for the ID that is used to save and load the values that were
        ///     stored on a specific connection.
        /// </summary>
        public const string SettingsId = "A33EA3ED-5466-4B88-AB52-885BAC0EB8BC";
    }
}
