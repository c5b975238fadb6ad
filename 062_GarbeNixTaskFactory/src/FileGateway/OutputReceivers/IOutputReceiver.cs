/*
 * Sink for rows given as name/value pairs, taking valid and invalid rows through separate methods,
 * plus Close.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.FileGateway.OutputReceivers
{
    public interface IOutputReceiver
    {
        void ReceiveValidRow(ICollection<KeyValuePair<string, object>> row);
        void ReceiveInvalidRow(ICollection<KeyValuePair<string, object>> row);
        void Close();
    }
}
