using System.Collections.Generic;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Interfaces
{
    /// <summary>
    /// A schema object that can be a parent of constraint objects.
    /// </summary>
    public interface IConstrainableObject : IEntry
    {
        /// <summary>
        /// Gets the constraint collection for this constrainable object. 
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute]
        IEnumerable<SysConstraint> Constraints { get; }
    }
}
