/*
 * Holds one named endpoint parameter with a value and a Required flag. The two-argument
 * constructor sets Required to false. Clone builds a new instance with the same four property
 * values, so the Value object reference is shared, not duplicated.
 */
using System;
using System.Xml.Serialization;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    [Serializable]
    public class EndpointParameterWithValue : ICloneable
    {
        public EndpointParameterWithValue()
        {
            
        }

        public EndpointParameterWithValue(string name, object value):this(name, value, false)
        {
        }

        public EndpointParameterWithValue(string name, object value, bool required)
        {
            Name = name;
            Value = value;
            Required = required;
        }
        
        public string Name {get;set; }

        public object Value { get; set; }

        public bool Required { get; set; }

        /// <summary>
        /// Excluded from XML serialization, so it is lost on an XmlSerializer round trip, although
        /// Clone keeps it.
        /// </summary>
        [XmlIgnore]
        public string Description { get; set; }

        public object Clone()
        {
            return new EndpointParameterWithValue(Name, Value, Required) { Description = Description };
        }
    }
}
