namespace GarbeNix.Common.ResourceLocations
{
    #region

    using System;
    using System.Xml.Linq;

    using Alert = GarbeNix.Common.Alerts;

    #endregion

    /// <summary>File based resource location.</summary>
    public sealed class FileLocation : Location
    {
        /// <summary>Initializes a new instance of the <see cref="FileLocation"/> class.</summary>
        internal FileLocation()
        {
        }

        /// <summary>Gets the location name.</summary>
        public override string LocationName
        {
            get
            {
                // The file path doubles as the display name.
                return Path;
            }
        }

        /// <summary>Gets or sets the local or UNC path to the specific file resource (for example, a report or workbook.).</summary>
        public string Path { get; set; }

        /// <summary>The validate.</summary>
        /// <returns>True if valid.</returns>
        public override bool Validate()
        {
            // Make sure the path is set
            return !string.IsNullOrEmpty(Path);
        }

        /// <summary>The deserialize internal.</summary>
        /// <param name="location">The location.</param>
        /// <param name="element">The element.</param>
        /// <returns>The <see cref="Location"/>.</returns>
        /// <exception cref="ArgumentException">Thrown on corrupted xml.</exception>
        protected override Location DeserializeInternal(Location location, XElement element)
        {
            // Cast to an element
            var target = location as FileLocation;

            // If no location is provided (which should not happen)
            if (!(location is FileLocation))
            {
                // The type is checked before target is used, so target is non-null below.
                throw new ArgumentException(Alert.LocationNotEmpty, "location");
            }

            // A missing or unreadable Path attribute throws ArgumentException from
            // GetAttributeValue.
            target.Path = GetAttributeValue<string>(element, "Path");
            return target;
        }

        /// <summary>The serialize internal.</summary>
        /// <param name="parent">The parent.</param>
        /// <returns>The <see cref="XElement"/>.</returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="parent"/> is null.</exception>
        protected override XElement SerializeInternal(XElement parent)
        {
            // Sanity check
            if (parent == null)
            {
                throw new ArgumentNullException("parent");
            }

            // The Type attribute has already been added by Location.Serialize; only Path is added
            // here.
            parent.Add(new XAttribute("Path", Path));
            return parent;
        }
    }
}
