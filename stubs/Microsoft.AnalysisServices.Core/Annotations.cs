// Stands in for the annotations of Analysis Services AMO (Microsoft.AnalysisServices.Core): a named XML value
// kept on any component.
using System.Xml;

namespace Microsoft.AnalysisServices
{
    public enum AnnotationVisibility
    {
        None,
        SchemaRowset,
    }

    public class Annotation : ModelComponent
    {
        public Annotation()
        {
        }

        public Annotation(string name, string value)
        {
            Name = name;
            Value = value == null ? null : new XmlDocument().CreateTextNode(value);
        }

        public Annotation(string name, XmlNode value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }

        public XmlNode Value { get; set; }

        public AnnotationVisibility Visibility { get; set; }

        internal override string CollectionKey => Name;

        internal override string CollectionName => Name;
    }

    public class AnnotationCollection : ModelComponentCollection<Annotation>
    {
        public AnnotationCollection(ModelComponent parent) : base(parent)
        {
        }

        public Annotation Add(string name, string value) => Add(new Annotation(name, value));
    }
}
