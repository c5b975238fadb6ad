using System;
using System.Collections.Generic;
using GarbeNix.Common.Wrappers;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// An application license.
    /// </summary>
    public class AppLicense : IXElementSerializable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AppLicense"/> class.
        /// </summary>
        public AppLicense()
        {
            // The list is created here so that deserialization has a collection to fill.
            Features = new List<Feature>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AppLicense"/> class.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// Thrown when one or more arguments have unsupported or illegal values.
        /// </exception>
        /// <param name='code'>The code.</param>
        /// <param name='name'>The name.</param>
        /// <param name='editionName'>The edition Name.</param>
        /// <param name='maxVersion'>The maximum version of this license.</param>
        public AppLicense(string code, string name, string editionName, FileVersion maxVersion)
        {
            // Only code and editionName must be non-empty; name may be an empty string as long as
            // it is not null.
            if (string.IsNullOrEmpty(code))
            {
                throw new ArgumentNullException("code");
            }

            if (name == null)
            {
                throw new ArgumentNullException("name");
            }

            if (maxVersion == null)
            {
                throw new ArgumentNullException("maxVersion");
            }

            if (string.IsNullOrEmpty(editionName))
            {
                throw new ArgumentNullException("editionName");
            }

            // Features starts empty; callers add to it afterwards because the property has no
            // public setter.
            Features = new List<Feature>();
            Code = code;
            Name = name;
            EditionName = editionName;
            MaxVersion = maxVersion;
        }

        /// <summary>
        /// Gets the globally unique code that identifier the application.
        /// </summary>
        public string Code { get; set; }

        /// <summary>
        /// Gets the long-form, user-friendly name identifying this application.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets the user-friendly name of the edition being used.  While each license will have a different
        /// product code for each edition, this might represent the differences between a Standard, Enterprise,
        /// and Developer edition.
        /// </summary>
        public string EditionName { get; set; }

        /// <summary>
        /// Gets the maximum <see cref="FileVersion"/> this license will work with.
        /// </summary>
        public FileVersion MaxVersion { get; set; }

        /// <summary>
        /// Gets this license's list of <see cref="Feature" />.
        /// </summary>
        public IList<Feature> Features { get; private set; }

        /// <summary>
        /// Generates an XML equivalent of this object.
        /// </summary>
        /// <returns>The current object, serialize into XML.</returns>
        public XElement ToXElement()
        {
            // The short names "al", "c", "n", "en", "m" and "f" keep the license XML compact;
            // renaming any of them breaks reading of previously written data.
            return new XElement(
                "al",
                XAttributeProducers.ToXAttribute(Code, "c"),
                XAttributeProducers.ToXAttribute(Name, "n"),
                XAttributeProducers.ToXAttribute(EditionName, "en"),
                XAttributeProducers.ToXAttribute(MaxVersion, "m"),
                Features.ToXElement("f"));
        }

        /// <summary>
        /// Turns this object back into its real form from an XML element.
        /// </summary>
        /// <param name="element"> The element to deserialize from. </param>
        public void FromXElement(XElement element)
        {
            // Like the other model types, reading from XML skips the constructor's null and empty
            // checks.
            Code = element.GetChildAttributeValue("c");
            Name = element.GetChildAttributeValue("n");
            EditionName = element.GetChildAttributeValue("en");
            element.ParseChildAttribute("m", XAttributeParsers.FileVersion(parsed => MaxVersion = parsed));
            // FeatureFactory picks the concrete feature type from each child element name, so
            // mixed int, bool and string features survive a round trip.
            element.DeserializeChildElements("f", Features, FeatureFactory.Create);
        }
    }
}
