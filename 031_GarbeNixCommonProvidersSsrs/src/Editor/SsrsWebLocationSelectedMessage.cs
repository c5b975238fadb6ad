/*
 * Messenger payload holding a WebLocation, whose fields the receiver copies into a fresh web
 * location.
 */
using GarbeNix.Common.ResourceLocations;

namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    internal class SsrsWebLocationSelectedMessage
    {
        public SsrsWebLocationSelectedMessage(WebLocation location)
        {
            Location = location;
        }

        public Location Location { get; private set; }
    }
}
