/*
 * Exception type whose constructors hand the message and optional inner exception straight to the
 * base Exception.
 */
using System;
using System.Runtime.Serialization;
namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    [global::System.Serializable]
    public class RestDestinationBufferHandlerException : Exception
    {
        public RestDestinationBufferHandlerException() { }

        public RestDestinationBufferHandlerException(string message)
            : base(message)
        { }

        /// <summary>
        /// Rebuilds the message and other base state from serialized data; together with the
        /// Serializable attribute this allows deserialization.
        /// </summary>
        protected RestDestinationBufferHandlerException(SerializationInfo info, StreamingContext context) : base(info, context) { }

        public RestDestinationBufferHandlerException(string message, Exception innerException)
            : base(message, innerException)
        { }
    }
}
