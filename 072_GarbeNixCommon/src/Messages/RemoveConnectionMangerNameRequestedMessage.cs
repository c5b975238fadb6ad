/*
 * Message with no data, so its type alone carries the signal.
 */
namespace GarbeNix.Common.Messages
{
    public class RemoveConnectionMangerNameRequestedMessage
    {
        public RemoveConnectionMangerNameRequestedMessage()
        {
        }
    }
}
