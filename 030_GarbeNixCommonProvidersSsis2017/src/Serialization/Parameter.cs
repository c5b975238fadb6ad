/*
 * Holds one deserialized parameter: its Name attribute, its Properties dictionary and the raw XML
 * text it was read from. GetXml reparses that text into a new document and returns the document's
 * first node.
 */
using System.Xml;
using System.Xml.Serialization;

namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    [XmlRoot("Parameter", Namespace = XmlNamespaces.Ssis)]
    public class Parameter {
        [XmlAttribute(Namespace = XmlNamespaces.Ssis, Form = System.Xml.Schema.XmlSchemaForm.Qualified)]
        public string Name { get; set; }

        [XmlElement(Namespace = XmlNamespaces.Ssis)]
        public Properties Properties { get; set; }

        /// <summary>
        /// Set by ProjectParameters while reading; GetXml depends on it.
        /// </summary>
        internal string OuterXml {
            get; set;
        }

        public XmlNode GetXml() {
            XmlDocument document = new XmlDocument();
            document.LoadXml(OuterXml);
            return document.FirstChild;
        }
    }
}
