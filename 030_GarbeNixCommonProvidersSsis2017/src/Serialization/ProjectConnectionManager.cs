/*
 * Maps the root ConnectionManager element of a connection manager document in the Dts namespace.
 * It reads only the ObjectName and CreationName attributes, both qualified with that namespace.
 */
using System.Xml.Serialization;

namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    [XmlRoot("ConnectionManager", Namespace = "www.microsoft.com/SqlServer/Dts")]
    public class ProjectConnectionManager {
        [XmlAttribute(Namespace = "www.microsoft.com/SqlServer/Dts", Form = System.Xml.Schema.XmlSchemaForm.Qualified)]
        public string ObjectName { get; set; }

        [XmlAttribute(Namespace = "www.microsoft.com/SqlServer/Dts", Form = System.Xml.Schema.XmlSchemaForm.Qualified)]
        public string CreationName { get; set; }
    }
}
