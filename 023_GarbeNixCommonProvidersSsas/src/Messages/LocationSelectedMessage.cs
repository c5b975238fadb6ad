using System.Diagnostics.CodeAnalysis;
using GarbeNix.UI.Sql.Enums;

namespace GarbeNix.Common.Providers.Ssas.Messages
{
    /// <summary>
    /// Message sent to SSAS editor views when Location has been 
    /// checked / selected, to make sure frontend is in sink with
    /// whatever checkbox is set in backend.
    /// </summary>
    public class LocationSelectedMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LocationSelectedMessage"/> class.
        /// </summary>
        /// <param name="type">Type of Location.</param>
        public LocationSelectedMessage(Ssas2016LocationType type)
        {
            // The type is fixed at construction; the private setter keeps receivers from changing
            // a message that other listeners may also get.
            Type = type;
        }

        /// <summary>
        /// Gets the type.
        /// </summary>
        /// <value>The location type.</value>
        [SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods",
            Justification = "Not confusing for such a simple object.")]
        public Ssas2016LocationType Type { get; private set; }
    }
}
