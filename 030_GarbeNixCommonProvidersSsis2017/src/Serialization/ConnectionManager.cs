/*
 * Maps one connection manager entry of a project manifest, reading only its SSIS-qualified Name
 * attribute.
 */
using System.Xml.Serialization;

namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    [XmlType("ConnectionManager", Namespace = XmlNamespaces.Ssis)]
    public class ConnectionManager {
        [XmlAttribute(Namespace = XmlNamespaces.Ssis, Form = System.Xml.Schema.XmlSchemaForm.Qualified)]
        public string Name { get; set; }
    }
}
