/*
 * Posts the selected locations with their sender, both of which are fixed at construction.
 */
using System.Collections.Generic;
using GarbeNix.Common.ResourceLocations;

namespace GarbeNix.Common.Messages {
    public class SelectedLocationsPostedMessage {
        public SelectedLocationsPostedMessage(object sender, IEnumerable<Location> selectedItems) {
            SelectedItems = selectedItems;
            Sender = sender;
        }

        public IEnumerable<Location> SelectedItems { get; private set; }
        public object Sender { get; private set; }
        /// <summary>
        /// Instance is not set by the constructor and stays null until it is assigned.
        /// </summary>
        public string Instance { get; set; }
    }
}
