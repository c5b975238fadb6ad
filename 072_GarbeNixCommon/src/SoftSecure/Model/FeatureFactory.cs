using System;
using System.Xml.Linq;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// A factory that will automatically determine the feature type and create an instance
    /// of that type for you.  This will <b>NOT</b> set any members on the provided instance.  It
    /// will simply be a default instantiation.
    /// </summary>
    public static class FeatureFactory
    {
        /// <summary>
        /// Creates the a <see cref="Feature" /> of the encoded type.
        /// </summary>
        /// <returns>
        /// The instance of the correct feature type.
        /// </returns>
        /// <exception cref='System.ArgumentNullException'>
        /// Is thrown when a required argument is null.
        /// </exception>
        /// <param name="element">
        /// The element containing the encoded value.
        /// </param>
        public static Feature Create(XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }

            // Element names are matched ignoring case: "if" means integer and "bf" means boolean.
            if (string.Equals(element.Name.LocalName, "if", StringComparison.OrdinalIgnoreCase))
            {
                return new IntFeature();
            }

            if (string.Equals(element.Name.LocalName, "bf", StringComparison.OrdinalIgnoreCase))
            {
                return new BoolFeature();
            }

            // Any other element name, including an unknown one, falls back to a string feature
            // instead of throwing.
            return new StringFeature();
        }
    }
}
