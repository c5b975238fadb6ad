namespace GarbeNix.Common.Sql.TabularData
{
    using System;
    using System.Runtime.Serialization;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// Tabular Data Resource.
    /// Conforms to http://dataprotocols.org/en/latest/tabular-data/
    /// </summary>
    [Serializable, DataContract]
    public class TabularDataResource : Serialization.IXElementSerializable
    {
        #region Constants

        /// <summary>
        /// The path element name
        /// </summary>
        private const string PathElementName = "Path";

        /// <summary>
        /// The schema element name
        /// </summary>
        private const string SchemaElementName = "Schema";

        /// <summary>
        /// The tabular data resource element name
        /// </summary>
        private const string TabularDataResourceElementName = "TabularDataResource";

        #endregion Constants

        #region Fields

        private TabularDataSchema _schema;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TabularDataResource"/> class.
        /// </summary>
        public TabularDataResource()
        {
            // Schema starts non-null so that ToXElement and FromXElement can use it without a
            // check.
            Schema = new TabularDataSchema();
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        /// <value>
        /// The path.
        /// </value>
        [DataMember(Name = "path")]
        public string Path
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the schema.
        /// </summary>
        /// <value>
        /// The schema.
        /// </value>
        [DataMember(Name = "schema")]
        public TabularDataSchema Schema
        {
            get
            {
                return _schema ?? (_schema = new TabularDataSchema());
            }
            set
            {
                // A null assignment is ignored, which keeps Schema non-null for the XML methods.
                if (value == null)
                {
                    return;
                }
                _schema = value;
            }
        }
        #endregion Properties

        #region Methods

        /// <summary>
        /// Converts from XElement.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <exception cref="System.ArgumentNullException">element</exception>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            Path = element.GetChildAttributeValue(PathElementName);
            // Fills the existing Schema instance in place instead of replacing it.
            element.DeserializeChild(SchemaElementName, Schema);
        }

        /// <summary>
        /// Converts to XElement.
        /// </summary>
        /// <returns>A serialized XElement.</returns>
        public XElement ToXElement()
        {
            // A null Path is written as an empty attribute, so the element always carries a Path
            // attribute.
            return new XElement(TabularDataResourceElementName,
                Path != null ? Path.ToXAttribute(PathElementName) : string.Empty.ToXAttribute(PathElementName),
                Schema.ToXElement(SchemaElementName));
        }
        #endregion Methods
    }
}
