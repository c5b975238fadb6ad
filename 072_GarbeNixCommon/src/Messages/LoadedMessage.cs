/*
 * Message with an optional object payload. The parameterless constructor chains to the other one
 * with null, so Payload is then null.
 */
namespace GarbeNix.Common.Messages
{
    public class LoadedMessage
    {
        public LoadedMessage() 
            : this(null)
        {
        }

        public LoadedMessage(object payload)
        {
            this.Payload = payload;
        }

        public object Payload { get; private set; }
    }
}
