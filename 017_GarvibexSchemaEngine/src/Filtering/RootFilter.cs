/*
 * Top of a filter tree: a compound filter that adds a name and a stored inheritance setting, so
 * callers can test with Matches(entry) or Matches(difference) without passing inheritance. It
 * saves itself to a file and loads itself from one through RootFilterSerializer. It writes its
 * name, inheritance and mode as attributes before the child elements. It can render the whole tree
 * as an indented text description, and filters compare equal by name alone, ignoring case.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.SchemaElements;

using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;

namespace Garvibex.SchemaEngine.Filtering
{
    [Serializable]
    [XmlRoot("RootFilter")]
    public class RootFilter : CompoundFilter
    {
        #region Fields

        private string _name;
        private FilterInheritance _inheritance;

        #endregion

        #region Constructors

        public RootFilter()
            : base() { }

        public RootFilter(
            string name,
            FilterMode mode,
            FilterInheritance inheritance)
            : this(name, mode, inheritance, null) { }

        public RootFilter(
            string name,
            FilterMode mode,
            FilterInheritance inheritance,
            IEnumerable<FilterElement> elements)
        {
            // Fields are set directly here, so constructing a filter raises no Updated event,
            // unlike the Name and Inheritance setters.
            _name = name;
            Mode = mode;
            _inheritance = inheritance;
            if (elements != null)
            {
                elements.Each(this.ChildElements.Add);
            }
        }

        #endregion

        #region Abstract Overrides

        [XmlIgnore]
        protected override string LogicalDescriptionInternal
        {
            // Produces the mode name, a colon, then the inheritance name.
            get { return string.Concat(Mode, ":", _inheritance); }
        }

        #endregion

        #region Public Properties

        [XmlIgnore]
        public string LogicalFilterTreeDescription
        {
            get
            {
                var recursor = new Recursor<FilterElement>();
                var builder = new StringBuilder();
                // PreRecurseItem gets the builder back as e.Tag and appends one description per
                // visited element.
                recursor.PreRecurseItem += PreRecurseItem;
                recursor.RecurseWithTopLevelEvents(this, builder);
                return builder.ToString();
            }
        }

        private void PreRecurseItem(
            object sender,
            PreRecurseEventArgs<FilterElement> e)
        {
            var builder = (StringBuilder)e.Tag;
            if (e.Level > 0)
            {
                // Indentation is two spaces per level: level 0 gets none and level 3 gets six.
                builder.Append(' ', e.Level * 2);
            }
            builder.Append(e.Item.LogicalDescription);
        }

        #endregion

        #region Public Methods

        public bool Matches(SysEntry entry)
        {
            // The stored inheritance is passed to the two-argument Matches inherited from the
            // base, which does the actual test.
            return this.Matches(entry, _inheritance);
        }

        public bool Matches(SchemaDifference difference)
        {
            return this.Matches(difference, _inheritance);
        }

        #endregion

        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                // Changing the name raises Updated so listeners can react; the Inheritance setter
                // below does the same.
                this.OnUpdated();
            }
        }

        public FilterInheritance Inheritance
        {
            get { return _inheritance; }
            set
            {
                _inheritance = value;
                this.OnUpdated();
            }
        }

        public void WriteToXml(string fileName)
        {
            var serializer = new RootFilterSerializer();
            // The file is overwritten rather than appended to, and is written as UTF-8.
            using (var writer = new StreamWriter(fileName, false, Encoding.UTF8))
            {
                serializer.Serialize(writer, this);
            }
        }

        public static RootFilter ReadFromXml(string fileName)
        {
            var serializer = new RootFilterSerializer();
            using (var reader = new StreamReader(fileName))
            {
                return (RootFilter)serializer.Deserialize(reader);
            }
        }

        protected override void WriteXmlInternal(XmlWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // The version attribute is always written as 1, formatted with the invariant culture.
            writer.WriteAttributeString("version", 1.ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("name", _name);
            writer.WriteAttributeString("inheritance", _inheritance.ToString());
            writer.WriteAttributeString("mode", Mode.ToString());

            this.WriteChildElements(writer);
        }

        protected override void ReadXmlInternal(XmlReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // A missing name attribute leaves the name null.
            _name = reader["name"];

            // Attributes are read before ReadStartElement moves the reader past the start tag. A
            // missing or empty inheritance or mode keeps the current value. A name that is not a
            // member of the enum makes Enum.Parse throw.
            var inheritance = reader["inheritance"];
            if (!string.IsNullOrEmpty(inheritance))
            {
                _inheritance = (FilterInheritance)Enum.Parse(typeof(FilterInheritance), inheritance);
            }

            var mode = reader["mode"];
            if (!string.IsNullOrEmpty(mode))
            {
                Mode = (FilterMode)Enum.Parse(typeof(FilterMode), mode);
            }

            reader.ReadStartElement();
            this.ReadChildElements(reader);
            // Any nodes left after the children are skipped up to this element's end tag, which is
            // then consumed so the reader ends just past the filter; at end of input, where
            // NodeType is None, there is nothing to consume.
            while (reader.NodeType != XmlNodeType.None && reader.NodeType != XmlNodeType.EndElement)
            {
                reader.Skip();
            }
            if (reader.NodeType != XmlNodeType.None)
            {
                reader.ReadEndElement();
            }
        }

        #region Hash and Equality

        public override bool Equals(object obj)
        {
            if (obj == null || this.GetType() != obj.GetType())
            {
                return false;
            }
            // Filters named Default and default are equal, but the types must match exactly, so a
            // subclass instance never equals a plain RootFilter.
            return string.Equals(_name, ((RootFilter)obj)._name, StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            // The hash uses the same case-insensitive comparer as Equals, so equal filters hash
            // alike, and a null name hashes to 0.
            return _name == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode(_name);
        }

        #endregion
    }
}
