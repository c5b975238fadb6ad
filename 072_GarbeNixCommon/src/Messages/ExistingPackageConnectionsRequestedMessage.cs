/*
 * Message carrying one PackageLocation value, fixed at construction through a private setter.
 */
namespace GarbeNix.Common.Messages
{
    using Enums;

    public class ExistingPackageConnectionsRequestedMessage
    {
        public ExistingPackageConnectionsRequestedMessage(PackageLocation location)
        {
            this.Location = location;
        }

        public PackageLocation Location { get; private set; }
    }
}
