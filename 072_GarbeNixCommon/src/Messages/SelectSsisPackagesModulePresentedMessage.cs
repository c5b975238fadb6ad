/*
 * Announces that an SSIS package selection module was shown. It identifies that module instance by
 * a Guid and also carries the sender of the notice.
 */
using System;

namespace GarbeNix.Common.Messages
{
    public class SelectSsisPackagesModulePresentedMessage
    {
        public SelectSsisPackagesModulePresentedMessage(object sender,Guid selectSsisPackagesInstanceId)
        {
            SelectSsisPackagesInstanceId = selectSsisPackagesInstanceId;
            Sender = sender;
        }
        public Guid SelectSsisPackagesInstanceId { get; private set; }
        public object Sender { get; private set; }
    }
}
