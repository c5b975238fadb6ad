namespace GarbeNix.CarbonFramework.ExpressionEval
{
    using System;
    using System.Globalization;
    using System.Runtime.Serialization;

    /// <summary>
    ///   <see cref="Exception"/> that indicates a failure to parse a path selector.
    /// </summary>
    [Serializable]
    public class PathParseException : Exception
    {
        /// <summary>
        ///   Initializes a new instance of the <see cref="PathParseException" /> class.
        /// </summary>
        public PathParseException()
        {
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="PathParseException" /> class.
        /// </summary>
        /// <param name="errorMessage">
        ///   The error message.
        /// </param>
        /// <param name="tokens">
        ///   The tokens.
        /// </param>
        public PathParseException(string errorMessage, params object[] tokens)
            : base(string.Format(CultureInfo.CurrentCulture, errorMessage, tokens))
        {
            // The base message is already formatted before this check runs, so a null errorMessage
            // can fail inside string.Format before this ArgumentNullException is reached.
            if (string.IsNullOrEmpty(errorMessage))
            {
                throw new ArgumentNullException("errorMessage");
            }
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="PathParseException" /> class.
        /// </summary>
        /// <param name="errorMessage">
        ///   The error message.
        /// </param>
        /// <exception cref="ArgumentNullException">
        ///   <paramref name="errorMessage" /> is <see langword="null"/> or an empty string.
        /// </exception>
        public PathParseException(string errorMessage)
            : base(errorMessage)
        {
            // Null and empty messages are both rejected, so every instance built this way carries
            // some text.
            if (string.IsNullOrEmpty(errorMessage))
            {
                throw new ArgumentNullException("errorMessage");
            }
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="PathParseException" /> class.
        /// </summary>
        /// <param name="errorMessage">
        ///   The error message.
        /// </param>
        /// <param name="innerException">
        ///   The inner Exception.
        /// </param>
        /// <exception cref="ArgumentNullException">
        ///  <paramref name="errorMessage" /> is <see langword="null"/> or an empty string.
        /// </exception>
        public PathParseException(string errorMessage, Exception innerException)
            : base(errorMessage, innerException)
        {
            // The same rule applies when wrapping an inner exception: the message must not be null
            // or empty.
            if (string.IsNullOrEmpty(errorMessage))
            {
                throw new ArgumentNullException("errorMessage");
            }
        }

        /// <summary>
        ///   Initializes a new instance of the <see cref="PathParseException" /> class.
        /// </summary>
        /// <param name="serializationInfo">
        ///   The info.
        /// </param>
        /// <param name="context">
        ///   The context.
        /// </param>
        protected PathParseException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
        }
    }
}
