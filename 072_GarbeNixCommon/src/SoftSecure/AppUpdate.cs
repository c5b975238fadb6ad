/*
 * Describes one available or unavailable update for an application by its code, name, version and
 * update items. The constructor validates the inputs and sets every value once, since all property
 * setters are private.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using GarbeNix.Common.SoftSecure.Model;


namespace GarbeNix.Common.SoftSecure
{
    /// <summary>
    /// Class object to deal with application updates
    /// </summary>
    public class AppUpdate
    {
        public AppUpdate(string appCode, string appName, UpdateVersion version, IEnumerable<UpdateItem> updateItems, bool isAvailable)
        {
            // Empty strings are rejected as well as null, both with ArgumentNullException.
            if (string.IsNullOrEmpty(appName))
            {
                throw new ArgumentNullException("appName");
            }
            if (string.IsNullOrEmpty(appCode))
            {
                throw new ArgumentNullException("appCode");
            }

            // Only null is checked here; the contents of the version are not validated.
            if (version == null)
            {
                throw new ArgumentNullException("version");
            }

            this.ApplicationCode = appCode;
            this.ApplicationName = appName;
            this.Version = version;
            this.IsAvailable = isAvailable;
            // Copies the items into a new list, so later changes to the source sequence do not
            // reach this object; a null sequence gives an empty list.
            this.UpdateItems = new List<UpdateItem>(updateItems ?? Enumerable.Empty<UpdateItem>());
        }

        /// <summary>
        /// Application code
        /// </summary>
        public string ApplicationCode { get; private set; }

        /// <summary>
        /// Application name
        /// </summary>
        public string ApplicationName { get; private set; }

        /// <summary>
        /// Application version
        /// </summary>
        public UpdateVersion Version { get; private set; }

        /// <summary>
        /// Updates Available
        /// </summary>
        public bool IsAvailable { get; private set; }

        /// <summary>
        /// String collection of update items
        /// </summary>
        public IList<UpdateItem> UpdateItems { get; private set; }
    }
}
