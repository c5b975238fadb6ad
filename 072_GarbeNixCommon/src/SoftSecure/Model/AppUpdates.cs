using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// Represents a class containing a collection of <see cref="UpdateItem" />.
    /// </summary>
    public class AppUpdates : IXElementSerializable
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AppUpdates"/> class.
        /// </summary>
        public AppUpdates()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AppUpdates"/> class.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when one or more required arguments are null.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// Thrown when one or more arguments have unsupported or illegal values.
        /// </exception>
        /// <param name='appCode'>The application code.  This may not be null or empty.</param>
        /// <param name='appName'>The application name.  This may not be null or empty.</param>
        /// <param name='updatesWithVersion'>The update items with version.  This may not be null.</param>
        public AppUpdates(string appCode, string appName, IEnumerable<UpdateVersionWithUpdateItems> updatesWithVersion)
        {
            // Arguments are checked in reverse order of the parameter list, so the first failing
            // one named is the last parameter that is invalid.
            if (updatesWithVersion == null)
            {
                throw new ArgumentNullException("updatesWithVersion");
            }

            if (string.IsNullOrEmpty(appName))
            {
                throw new ArgumentNullException("appName");
            }

            if (string.IsNullOrEmpty(appCode))
            {
                throw new ArgumentNullException("appCode");
            }

            ApplicationCode = appCode;
            ApplicationName = appName;
            // The input is copied into a new list, so later changes to the caller's sequence do
            // not affect this object.
            UpdatesWithVersion = new List<UpdateVersionWithUpdateItems>(updatesWithVersion);
        }

        /// <summary>
        /// Gets or sets the application code.
        /// </summary>
        public string ApplicationCode { get; set; }

        /// <summary>
        /// Gets or sets the application name.
        /// </summary>
        public string ApplicationName { get; set; }

        /// <summary>
        /// Gets the version information about the update update items.
        /// </summary>
        public IList<UpdateVersionWithUpdateItems> UpdatesWithVersion { get; private set; }

        /// <summary>
        /// Gets the highest version of updates.
        /// </summary>
        public FileVersion HighestVersion
        {
            // Max throws on an empty list, so this fails for an instance built with no update
            // items or read from XML with none, and it also assumes every item has a non-null
            // Version.
            get { return UpdatesWithVersion.Max(item => item.Version.ReleaseVersion); }
        }

        /// <summary>
        /// Generates an XML equivalent of this object.
        /// </summary>
        /// <returns>The current object, serialize into XML.</returns>
        public XElement ToXElement()
        {
            // Element and attribute names here must stay in step with FromXElement.
            return new XElement(
                "updates",
                XAttributeProducers.ToXAttribute(ApplicationCode, "code"),
                XAttributeProducers.ToXAttribute(ApplicationName, "name"),
                UpdatesWithVersion.ToXElement("items"));
        }

        /// <summary>
        /// Turns this object back into its real form from an XML element.
        /// </summary>
        /// <param name="element"> The element to deserialize from. </param>
        public void FromXElement(XElement element)
        {
            ApplicationCode = element.GetChildAttributeValue("code");
            ApplicationName = element.GetChildAttributeValue("name");
            // A fresh list replaces any existing items, so reading XML into a reused instance does
            // not append to old entries.
            UpdatesWithVersion = new List<UpdateVersionWithUpdateItems>();
            element.DeserializeChildElements("items", UpdatesWithVersion);
        }
    }
}
