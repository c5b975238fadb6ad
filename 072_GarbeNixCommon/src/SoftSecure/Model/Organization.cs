/*
 * Holds an organization name and maps it to an 'org' element with the name in attribute 'n'.
 */
using System;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    public class Organization : IXElementSerializable
    {
        private string _Name;

        public Organization() { }

        /// <summary>
        /// Rejects both null and empty names with ArgumentNullException; the parameterless
        /// constructor and the setter make no such check.
        /// </summary>
        public Organization(string name)
        {
            if (string.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");

            Name = name;

        }

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public XElement ToXElement()
        {
            return new XElement("org", Name.ToXAttribute("n"));
        }

        public void FromXElement(XElement element)
        {
            Name = element.GetChildAttributeValue("n");
        }
    }
}
