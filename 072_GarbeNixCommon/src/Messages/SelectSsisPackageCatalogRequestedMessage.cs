/*
 * Requests selection of an SSIS package catalog; it carries only the sender.
 */
namespace GarbeNix.Common.Messages {
    public sealed class SelectSsisPackageCatalogRequestedMessage {
        public SelectSsisPackageCatalogRequestedMessage(object sender) {
            Sender = sender;
        }

        public object Sender { get; private set; }
    }
}
