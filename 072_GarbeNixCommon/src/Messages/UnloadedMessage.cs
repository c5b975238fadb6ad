/*
 * Signals an unload; the message has no members and carries no data.
 */
namespace GarbeNix.Common.Messages {
    public class UnloadedMessage {
        
    }
}
