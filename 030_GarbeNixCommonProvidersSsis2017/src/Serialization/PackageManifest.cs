/*
 * Maps one package entry of a project manifest: its SSIS-qualified Name attribute and its
 * EntryPoint flag, which is read as an XML boolean.
 */
using System.Xml.Serialization;

namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    [XmlType("Package", Namespace = XmlNamespaces.Ssis)]
    public class PackageManifest {
        [XmlAttribute(Namespace = XmlNamespaces.Ssis, Form = System.Xml.Schema.XmlSchemaForm.Qualified)]
        public string Name { get; set; }

        [XmlAttribute(Namespace = XmlNamespaces.Ssis, Form = System.Xml.Schema.XmlSchemaForm.Qualified)]
        public bool EntryPoint { get; set; }
    }
}
