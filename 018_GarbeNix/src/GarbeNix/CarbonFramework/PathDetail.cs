using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using CarbonComparison;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a path detail related to a compatibility bundle suggestion.
    /// </summary>
    public class PathDetail
    {
        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="PathDetail"/> class.
        /// </summary>
        /// <param name="path">The object path.</param>
        /// <param name="name">The name of the object.</param>
        /// <param name="compatibilityGroupId">The compatibility group ID.</param>
        public PathDetail([Localizable(false)] string path, string name, Guid compatibilityGroupId)
        {
            // Empty strings are rejected as well as null, both reported as ArgumentNullException.
            if (String.IsNullOrEmpty(path))
                throw new ArgumentNullException("path");

            if (String.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");

            Path                    = path;
            Name                    = name;
            CompatibilityGroupId    = compatibilityGroupId;

            // An ID that matches no known compatibility group is allowed; FullName then falls back
            // to the plain name.
            var compatibilityGroup  = WellKnownRegister.CompatibilityGroups.All.FirstOrDefault(x => x.CompatibilityGroupId == CompatibilityGroupId);

            // Uses the current culture because FullName is display text that combines the group's
            // descriptive name with the object name.
            FullName                = (compatibilityGroup != null) ? String.Format(CultureInfo.CurrentCulture, StringResources.PathDetail__0_____1_, compatibilityGroup.DescriptiveName, Name) : Name;
        }

        #endregion

        #region properties

        /// <summary>
        /// Gets the compatibility group ID.
        /// </summary>
        /// <value>The ID.</value>
        public Guid CompatibilityGroupId { get; private set; }

        /// <summary>
        /// Gets the name of the full path.
        /// </summary>
        /// <value>The name of the full path.</value>
        public string FullName { get; private set; }

        /// <summary>
        /// Gets the name of the object.
        /// </summary>
        /// <value>The name of the object.</value>
        public string Name { get; private set; }

        /// <summary>
        /// Gets the object path.
        /// </summary>
        /// <value>The object path.</value>
        public string Path { get; private set; }

        #endregion
    }
}
