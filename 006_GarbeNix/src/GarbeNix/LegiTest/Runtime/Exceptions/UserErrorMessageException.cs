namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    using GarbeNix.LegiTest.Runtime.Properties;

    /// <summary>
    /// Thrown when an error occurs that should bubble up directly to the user.
    /// </summary>
    /// <remarks>Not intended for general consumption.</remarks>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "Not intended for general consumption.")]
    public class UserErrorMessageException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the UserErrorMessageException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext reference.</param>
        protected UserErrorMessageException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
        }

        /// <summary>
        /// Initializes a new instance of the UserErrorMessageException class.
        /// </summary>
        /// <param name="message">The message that describes the reason for the exception.</param>
        /// <param name="innerException">The exception that is the cause of the current exception, or a null reference if no inner exception is specified.</param>
        public UserErrorMessageException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
