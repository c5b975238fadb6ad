/*
 * Posts the selected file system objects along with the package location they came from. The
 * constructor sets only the items, the sender and the location.
 */
using System.Collections.Generic;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Messages {
    public class SelectedItemsPostedMessage {
        public SelectedItemsPostedMessage(object sender, IEnumerable<FileSystemObject> selectedItems, PackageLocation packageLocation) {
            PackageLocation = packageLocation;
            SelectedItems = selectedItems;
            Sender = sender;
        }

        public PackageLocation PackageLocation { get; set; }
        public IEnumerable<FileSystemObject> SelectedItems { get; private set; }
        public object Sender { get; private set; }
        /// <summary>
        /// The connection details from here down are not set by the constructor. They stay null or
        /// false until a caller assigns them through their public setters.
        /// </summary>
        public string Instance { get; set; }
        public bool IsWindowsAuthentication { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public bool IsTrustedConnection { get; set; }
        public string DatabaseName { get; set; }
    }
}
