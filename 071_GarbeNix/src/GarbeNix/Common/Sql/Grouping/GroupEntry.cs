/*
 * Represents a named group of connection-string registrations with a folded flag, and converts it
 * to and from XML. ToXElement writes a "Group" element holding a "Registrations" child with one
 * "Registration" element per entry, plus groupName and folded attributes. FromXElement reads the
 * same layout back. The XElement constructor first builds an empty, unfolded group and then loads
 * into it.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Sql.Grouping
{
    public class GroupEntry : IXElementSerializable
    {
        private string _groupName;
        private IList<string> _registrations;

        public GroupEntry(string groupName, bool folded)
        {
            Registrations = new List<string>();
            GroupName = groupName;
            Folded = folded;
        }

        public GroupEntry()
            : this(string.Empty, false)
        {
        }

        internal GroupEntry(XElement element)
            : this()
        {
            FromXElement(element);
        }

        public bool Folded { get; set; }

        public string GroupName
        {
            get { return _groupName; }
            set { _groupName = value; }
        }

        public IList<string> Registrations
        {
            get { return _registrations; }
            private set { _registrations = value; }
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }

            // Only the first "Registrations" child is read. The value of each of its child
            // elements is taken whatever that element is named.
            var registrations = element.Elements("Registrations").FirstOrDefault();

            if (registrations != null)
            {
                // New values are appended to the existing list, so loading into an entry that
                // already has registrations keeps the old ones and can repeat them.
                registrations.Elements().Each(x => Registrations.Add(x.Value));
            }

            element.StoreChildAttribute("groupName", x => GroupName = x);
            element.ParseChildAttribute("folded", XAttributeParsers.Boolean(x => Folded = x));
        }

        public XElement ToXElement()
        {
            var registrationsElement = new XElement("Registrations");
            Registrations.Each(registration => registrationsElement.Add(new XElement("Registration", registration)));

            return new XElement("Group",
                registrationsElement,
                GroupName.ToXAttribute("groupName"),
                Folded.ToXAttribute("folded")
                );
        }
    }
}
