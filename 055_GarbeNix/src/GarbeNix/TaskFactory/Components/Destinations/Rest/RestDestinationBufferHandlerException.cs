/*
 * Exception raised by the REST destination buffer handler when a header value cannot be filled or
 * a failed call must fail the component. It keeps the standard constructors, including the
 * serialization one.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    [Serializable]
    public class RestDestinationBufferHandlerException : Exception
    {
        public RestDestinationBufferHandlerException()
        {
        }

        public RestDestinationBufferHandlerException(string message) : base(message)
        {
        }

        protected RestDestinationBufferHandlerException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public RestDestinationBufferHandlerException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
