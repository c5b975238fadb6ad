/*
 * A Feature that carries a string and returns it from both the HashableValue and DisplayValue
 * overrides.
 */
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.SoftSecure.Model
{
    /// <summary>
    /// Contains a <see cref="string"/> value.
    /// </summary>
    public class StringFeature : Feature
    {
        private string _Value;

        public StringFeature() { }

        public StringFeature(string name, string value)
            : base(name)
        {
            Value = value;
        }

        public string Value
        {
            get { return _Value; }
            private set { _Value = value; }
        }

        protected override string HashableValue
        {
            get { return Value; }
        }

        public override string DisplayValue
        {
            get { return Value; }
        }

        /// <summary>
        /// The 'v' attribute is added first, then WriteXElement adds the base Feature data to the
        /// same element. FromXElement reads the base data before the value.
        /// </summary>
        public override XElement ToXElement()
        {
            XElement element = new XElement("sf", Value.ToXAttribute("v"));
            WriteXElement(element);
            return element;
        }

        public override void FromXElement(XElement element)
        {
            ReadXElement(element);
            Value = element.GetChildAttributeValue("v");
        }
    }
}
