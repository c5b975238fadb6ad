/*
 * Reads a Properties element into a name-to-value dictionary through custom XML deserialization.
 * Each Property child contributes its Name attribute, looked up in the SSIS namespace, as the key
 * and its text content as the value. Any other child element is skipped whole.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    public class Properties : Dictionary<string, string>, IXmlSerializable {
        public XmlSchema GetSchema() {
            return null;
        }

        public void ReadXml(XmlReader reader) {
            if(reader == null) {
                throw new System.ArgumentNullException("reader");
            }

            // An empty Properties element has no end tag, so the reader steps past it and the
            // dictionary stays empty.
            bool isEmpty = reader.IsEmptyElement;

            reader.Read();

            if(isEmpty) {
                return;
            }

            while(reader.NodeType != XmlNodeType.EndElement) {
                if(reader.LocalName == "Property") {
                    var name = reader.GetAttribute("Name", XmlNamespaces.Ssis);
                    // ReadString leaves the reader on the end tag, which ReadEndElement then
                    // consumes; a self-closing Property has no end tag and is stepped past instead.
                    bool isEmptyProperty = reader.IsEmptyElement;
                    var value = reader.ReadString();

                    // Dictionary.Add throws if the same Name appears twice or if the Name
                    // attribute is missing, because duplicate and null keys are rejected.
                    Add(name, value);
                    if(isEmptyProperty) {
                        reader.Read();
                    }
                    else {
                        reader.ReadEndElement();
                    }
                }
                else {
                    reader.Skip();
                }
            }
            // Consumes the Properties end tag so that the calling serializer resumes at the next
            // sibling.
            reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter writer) {
            throw new System.NotImplementedException();
        }
    }
}
