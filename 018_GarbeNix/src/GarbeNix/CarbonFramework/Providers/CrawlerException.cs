using System;
using System.Runtime.Serialization;

namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// The exception that is thrown when a crawler error occurs.
    /// </summary>
    [Serializable]
    public class CrawlerException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CrawlerException"/> class.
        /// </summary>
        public CrawlerException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CrawlerException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <exception cref="ArgumentNullException">Raised when <paramref name="message"/> is <see langword="null"/> or empty.</exception>
        public CrawlerException(string message) : base(message)
        {
            // The base constructor has already run when this check fires, so a null or empty
            // message is rejected only after the exception object is built.
            if (string.IsNullOrEmpty(message))
            {
                throw new ArgumentNullException("message");
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CrawlerException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="innerException">The inner exception.</param>
        /// <exception cref="ArgumentNullException">Raised when <paramref name="message"/> is <see langword="null"/> or empty.</exception>
        public CrawlerException(string message, Exception innerException) : base(message, innerException)
        {
            // Same rule as the single-message constructor; the inner exception may still be null.
            if (string.IsNullOrEmpty(message))
            {
                throw new ArgumentNullException("message");
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CrawlerException"/> class.
        /// </summary>
        /// <param name="serializationInfo">The serialization info.</param>
        /// <param name="context">The context.</param>
        protected CrawlerException(SerializationInfo serializationInfo, StreamingContext context) : base(serializationInfo, context)
        {
        }
    }
}
