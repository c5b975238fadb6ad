using System;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// Represents an integer <see cref="Feature" />.
    /// </summary>
    public class IntFeature : Feature
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="IntFeature"/> class.
        /// </summary>
        public IntFeature()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntFeature"/> class.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// Thrown when one or more arguments have unsupported or illegal values.
        /// </exception>
        /// <param name='name'>The name.  This may not be null or empty.</param>
        /// <param name='value'>The value.</param>
        public IntFeature(string name, int value)
            : base(name)
        {
            // The name is validated by the base constructor before the value is stored.
            Value = value;
        }

        /// <summary>
        /// Gets the value of this feature.
        /// </summary>
        public int Value { get; private set; }

        /// <inheritdoc />
        protected override string HashableValue
        {
            // Invariant formatting keeps the hash input free of culture-specific digits or signs.
            get { return Value.ToString(CultureInfo.InvariantCulture); }
        }

        /// <inheritdoc />
        public override string DisplayValue
        {
            get { return Value.ToString(CultureInfo.CurrentCulture); }
        }

        /// <inheritdoc />
        public override XElement ToXElement()
        {
            // FeatureFactory relies on the "if" element name to recreate this type.
            var element = new XElement("if", XAttributeProducers.ToXAttribute(Value, "v"));
            WriteXElement(element);
            return element;
        }

        /// <inheritdoc />
        public override void FromXElement(XElement element)
        {
            ReadXElement(element);
            // The name is read first, and Value is changed only through the parser callback.
            element.ParseChildAttribute("v", XAttributeParsers.Int32(parsed => Value = parsed));
        }
    }
}
