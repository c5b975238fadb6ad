namespace GarbeNix.Common.ResourceLocations
{
    #region

    using System;
    using System.Xml.Linq;

    using Alert = GarbeNix.Common.Alerts;

    #endregion

    /// <summary>Abstract definition of resource locations.</summary>
    public abstract class Location
    {
        #region Fields

        /// <summary>The resource location type.</summary>
        private ResourceLocationType locationType;

        #endregion

        #region Public Properties

        /// <summary>Gets the location name.</summary>
        public abstract string LocationName { get; }

        /// <summary>Gets the location type.</summary>
        public ResourceLocationType LocationType
        {
            get
            {
                return locationType;
            }
        }

        #endregion

        #region Public Methods and Operators

        /// <summary>Factory method used to create locations</summary>
        /// <exception cref="ArgumentOutOfRangeException">Thrown when an unknown resource type is sent.</exception>
        /// <param name="locationType">The location type.</param>
        /// <returns>The <see cref="Location"/>.</returns>
        public static Location CreateLocation(ResourceLocationType locationType)
        {
            // Only the SSRS and OpenXml file and web types can be created. Every other value,
            // listed or not, throws ArgumentOutOfRangeException.
            switch (locationType)
            {
                case ResourceLocationType.SsrsFileLocation:
                case ResourceLocationType.OpenXmlFileLocation:
                    var fileLocation = new FileLocation();
                    // The type is set after construction because the constructors take no
                    // arguments, and one class serves two location types.
                    fileLocation.SetLocationType(locationType);
                    return fileLocation;
                case ResourceLocationType.SsrsWebLocation:
                case ResourceLocationType.OpenXmlWebLocation:
                    var webLocation = new WebLocation();
                    webLocation.SetLocationType(locationType);
                    return webLocation;
                case ResourceLocationType.SsisFileLocation:
                case ResourceLocationType.SsisPackageStoreLocation:
                case ResourceLocationType.SsisMsdbLocation:
                case ResourceLocationType.SsisCatalogLocation:
                case ResourceLocationType.SqlServerServerLocation:
                case ResourceLocationType.SsasLocation:
                    throw new ArgumentOutOfRangeException("locationType");
                default:
                    throw new ArgumentOutOfRangeException("locationType");
            }
        }

        /// <summary>Deserializes the <see cref="T:System.String"/> into a <see cref="Location"/> object.</summary>
        /// <param name="value">The XML.</param>
        /// <returns>The <see cref="Location"/> object.</returns>
        public static Location Deserialize(string value)
        {
            // A value that is not well-formed XML throws XmlException here, outside the try, so it
            // is not wrapped.
            XElement element = XElement.Parse(value);

            // The type is stored as an attribute. Try to parse it with error handling on if that isn't possible
            try
            {
                // A missing Type attribute raises NullReferenceException here, and an unknown type
                // name makes Enum.Parse throw ArgumentException. Both are rethrown below as
                // ArgumentException.
                string type = element.Attribute("Type").Value;

                // Create a new location from deserialized type
                var location = CreateLocation((ResourceLocationType)Enum.Parse(typeof(ResourceLocationType), type, true));

                // Deserialize it. No error handling as the exceptions thrown from here will tell the exact problem
                return location.DeserializeInternal(location, element);
            }
            catch (NullReferenceException exception)
            {
                throw new ArgumentException(Alert.ResourceLocationCorruptStructure, "element", exception);
            }
            catch (ArgumentException exception)
            {
                // ArgumentOutOfRangeException from CreateLocation and attribute errors from
                // DeserializeInternal derive from ArgumentException. They are therefore also
                // wrapped here, with the original kept as the inner exception.
                throw new ArgumentException(Alert.ResourceLocationCorruptStructure, "element", exception);
            }
        }

        /// <summary>Serializes the resources location into an XML representation.</summary>
        /// <returns>Returns the resource location in an XML format.</returns>
        public XElement Serialize()
        {
            // Firstly, we need to set a type attribute that stores the type in the element
            var parent = new XElement("Location", new XAttribute("Type", LocationType.ToString()));
            // The Type attribute holds the enum name, which Deserialize parses back
            // case-insensitively.
            return SerializeInternal(parent);
        }

        /// <summary>Validates the location.</summary>
        /// <returns>Whether or not the location is valid.</returns>
        public abstract bool Validate();

        #endregion

        #region Methods

        /// <summary>The get attribute value.</summary>
        /// <param name="element">The element.</param>
        /// <param name="attribute">The attribute.</param>
        /// <typeparam name="T">Return value of xml attributes.</typeparam>
        /// <returns>The <see cref="T"/>.</returns>
        /// <exception cref="ArgumentException">Thrown for an invalid xml attribute.</exception>
        protected static T GetAttributeValue<T>(XElement element, string attribute)
        {
            XAttribute attr = GetAttribute(element, attribute);

            try
            {
                // Convert.ChangeType uses the current culture. Any conversion failure becomes
                // ArgumentException naming the attribute, and the original exception is not kept.
                return (T)Convert.ChangeType(attr.Value, typeof(T));
            }
            catch (Exception)
            {
                throw new ArgumentException(string.Format(System.Globalization.CultureInfo.CurrentCulture, Alert.AttributeCannotBeParsed, attribute), "element");
            }
        }

        /// <summary>The deserialize internal.</summary>
        /// <param name="location">The location.</param>
        /// <param name="element">The element.</param>
        /// <returns>The <see cref="Location"/>.</returns>
        protected abstract Location DeserializeInternal(Location location, XElement element);

        /// <summary>The serialize internal.</summary>
        /// <param name="parent">The parent.</param>
        /// <returns>The <see cref="XElement"/>.</returns>
        protected abstract XElement SerializeInternal(XElement parent);

        #endregion

        #region Methods

        /// <summary>The get attribute.</summary>
        /// <param name="e">The e.</param>
        /// <param name="name">The name.</param>
        /// <returns>The <see cref="XAttribute"/>.</returns>
        /// <exception cref="ArgumentException">Thrown when attribute is not found.</exception>
        private static XAttribute GetAttribute(XElement e, string name)
        {
            XAttribute attr = e.Attribute(name);
            if (attr == null)
            {
                // An absent attribute is always an error; there are no defaults for missing
                // attributes.
                throw new ArgumentException(string.Format(System.Globalization.CultureInfo.CurrentCulture, Alert.MissingAttribute, name), "element");
            }

            return attr;
        }

        /// <summary>The set location type.</summary>
        /// <param name="type">The type.</param>
        internal void SetLocationType(ResourceLocationType type)
        {
            // This is internal so that outside the assembly the type is fixed by the factory.
            this.locationType = type;
        }

        #endregion
    }
}
