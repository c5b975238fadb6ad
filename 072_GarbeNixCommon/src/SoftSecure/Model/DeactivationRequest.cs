using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// A request to deactivate all activated licenses.  
    /// </summary>
    public class DeactivationRequest : IXElementSerializable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DeactivationRequest"/> class.
        /// </summary>
        public DeactivationRequest()
        {
            // The parameterless constructor provides an empty list so FromXElement and
            // FromRequestString have a target to fill.
            ActivatedLicenses = new List<ActivationRequest>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DeactivationRequest"/> class.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <param name='activatedLicenses'>The activated licenses.  This may not be null.</param>
        public DeactivationRequest(IEnumerable<ActivationRequest> activatedLicenses)
        {
            if (activatedLicenses == null)
            {
                throw new ArgumentNullException("activatedLicenses");
            }

            // ToList copies the sequence once, so a lazy query is evaluated here and not again on
            // each use.
            ActivatedLicenses = activatedLicenses.ToList();
        }

        /// <summary>
        /// Gets the collection of <see cref="ActivationRequest" /> to be deactivated.
        /// </summary>
        public IList<ActivationRequest> ActivatedLicenses { get; private set; }

        /// <summary>
        /// Generates an XML equivalent of this object.
        /// </summary>
        /// <returns>The current object, serialize into XML.</returns>
        public XElement ToXElement()
        {
            return new XElement("d", ActivatedLicenses.ToXElement("al"));
        }

        /// <summary>
        /// Turns this object back into its real form from an XML element.
        /// </summary>
        /// <param name="element"> The element to deserialize from. </param>
        public void FromXElement(XElement element)
        {
            // Entries are appended to whatever the list already holds.
            element.DeserializeChildElements("al", ActivatedLicenses);
        }

        /// <summary>
        /// Converts this <see cref="IXElementSerializable" /> instance to its
        /// encrypted and encoded string version.
        /// </summary>
        /// <returns>An encrypted string representing the activation.</returns>
        public string ToRequestString()
        {
            using (MemoryStream stream = new MemoryStream())
            {
                // The crypto stream must be disposed before the buffer is read, so that its final
                // block is flushed into the memory stream.
                using (Stream cryptoStream = StreamEncrypt.Encrypt(stream))
                {
                    this.SaveContentTo(cryptoStream, true);
                }

                // ToArray still works after the inner stream is closed, which is why it is called
                // here rather than inside the inner using.
                return Convert.ToBase64String(stream.ToArray());
            }
        }

        /// <summary>
        /// Converts an encrypted request string to its 
        /// <see cref="IXElementSerializable" /> version.
        /// </summary>
        /// <returns>The deactivation request.</returns>
        /// <param name="request">
        /// The original encrypted and encoded version of this <see cref="DeactivationRequest" />.
        /// </param>
        public static DeactivationRequest FromRequestString(string request)
        {
            // Invalid Base64 throws FormatException before any decryption starts.
            using (MemoryStream stream = new MemoryStream(Convert.FromBase64String(request)))
            {
                using (Stream cryptoStream = StreamEncrypt.Decrypt(stream))
                {
                    var result = new DeactivationRequest();
                    // Content is read inside both using blocks because the crypto stream reads
                    // from the memory stream while it parses.
                    result.LoadContentFrom(cryptoStream, true);
                    return result;
                }
            }
        }
    }
}
