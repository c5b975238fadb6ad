using System;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// Represents a marker for application functionality that is dependent on some value.
    /// </summary>
    public abstract class Feature : IXElementSerializable
    {
        /// <summary>
        /// Gets the feature name.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets a hashable string representation of the provided value.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Hashable", Justification = "Is correct.")]
        protected abstract string HashableValue { get; }

        /// <summary>
        /// Gets a user-friendly version of the value being represented.
        /// </summary>
        public abstract string DisplayValue { get; }

        /// <summary>
        /// Generates an XML equivalent of this object.
        /// </summary>
        /// <returns>The current object, serialize into XML.</returns>
        public abstract XElement ToXElement();

        /// <summary>
        /// Turns this object back into its real form from an XML element.
        /// </summary>
        /// <param name="element"> The element to deserialize from. </param>
        public abstract void FromXElement(XElement element);

        /// <summary>
        /// The default constructor. Should only be used internally.
        /// </summary>
        protected Feature()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Feature"/> class.
        /// </summary>
        /// <param name="name">The name of the feature to create.</param>
        protected Feature(string name)
        {
            // Subclasses depend on this check for a non-empty name, although the parameterless
            // constructor leaves Name null until it is read from XML.
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            Name = name;
        }

        /// <summary>
        /// Hashes the combined name/value.
        /// </summary>
        /// <returns>
        /// A hash code for the current.
        /// </returns>
        public override int GetHashCode()
        {
            // The hash combines name and value, so two features with the same name but different
            // values usually hash differently.
            string check = Name + HashableValue;
            // Each step is ((hash << 5) + hash + (hash >> 27)) XOR the character, i.e. hash * 33
            // plus high bits, unchecked int overflow wraps. Example: "a" gives 0 ^ 97 = 97.
            return check.Aggregate(0, (hash, character) => ((hash << 5) + hash + (hash >> 27)) ^ character);
        }

        /// <summary>
        /// Writes the XML element.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <param name='element'>The element.  This may not be null.</param>
        protected void WriteXElement(XContainer element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Only the name is written here; each subclass adds its own value attribute and
            // element name.
            element.Add(XAttributeProducers.ToXAttribute(Name, "n"));
        }

        /// <summary>
        /// Reads the XML element.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <param name='element'>The element.  This may not be null.</param>
        protected void ReadXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            Name = element.GetChildAttributeValue("n");
        }
    }
}
