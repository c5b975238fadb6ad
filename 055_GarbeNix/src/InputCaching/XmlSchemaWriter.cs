using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Schema;

namespace InputCaching
{
    /// <summary>
    /// Writes an XML document shaped by a schema: the root element named by the qualified name (found by
    /// its local name when the namespace does not match), each declared attribute with an empty value,
    /// and the child elements of sequences and alls, and the first particle of a choice, once each.
    /// Simple content is left empty. A type met again below itself is not expanded a second time.
    /// </summary>
    internal class XmlSchemaWriter
    {
        private readonly XmlSchema _schema;
        private readonly XmlQualifiedName _rootElement;
        private readonly HashSet<XmlSchemaType> _expanding = new HashSet<XmlSchemaType>();

        public XmlSchemaWriter(XmlSchema schema, XmlQualifiedName rootElement)
        {
            _schema = schema;
            _rootElement = rootElement;
        }

        public void Write(XmlWriter writer)
        {
            var set = new XmlSchemaSet { XmlResolver = null };
            set.Add(_schema);
            set.Compile();

            var elements = set.GlobalElements.Values.Cast<XmlSchemaElement>().ToList();
            var root = elements.FirstOrDefault(e => e.QualifiedName == _rootElement)
                       ?? elements.FirstOrDefault(e => e.QualifiedName.Name == _rootElement.Name)
                       ?? elements.FirstOrDefault();

            writer.WriteStartDocument();
            if (root != null)
            {
                WriteElement(writer, root);
            }
            writer.WriteEndDocument();
        }

        private void WriteElement(XmlWriter writer, XmlSchemaElement element)
        {
            var name = element.QualifiedName.IsEmpty ? element.RefName : element.QualifiedName;
            writer.WriteStartElement(name.Name, name.Namespace);

            var complexType = element.ElementSchemaType as XmlSchemaComplexType;
            if (complexType != null && _expanding.Add(complexType))
            {
                foreach (XmlSchemaAttribute attribute in complexType.AttributeUses.Values)
                {
                    writer.WriteAttributeString(attribute.QualifiedName.Name, attribute.QualifiedName.Namespace, string.Empty);
                }

                WriteParticle(writer, complexType.ContentTypeParticle);
                _expanding.Remove(complexType);
            }

            writer.WriteEndElement();
        }

        private void WriteParticle(XmlWriter writer, XmlSchemaParticle particle)
        {
            var element = particle as XmlSchemaElement;
            if (element != null)
            {
                WriteElement(writer, element);
                return;
            }

            var choice = particle as XmlSchemaChoice;
            if (choice != null)
            {
                var first = choice.Items.OfType<XmlSchemaParticle>().FirstOrDefault();
                if (first != null)
                {
                    WriteParticle(writer, first);
                }
                return;
            }

            var group = particle as XmlSchemaGroupBase;
            if (group != null)
            {
                foreach (var item in group.Items.OfType<XmlSchemaParticle>())
                {
                    WriteParticle(writer, item);
                }
            }
        }
    }
}
