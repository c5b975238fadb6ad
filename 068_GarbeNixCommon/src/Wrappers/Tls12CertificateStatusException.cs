/*
 * Exception type whose message carries a status text; each of the four constructors only forwards
 * to the matching Exception constructor.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Wrappers
{
    [Serializable]
    public class Tls12CertificateStatusException : Exception
    {
        public Tls12CertificateStatusException()
        {
        }

        /// <summary>
        /// The status string becomes the exception's Message.
        /// </summary>
        public Tls12CertificateStatusException(string status)
            : base(status)
        {
        }

        public Tls12CertificateStatusException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Deserialization constructor, used with the Serializable attribute for runtime
        /// serialization.
        /// </summary>
        protected Tls12CertificateStatusException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
        }
    }
}
