using System.Xml;
using System.Xml.Linq;

namespace GarbeNix.Common.Serialization
{
    /// <summary>
    /// An entity that can be persisted as a System.Xml.Linq.XElement
    /// </summary>
    public interface IXElementSerializable
    {
        /// <summary>
        /// Returns an <see cref="XElement"/> that represents this instance.
        /// </summary>
        XElement ToXElement();

        /// <summary>
        /// Creates an entity based on the provided <see cref="XElement"/>.
        /// </summary>
        /// <param name="element">The <see cref="XElement"/> to deserialize from.</param>
        void FromXElement(XElement element);
    }
}
