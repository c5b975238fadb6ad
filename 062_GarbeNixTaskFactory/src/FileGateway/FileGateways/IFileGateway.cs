/*
 * Validates rows, with an overload that sends the results to a given output receiver.
 */
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;

namespace GarbeNix.TaskFactory.FileGateway.FileGateways
{
    public interface IFileGateway
    {
        void ValidateRows();
        void ValidateRows(IOutputReceiver receiver);
    }
}
