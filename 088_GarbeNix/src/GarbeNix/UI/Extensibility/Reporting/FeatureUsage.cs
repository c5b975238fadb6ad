/*
 * Collects usage data for one feature and serializes it as a single "FeatureUsage" element. It
 * holds runtime tracking for several instances, two string-to-int counters, and a list of extra
 * information items. FromXElement and ToXElement must use the same child names: "Usage",
 * "ActionInstantations", "CheckPoints" and "FeatureExtraInformation". Renaming a child on only one
 * side leaves that part unread.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Xml.Linq;

    using ActivityLogs;

    using GarbeNix.Common.Helper;
    using GarbeNix.UI.Helper;

    [Localizable(false)]
    public class FeatureUsage : GarbeNix.Common.Serialization.IXElementSerializable
    {
        #region Fields
        private readonly List<FeatureExtraInformationElement> featureExtraInformation;

        /// <summary>
        /// Keys are stored as plain text, and the int values are written as the text of a "Value"
        /// element through the string-based store constructor. For example, a count of 3 becomes
        /// &lt;Value&gt;3&lt;/Value&gt;.
        /// </summary>
        private IKeyValueQueryStore<string, int> actionInstantiations = new KeyValueQueryStore<string, int>(KeyFormatters.StringFormatter, KeyParsers.StringParser, KeyFormatters.IntFormatter, KeyParsers.IntParser);

        private IKeyValueQueryStore<string, int> checkpoints = new KeyValueQueryStore<string, int>(KeyFormatters.StringFormatter, KeyParsers.StringParser, KeyFormatters.IntFormatter, KeyParsers.IntParser);

        private MultipleInstanceUsageCatalog usage = new MultipleInstanceUsageCatalog();
        #endregion

        #region Constructors and Destructors
        public FeatureUsage()
        {
            this.featureExtraInformation = new List<FeatureExtraInformationElement>();
        }
        #endregion

        #region Public Properties
        public IKeyValueQueryStore<string, int> ActionInstantiations
        {
            get
            {
                return this.actionInstantiations;
            }

            private set
            {
                this.actionInstantiations = value;
            }
        }

        public IKeyValueQueryStore<string, int> Checkpoints
        {
            get
            {
                return this.checkpoints;
            }

            private set
            {
                this.checkpoints = value;
            }
        }

        public IEnumerable<FeatureExtraInformationElement> FeatureExtraInformation
        {
            get
            {
                return this.featureExtraInformation;
            }
        }

        public MultipleInstanceUsageCatalog Usage
        {
            get
            {
                return this.usage;
            }

            private set
            {
                this.usage = value;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// A null or empty key or value is ignored without error, so callers never hit the element
        /// constructor's ArgumentNullException.
        /// </summary>
        public void AddFeatureExtraInformation(string typeKey, string value)
        {
            if (!string.IsNullOrEmpty(typeKey) && !string.IsNullOrEmpty(value))
            {
                this.featureExtraInformation.Add(new FeatureExtraInformationElement(typeKey, value));
            }
        }

        public void FromXElement(System.Xml.Linq.XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }

            // Deserialization fills the existing Usage and store instances in place rather than
            // replacing them.
            element.DeserializeChildElement("Usage", this.Usage);
            element.DeserializeChildElement("ActionInstantations", this.ActionInstantiations);
            element.DeserializeChildElement("CheckPoints", this.Checkpoints);

            this.featureExtraInformation.FromXElement(element.Elements("FeatureExtraInformation").FirstOrDefault());
        }

        public XElement ToXElement()
        {
            return new XElement("FeatureUsage",
                this.Usage.ToXElement("Usage"),
                this.ActionInstantiations.ToXElement("ActionInstantations"),
                this.Checkpoints.ToXElement("CheckPoints"),
                this.featureExtraInformation.ToXElement("FeatureExtraInformation"));
        }
        #endregion
    }
}
