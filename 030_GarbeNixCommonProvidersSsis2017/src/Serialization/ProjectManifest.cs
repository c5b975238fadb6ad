/*
 * Maps the root Project element of a project manifest. It reads the protection level as an
 * SSIS-namespaced attribute holding an enum member name, the project properties, and arrays of the
 * package and connection manager entries.
 */
using System.Xml.Serialization;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    [XmlRoot("Project", Namespace = XmlNamespaces.Ssis)]
    public class ProjectManifest {
        [XmlAttribute(Namespace = XmlNamespaces.Ssis, Form = System.Xml.Schema.XmlSchemaForm.Qualified)]
        public DTSProtectionLevel ProtectionLevel { get; set; }

        [XmlElement(Namespace = XmlNamespaces.Ssis)]
        public Properties Properties { get; set; }

        public PackageManifest[] Packages { get; set; }

        public ConnectionManager[] ConnectionManagers { get; set; }
    }
}
