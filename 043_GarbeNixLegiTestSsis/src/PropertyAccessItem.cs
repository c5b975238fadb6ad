/*
 * Holds one property access entry (display name, path, value or resource key, and type name) with
 * an IsInvalid flag that can change and notifies listeners. The four data fields are set once in
 * the constructor. The entry converts to and from an XML element named "PropertyAccessItem" that
 * uses the attributes name, path, value and typeName.
 */
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Ssis
{
    public class PropertyAccessItem : NotifyPropertyChangedObject
    {
        /// <summary>
        /// Not written to XML; it starts false and is set from outside the class.
        /// </summary>
        private bool _isInvalid;

        public PropertyAccessItem(string name, string path, string valueOrResourceKey, string typeName)
        {
            Name = name;
            Path = path;
            ValueOrResourceKey = valueOrResourceKey;
            TypeName = typeName;
        }

        #region Properties

        public bool IsInvalid
        {
            get
            {
                return _isInvalid;
            }
            set
            {
                // Raises PropertyChanged only when the value actually changes.
                if (_isInvalid == value)
                {
                    return;
                }

                _isInvalid = value;
                RaisePropertyChanged("IsInvalid");
            }
        }

        public string Path { get; private set; }
        public string Name { get; private set; }
        public string ValueOrResourceKey { get; private set; }
        public string TypeName { get; private set; }

        #endregion

        #region Operations

        public static PropertyAccessItem ConvertFromXElement(XElement element)
        {
            // Reads the four attributes through GetChildAttributeValue; the new item's IsInvalid
            // starts false.
            string name = element.GetChildAttributeValue("name");
            string path = element.GetChildAttributeValue("path");
            string value = element.GetChildAttributeValue("value");
            string typeName = element.GetChildAttributeValue("typeName");

            return new PropertyAccessItem(name, path, value, typeName);
        }

        public XElement ConvertToXElement()
        {
            XElement xmlElement = new XElement("PropertyAccessItem");

            // Null fields are left out, so only non-null members become attributes, in the order
            // name, path, value, typeName.
            if (Name != null)
            {
                xmlElement.Add(Name.ToXAttribute("name"));
            }

            if (Path != null)
            {
                xmlElement.Add(Path.ToXAttribute("path"));
            }

            if (ValueOrResourceKey != null)
            {
                xmlElement.Add(ValueOrResourceKey.ToXAttribute("value"));
            }

            if (TypeName != null)
            {
                xmlElement.Add(TypeName.ToXAttribute("typeName"));
            }

            return xmlElement;
        }

        #endregion
    }
}
