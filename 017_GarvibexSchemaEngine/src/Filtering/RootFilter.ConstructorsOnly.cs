using System;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Enumerations.Filtering;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Represents a <see cref="CompoundFilter"/> that is intended to be the root filter.
    /// </summary>
    [XmlRoot("RootFilter")]
    [Serializable()]
    public class RootFilter : CompoundFilter
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RootFilter"/> class.
        /// </summary>
        public RootFilter()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RootFilter"/> class.
        /// </summary>
        /// <param name="name">The filter name.</param>
        public RootFilter(String name)
            : base(name)
        {
        }
    }
}
