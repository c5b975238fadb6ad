using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// The exception that is thrown when unsecured certificates are being reported from a service
    /// to the connector. 
    /// </summary>
    [Serializable]
    public class Tls12CertificateStatusException : Exception
    {
        /// <summary>
        /// Construct a TLS 1.2 certificate status exception.
        /// </summary>
        public Tls12CertificateStatusException()
        { }

        /// <summary>
        /// Construct a TLS 1.2 status exception with a Status message.
        /// </summary>
        /// <param name="status"></param>
        public Tls12CertificateStatusException(string status)
            : base(status)
        { }

        /// <summary>
        /// Construct a TLS 1.2 certificate status exception with a message and inner exception.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="innerException">Inner exception.</param>
        public Tls12CertificateStatusException(string message, Exception innerException)
            : base(message, innerException)
        { }

        /// <summary>
        /// Construct a TLS 1.2 certificate Status exception with serialization info.
        /// </summary>
        /// <param name="serializationInfo">Serialization info.</param>
        /// <param name="context">Streaming context.</param>
        protected Tls12CertificateStatusException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        { }
    }
}
