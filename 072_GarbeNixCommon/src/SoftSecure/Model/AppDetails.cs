using System;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// An application details.
    /// </summary>
    public class AppDetails : IXElementSerializable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AppDetails"/> class.
        /// </summary>
        public AppDetails()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AppDetails"/> class.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// Thrown when one or more arguments have unsupported or illegal values.
        /// </exception>
        /// <param name='appCode'>The application code.  This may not be null or empty.</param>
        /// <param name='version'>The application version.  This may not be null.</param>
        public AppDetails(string appCode, FileVersion version)
        {
            // The version is checked before the code, so a call with both missing reports
            // "version" first.
            if (version == null)
            {
                throw new ArgumentNullException("version");
            }

            // An empty code is rejected as well as a null one, yet both cases throw
            // ArgumentNullException rather than ArgumentException.
            if (string.IsNullOrEmpty(appCode))
            {
                throw new ArgumentNullException("appCode");
            }

            AppCode = appCode;
            Version = version;
        }

        /// <summary>Gets or sets the specific characters that identify the software (i.e. `BIDS` or `BxSL`)</summary>
        public string AppCode { get; set; }

        /// <summary>Gets or sets the version of the application.</summary>
        public FileVersion Version { get; set; }

        /// <summary>
        /// Generates an XML equivalent of this object.
        /// </summary>
        /// <returns>The current object, serialize into XML.</returns>
        public XElement ToXElement()
        {
            // Attribute names "code" and "version" must match those read back in FromXElement, or
            // a round trip loses the values.
            return new XElement(
                "appDetails",
                XAttributeProducers.ToXAttribute(AppCode, "code"),
                XAttributeProducers.ToXAttribute(Version, "version"));
        }

        /// <summary>
        /// Turns this object back into its real form from an XML element.
        /// </summary>
        /// <param name="element"> The element to deserialize from. </param>
        public void FromXElement(XElement element)
        {
            // Deserialization does no validation, so an instance read from XML can hold values the
            // constructor would refuse.
            AppCode = element.GetChildAttributeValue("code");
            // Version is assigned only through the parser callback, so it keeps its previous value
            // when no parsed value is delivered.
            element.ParseChildAttribute("version", XAttributeParsers.FileVersion(parsed => Version = parsed));
        }
    }
}
