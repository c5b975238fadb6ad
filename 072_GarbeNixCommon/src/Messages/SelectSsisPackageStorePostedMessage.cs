/*
 * Reports a chosen SSIS package store instance name together with its sender; both are set once in
 * the constructor.
 */
namespace GarbeNix.Common.Messages
{
    public class SelectSsisPackageStorePostedMessage
    {
        public SelectSsisPackageStorePostedMessage(object sender,string instance)
        {
            Sender = sender;
            Instance = instance;
        }
        public object Sender { get; private set; }
        public string Instance { get; private set; }
    }
}
