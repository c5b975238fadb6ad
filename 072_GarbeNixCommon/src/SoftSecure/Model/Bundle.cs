using System.Collections.Generic;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// A legacy model representation of <see cref="AppLicense" /> objects.  In version 1 of the Soft Secure model,
    /// no concept of organization-level <see cref="AppLicense" /> existed.  That is to say, a <see cref="License" />
    /// itself did not encompass multiple <see cref="AppLicense" />, only one.  Version two introduces this by
    /// adding the organization component, but a license will still need to be able to write for both.
    /// </summary>
    public class Bundle : IXElementSerializable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Bundle"/> class.
        /// </summary>
        public Bundle()
        {
            // The list is created up front because AppLicenses has no public setter and
            // FromXElement only adds to it.
            AppLicenses = new List<AppLicense>();
        }

        /// <summary>
        /// Gets a collection containing all the bundled <see cref="AppLicense" />.
        /// </summary>
        public IList<AppLicense> AppLicenses { get; private set; }

        /// <summary>
        /// Generates an XML equivalent of this object.
        /// </summary>
        /// <returns>The current object, serialize into XML.</returns>
        public XElement ToXElement()
        {
            return new XElement("b", AppLicenses.ToXElement("alc"));
        }

        /// <summary>
        /// Turns this object back into its real form from an XML element.
        /// </summary>
        /// <param name="element"> The element to deserialize from. </param>
        public void FromXElement(XElement element)
        {
            // Items are appended to the existing list, so loading twice into the same instance
            // duplicates the licenses.
            element.DeserializeChildElements("alc", AppLicenses);
        }
    }
}
