/*
 * Reads a Parameters element by deserializing each child on its own as a Parameter with
 * XmlSerializer. The child's raw XML text is kept on the object, so that Parameter.GetXml can
 * later return the full original element. The list starts empty in the constructor and grows only
 * while reading.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    [XmlRoot("Parameters", Namespace = XmlNamespaces.Ssis)]
    public class ProjectParameters : IXmlSerializable {
        public List<Parameter> Parameters { get; set; }

        public XmlSchema GetSchema() {
            return null;
        }

        public ProjectParameters() {
            Parameters = new List<Parameter>();
        }

        public void ReadXml(XmlReader reader) {
            if(reader == null) {
                throw new ArgumentNullException("reader");
            }

            // An empty element has no children and no end tag, so the reader steps past it and the
            // list stays empty.
            bool wasEmpty = reader.IsEmptyElement;

            reader.Read();
            if(wasEmpty) {
                return;
            }

            XmlSerializer parameterSerializer = new XmlSerializer(typeof(Parameter));

            while(reader.NodeType != XmlNodeType.EndElement) {
                // ReadOuterXml returns the whole child element and moves the reader to the node
                // after it, which is what advances the loop.
                string outerXml = reader.ReadOuterXml();

                System.IO.StringReader stringReader = new System.IO.StringReader(outerXml);
                Parameter parameter = (Parameter)parameterSerializer.Deserialize(stringReader);
                parameter.OuterXml = outerXml;

                Parameters.Add(parameter);
            }
            // Consumes the Parameters end tag so that the calling reader continues with the next
            // sibling.
            reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter writer) {
            throw new NotImplementedException();
        }
    }
}
