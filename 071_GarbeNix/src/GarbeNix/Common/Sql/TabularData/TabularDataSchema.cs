namespace GarbeNix.Common.Sql.TabularData
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.Serialization;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// Tabular Data Schema.
    /// Conforms to http://dataprotocols.org/en/latest/tabular-data/
    /// </summary>
    [Serializable, DataContract]
    public class TabularDataSchema : Serialization.IXElementSerializable
    {
        #region Constants

        /// <summary>
        /// The fields element name
        /// </summary>
        private const string FieldsElementName = "Fields";

        /// <summary>
        /// The tabular data schema element name
        /// </summary>
        private const string TabularDataSchemaElementName = "TabularDataSchema";

        #endregion Constants

        #region Fields

        private IList<TabularDataField> _fields;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TabularDataSchema"/> class.
        /// </summary>
        public TabularDataSchema()
        {
            // Starts empty rather than null so that ToXElement and FromXElement can use Fields
            // directly.
            this._fields = new List<TabularDataField>();
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets the fields.
        /// </summary>
        /// <value>
        /// The fields.
        /// </value>
        [DataMember(Name = "fields")]
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Needs public setter for DataContractJsonSerializer")]
        public IList<TabularDataField> Fields
        {
            get
            {
                return this._fields ?? (this._fields = new List<TabularDataField>());
            }
            set
            {
                // A null assignment is ignored, which keeps Fields non-null.
                if (value == null)
                {
                    return;
                }

                // Stores a copy, so later changes to the caller's collection do not affect the
                // schema.
                var copy = new List<TabularDataField>(value);

                if (this._fields != null)
                {
                    // The previous list is emptied before it is replaced, so anyone still holding
                    // a reference to it sees it become empty.
                    this._fields.Clear();
                }

                this._fields = copy;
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

            // Fills the current Fields list in place rather than assigning a new one.
            element.DeserializeChildElements(FieldsElementName, Fields);
        }

        /// <summary>
        /// Converts to XElement.
        /// </summary>
        /// <returns>A serialized XElement.</returns>
        public XElement ToXElement()
        {
            return new XElement(TabularDataSchemaElementName, Fields.ToXElement(FieldsElementName));
        }
        #endregion Methods
    }
}
