/*
 * Holds one named endpoint parameter with its value and a required flag, and can copy itself
 * through ICloneable. The parameterless constructor leaves every property at its default, and the
 * two-argument constructor marks the parameter as not required.
 */
using System;
using System.Threading.Tasks;
using System.Xml.Serialization;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    [Serializable]
    public class EndpointParameterWithValue : ICloneable
    {
        #region costructors
        public EndpointParameterWithValue()
        { 
        }
        public EndpointParameterWithValue(string name, object value)
            : this(name, value, false)
        { 
        }
        public EndpointParameterWithValue(string name, object value, bool required)
        {
            Name = name;
            Value = value;
            Required = required;
        }
        #endregion
        #region properties
        public string Name { get; set; }
        public object Value { get; set; }
        public bool Required { get; set; }
        /// <summary>
        /// Kept out of XML serialization, so Description is lost on an XML round trip although
        /// Clone keeps it.
        /// </summary>
        [XmlIgnore()]
        public string Description { get; set; }
        #endregion
        #region interface implementations
        public object Clone()
        {
            // Shallow copy: the clone points at the same Value object.
            return new EndpointParameterWithValue(Name, Value, Required)
            {
                Description = Description
            };
        }
        #endregion
    }
}
