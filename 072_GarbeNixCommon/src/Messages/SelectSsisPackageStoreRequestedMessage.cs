/*
 * Requests selection of an SSIS package store and carries only the object that sent it.
 */
namespace GarbeNix.Common.Messages {
    public class SelectSsisPackageStoreRequestedMessage {
        public SelectSsisPackageStoreRequestedMessage(object sender) {
            Sender = sender;
        }

        public object Sender { get; private set; }
    }
}
