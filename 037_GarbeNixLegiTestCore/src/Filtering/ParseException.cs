namespace GarbeNix.LegiTest.Core.Filtering
{
    using System;
    using System.Globalization;
    using System.Runtime.Serialization;

    /// <summary>
    /// Defines the exception that is thrown when the LegiTest Filtering grammar cannot be parsed.
    /// </summary>
    [Serializable]
    public class ParseException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ParseException" /> class.
        /// </summary>
        public ParseException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParseException" /> class.
        /// </summary>
        /// <param name="serializationInfo">The serialization information.</param>
        /// <param name="context">The context.</param>
        protected ParseException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParseException" /> class with a specified error message and values to include in the error message.
        /// </summary>
        /// <param name="errorMessage">The message that describes the error.</param>
        /// <param name="tokens">The values to include in the error message.</param>
        public ParseException(string errorMessage, params object[] tokens)
            : base(string.Format(CultureInfo.CurrentCulture, errorMessage, tokens))
        {
            // The message is formatted in the base call before this check runs, so a null format
            // string fails inside string.Format first.
            if (string.IsNullOrEmpty(errorMessage))
            {
                throw new ArgumentNullException("errorMessage");
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParseException" /> class with a specified error message.
        /// </summary>
        /// <param name="errorMessage">The message that describes the error.</param>
        public ParseException(string errorMessage)
            : base(errorMessage)
        {
            // An empty message is refused so every ParseException carries some text.
            if (string.IsNullOrEmpty(errorMessage))
            {
                throw new ArgumentNullException("errorMessage");
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParseException" /> class with a specified error message.
        /// </summary>
        /// <param name="errorMessage">The message that describes the error.</param>
        /// <param name="innerException">The exception that is the cause of the current exception, or null if no inner exception is specified.</param>
        public ParseException(string errorMessage, Exception innerException)
            : base(errorMessage, innerException)
        {
            // The same non-empty rule applies when wrapping another exception.
            if (string.IsNullOrEmpty(errorMessage))
            {
                throw new ArgumentNullException("errorMessage");
            }
        }
    }
}
