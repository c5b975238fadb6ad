/*
 * Carries a chosen SSAS 2016 location type, set once by the constructor; the private setter stops
 * other classes from changing it.
 */
using System.Diagnostics.CodeAnalysis;
using GarbeNix.UI.Sql.Enums;

namespace GarbeNix.Common.Providers.Ssas2016.Messages
{
    public class Ssas2016LocationSelectedMessage
    {
        public Ssas2016LocationSelectedMessage(Ssas2016LocationType type)
        {
            Type = type;
        }

        [SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods",
            Justification = "Not confusing for such a simple object.")]
        public Ssas2016LocationType Type { get; private set; }
    }
}
