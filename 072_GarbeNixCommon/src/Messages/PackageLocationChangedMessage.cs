/*
 * Message pairing a PackageLocation value with the FileSystemObject for the selected location
 * item. The assignments omit the this prefix, which works because the parameter names differ from
 * the property names in case.
 */
namespace GarbeNix.Common.Messages
{
    using Enums;
    using Wrappers;

    public class PackageLocationChangedMessage
    {
        public PackageLocationChangedMessage(PackageLocation packageLocation, FileSystemObject selectedLocationItem)
        {
            PackageLocation = packageLocation;
            SelectedLocationItem = selectedLocationItem;
        }

        public PackageLocation PackageLocation { get; private set; }

        public FileSystemObject SelectedLocationItem { get; private set; }
    }
}
