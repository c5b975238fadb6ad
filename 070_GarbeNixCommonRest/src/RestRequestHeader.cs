using System;
using System.IO;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Diagnostics.CodeAnalysis;
using System.Xml.Linq;

namespace GarbeNix.Common.Rest
 {
    /// <summary>
    /// Name and value of a header sent with a REST request
    /// </summary>
    public class RestRequestHeader : INotifyPropertyChanged
     {
        /// <summary>
        /// Serialization version.
        /// 
        /// Only Deserialize calling code should know the version, and only the Serialize should write this version
        /// </summary>
        private const int SerializationVersion = 1;

        private string _value;
        
        /// <summary>
        /// The name and value for the RESTful API header
        /// </summary>
        /// <param name="name">the name of the header</param>
        /// <param name="value">the value</param>
        public RestRequestHeader(string name, string value)
         {
            _name = name;
            _value = value;
         }

        /// <summary>
        /// Uses empty strings, so a default header never has null parts.
        /// </summary>
        public RestRequestHeader()
        {
            _name = string.Empty;
            _value = string.Empty;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private string _name;
        public string Name
         {
            get
            {
                return this._name;
            }

            set
            {
                _name = value;

                OnPropertyChanged("Name");
            }
        }        

        public string Value
         {
            get
            {
                return this._value;
            }

            set
            {
                _value = value;

                OnPropertyChanged("Value");
            }
        }

        /// <summary>
        /// Serializes this object out to the given Writer object.
        /// </summary>
        /// <param name="writer">The binary writer to use to serialize this object.</param>
        public void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Layout is an Int32 version followed by Name and Value as length-prefixed strings,
            // and Deserialize must read them in the same order. BinaryWriter throws
            // ArgumentNullException if Name or Value is null.
            writer.Write(SerializationVersion);
            writer.Write(Name);
            writer.Write(Value);
        }

        /// <summary>
        /// Deserializes an object from the given binary reader.
        /// </summary>
        /// <param name="reader">The binary reader.</param>
        /// <returns>Deserialized object</returns>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "RestRequestHeader")]
        public static RestRequestHeader Deserialize(BinaryReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            int deserializationVersion = reader.ReadInt32();
            // Any positive version is read with the version 1 layout; zero or a negative version
            // throws InvalidDataException.
            if (deserializationVersion > 0)
            {
                var name = reader.ReadString();
                var value = reader.ReadString();

                return new RestRequestHeader(name, value);
            }
            else
            {
                throw new InvalidDataException(
                    String.Format(CultureInfo.InvariantCulture,
                    "Could not deserialize RestRequestHeader instance with serialization version of {0}",
                    deserializationVersion));
            }
        }

        public static RestRequestHeader FromXElement(XElement element)
        {
            RestRequestHeader retVal = new RestRequestHeader();
            // A null element gives a header with empty name and value.
            if (element == null)
            {
                return retVal;
            }

            // Both attributes must be present; a missing one makes Attribute return null, and
            // reading .Value then throws NullReferenceException.
            retVal.Name = element.Attribute("Name").Value;
            retVal.Value = element.Attribute("Value").Value;

            return retVal;
        }

        public XElement ToXElement()
        {
            // A null Value is written as "", so it comes back as "" after FromXElement. Name is
            // not coalesced, and XAttribute throws on null.
            XElement element = new XElement("RestRequestHeader",
                new XAttribute("Name", Name),
                new XAttribute("Value", (Value ?? string.Empty)));

            return element;
        }

        protected virtual void OnPropertyChanged(String propertyName)
        {
            // The null-conditional call reads the delegate once, so a handler removed between the
            // check and the call cannot cause a NullReferenceException.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
