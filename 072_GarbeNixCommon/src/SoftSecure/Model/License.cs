using System;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
#pragma warning disable 0618

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// Representation of a license.
    /// </summary>
    public class License : IXElementSerializable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="License"/> class.
        /// </summary>
        public License()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="License"/> class.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// Thrown when one or more arguments have unsupported or illegal values.
        /// </exception>
        /// <param name='issued'>The date this license was issued.</param>
        /// <param name='organization'>The organization this license was issued to.</param>
        /// <param name='bundle'>The application licenses this license contains.</param>
        public License(DateTime issued, Organization organization, OwnedBundle bundle)
        {
            // Issued is a value type and cannot be null, so only the two reference arguments are
            // checked.
            if (organization == null)
            {
                throw new ArgumentNullException("organization");
            }

            if (bundle == null)
            {
                throw new ArgumentNullException("bundle");
            }

            Issued = issued;
            Organization = organization;
            OwnedBundle = bundle;
        }

        /// <summary>Gets or sets the date this license was issued.</summary>
        public DateTime Issued { get; set; }

        /// <summary>Gets or sets information about the organization this license was issued to.</summary>
        public Organization Organization { get; set; }

        /// <summary>Gets or sets the application licenses owned by this organization.</summary>
        public OwnedBundle OwnedBundle { get; set; }

        /// <summary>
        /// Generates an XML equivalent of this object.
        /// </summary>
        /// <returns>The current object, serialize into XML.</returns>
        public XElement ToXElement()
        {
            // Organization and OwnedBundle are dereferenced here, so an instance made with the
            // parameterless constructor and never filled will throw.
            return new XElement(
            "l",
            XAttributeProducers.ToXAttribute(Issued, "i"),
            Organization.ToXElement("o"),
            OwnedBundle.ToXElement("ob"));
        }

        /// <summary>
        /// Turns this object back into its real form from an XML element.
        /// </summary>
        /// <param name="element"> The element to deserialize from. </param>
        public void FromXElement(XElement element)
        {
            element.ParseChildAttribute("i", XAttributeParsers.DateTime(parsed => Issued = parsed));
            // New instances are passed in so that the result replaces any previous organization
            // and bundle rather than merging with them.
            Organization = element.DeserializeChild("o", new Organization());
            OwnedBundle = element.DeserializeChild("ob", new OwnedBundle());
        }
    }
}
