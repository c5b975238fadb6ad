/*
 * Message carrying a sequence of PackageLocation values. The sequence reference is stored as given
 * and exposed through a privately set property.
 */
namespace GarbeNix.Common.Messages
{
    using System.Collections.Generic;
    using Enums;

    public class PackageLocationsPostedMessage
    {
        public PackageLocationsPostedMessage(IEnumerable<PackageLocation> packageLocations)
        {
            this.PackageLocations = packageLocations;
        }

        public IEnumerable<PackageLocation> PackageLocations { get; private set; }
    }
}
