/*
 * Signals a request for the currently selected items; it carries no data.
 */
namespace GarbeNix.Common.Messages {
    public class SelectedItemsRequestedMessage {
        
    }
}
