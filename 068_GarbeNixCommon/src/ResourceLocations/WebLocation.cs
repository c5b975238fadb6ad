namespace GarbeNix.Common.ResourceLocations
{
    #region

    using System;
    using System.Xml.Linq;

    using Alert = GarbeNix.Common.Alerts;

    #endregion

    /// <summary>Web (i.e. SharePoint) hosted resource.</summary>
    public sealed class WebLocation : Location
    {
        #region Constructors and Destructors

        /// <summary>Initializes a new instance of the <see cref="WebLocation"/> class.</summary>
        internal WebLocation()
        {
        }

        #endregion

        #region Public Properties

        /// <summary>Gets the location name.</summary>
        public override string LocationName
        {
            get
            {
                // The URL doubles as the display name.
                return Url;
            }
        }

        /// <summary>Gets or sets a value indicating whether integrated.</summary>
        public bool Integrated { get; set; }

        /// <summary>Gets or sets the password.</summary>
        public string Password { get; set; }

        /// <summary>Gets or sets the url.</summary>
        public string Url { get; set; }

        /// <summary>Gets or sets the username.</summary>
        public string Username { get; set; }

        /// <summary>Gets or sets the folder path on the report server.</summary>
        public string Path { get; set; }

        /// <summary>Gets or sets the web service address; it is the <see cref="Url"/>.</summary>
        public Uri WebService
        {
            get { return string.IsNullOrEmpty(Url) ? null : new Uri(Url); }
            set { Url = value == null ? null : value.ToString(); }
        }

        /// <summary>Gets or sets the user name; it is the <see cref="Username"/>.</summary>
        public string UserName
        {
            get { return Username; }
            set { Username = value; }
        }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// The validate.
        /// </summary>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public override bool Validate()
        {
            return !string.IsNullOrEmpty(Url);
        }

        #endregion

        #region Methods

        /// <summary>The deserialize internal.</summary>
        /// <param name="location">The location.</param>
        /// <param name="element">The element.</param>
        /// <returns>The <see cref="Location"/>.</returns>
        /// <exception cref="ArgumentException">Thrown on corrupted xml.</exception>
        protected override Location DeserializeInternal(Location location, XElement element)
        {
            // Cast to an element
            var target = location as WebLocation;

            // If no location is provided (which should not happen)
            if (!(location is WebLocation))
            {
                throw new ArgumentException(Alert.LocationNotEmpty, "location");
            }

            // All five attributes are required; a missing one throws ArgumentException.
            target.Url = GetAttributeValue<string>(element, "Url");
            target.Username = GetAttributeValue<string>(element, "Username");
            target.Password = GetAttributeValue<string>(element, "Password");
            // XAttribute writes a bool as "true" or "false", and the conversion back to bool
            // accepts either case.
            target.Integrated = GetAttributeValue<bool>(element, "Integrated");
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

            // An XAttribute cannot be constructed with a null value, so each property must be set
            // before serializing.
            parent.Add(
                new XAttribute("Url", Url),
                new XAttribute("Username", Username),
                new XAttribute("Password", Password),
                new XAttribute("Integrated", Integrated),
                new XAttribute("Path", Path ?? string.Empty));
            return parent;
        }

        #endregion
    }
}
