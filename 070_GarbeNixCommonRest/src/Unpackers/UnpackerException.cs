/*
 * Signals unpacking failures, such as a missing zero column or an unusable regex group index.
 */
namespace GarbeNix.Common.Rest.Unpackers
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    public class UnpackerException : Exception
    {
        public UnpackerException()
        {
        }

        public UnpackerException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        public UnpackerException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Rebuilds the exception from serialized data, as the Serializable attribute requires.
        /// </summary>
        protected UnpackerException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
