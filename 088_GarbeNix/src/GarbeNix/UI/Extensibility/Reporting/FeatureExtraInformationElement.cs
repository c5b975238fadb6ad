/*
 * Holds one typed text payload with a UTC creation stamp, and converts it to and from an XElement.
 * The type goes into a "type" attribute, the stamp into "timeCreated", and the payload into a
 * child "payload" element. The parameterless constructor leaves every property at its default
 * until FromXElement fills them.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Xml.Linq;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    [Localizable(false)]
    public class FeatureExtraInformationElement : IXElementSerializable
    {
        #region Fields

        private string payload;

        private string typeIdentifier;
        #endregion

        #region Constructors and Destructors
        /// <summary>
        /// Needed for XElement serialization into FeatureUsage
        /// </summary>
        public FeatureExtraInformationElement()
        {
        }
        /// <summary>
        /// Payload is checked before typeIdentifier, so if both are null or empty the exception
        /// names "payload". An empty string is rejected as well as null, and both cases throw
        /// ArgumentNullException.
        /// </summary>
        public FeatureExtraInformationElement(string typeIdentifier, string payload)
        {
            if (string.IsNullOrEmpty(payload))
            {
                throw new ArgumentNullException("payload");
            }

            if (string.IsNullOrEmpty(typeIdentifier))
            {
                throw new ArgumentNullException("typeIdentifier");
            }

            this.TypeIdentifier = typeIdentifier;
            this.Payload = payload;

            // The stamp is taken at construction, so it records when the information was added,
            // not when it is serialized.
            this.TimeCreatedUtc = DateTime.UtcNow;
        }

        #endregion

        #region Public Properties
        public string Payload
        {
            get
            {
                return this.payload;
            }

            private set
            {
                this.payload = value;
            }
        }

        public DateTime TimeCreatedUtc { get; private set; }

        public string TypeIdentifier
        {
            get
            {
                return this.typeIdentifier;
            }

            private set
            {
                this.typeIdentifier = value;
            }
        }
        #endregion

        #region Public Methods
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Each value is assigned through a callback, and the element's name is not checked.
            // Any element with these attributes and a payload child will load.
            element.StoreChildAttribute("type", x => this.TypeIdentifier = x);
            element.ParseChildAttribute("timeCreated", XAttributeParsers.DateTime(x => this.TimeCreatedUtc = x));

            // Only the first "payload" child is read. If there is none, Payload keeps its previous
            // value.
            var payloadElement = element.Elements("payload").FirstOrDefault();
            if (payloadElement != null)
            {
                this.Payload = payloadElement.Value;
            }
        }

        public XElement ToXElement()
        {
            return new XElement("FeatureExtraInformationElement",
                this.TypeIdentifier.ToXAttribute("type"),
                this.TimeCreatedUtc.ToXAttribute("timeCreated"),
                new XElement("payload", this.Payload));
        }
        #endregion
    }
}
