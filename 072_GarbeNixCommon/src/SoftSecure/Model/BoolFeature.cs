using System;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// Represents a boolean <see cref="Feature" />.
    /// </summary>
    public class BoolFeature : Feature
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BoolFeature"/> class.
        /// </summary>
        public BoolFeature()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BoolFeature"/> class.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// Thrown when one or more arguments have unsupported or illegal values.
        /// </exception>
        /// <param name='name'>The name.  This may not be null or empty.</param>
        /// <param name='value'>The value.</param>
        public BoolFeature(string name, bool value)
            : base(name)
        {
            Value = value;
        }

        /// <summary>
        /// Gets the value of this feature.
        /// </summary>
        public bool Value { get; private set; }

        /// <inheritdoc />
        protected override string HashableValue
        {
            // The invariant culture keeps the hashed text the same on every machine, so
            // GetHashCode does not vary with locale.
            get { return Value.ToString(CultureInfo.InvariantCulture); }
        }

        /// <inheritdoc />
        public override string DisplayValue
        {
            // Unlike the hash value, this follows the current culture, so it is for display only
            // and may differ between users.
            get { return Value.ToString(CultureInfo.CurrentCulture); }
        }

        /// <inheritdoc />
        public override XElement ToXElement()
        {
            // The "bf" element name is what FeatureFactory matches to recreate a BoolFeature;
            // changing it turns the feature into a StringFeature on reading.
            var element = new XElement("bf", XAttributeProducers.ToXAttribute(Value, "v"));
            WriteXElement(element);
            return element;
        }

        /// <inheritdoc />
        public override void FromXElement(XElement element)
        {
            // The base class reads the shared name before the value specific to this type.
            ReadXElement(element);
            element.ParseChildAttribute("v", XAttributeParsers.Boolean(parsed => Value = parsed));
        }
    }
}
