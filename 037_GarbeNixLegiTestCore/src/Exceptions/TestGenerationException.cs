using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Core.Exceptions
{
    /// <summary>
    /// Represents an error encountered during .NET code generation.
    /// </summary>
    [Serializable]
    public class TestGenerationException : Exception
    {
        /// <summary>
        /// Allows deserialization of exception
        /// </summary>
        /// <param name="serializationInfo"> Serialization info</param>
        /// <param name="context"> Serialization context</param>
        protected TestGenerationException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // The base constructor runs first and already rejects a null info, so this check only
            // runs after that.
            if (serializationInfo == null)
            {
                throw new ArgumentNullException(nameof(serializationInfo));
            }
        }

        /// <summary>
        /// Initializes a new instance of the TestGenerationException class with no exception message.
        /// </summary>
        public TestGenerationException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the TestGenerationException class.
        /// </summary>
        /// <param name="message">Exception message.</param>
        public TestGenerationException(string message)
            : base(message)
        {
            // An empty message is rejected as well as a null one, so every message-carrying
            // instance has text. The exception raised is ArgumentNullException even for an empty
            // string.
            if (string.IsNullOrEmpty(message))
            {
                throw new ArgumentNullException(nameof(message));
            }
        }

        /// <summary>
        /// Initializes a new instance of the TestGenerationException class.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="innerException">A reference to another exception.</param>
        public TestGenerationException(string message, Exception innerException)
            : base(message, innerException)
        {
            // Same rule as the single-message constructor: a null or empty message throws
            // ArgumentNullException before the instance is usable.
            if (string.IsNullOrEmpty(message))
            {
                throw new ArgumentNullException(nameof(message));
            }
        }

        /// <summary>
        /// Initializes a new instance of the TestGenerationException class.
        /// </summary>
        /// <param name="elementName">Problem code element name.</param>
        /// <param name="elementTypeName">Problem code element type name.</param>
        /// <param name="innerException">A reference to another exception.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "Handled.")]
        public TestGenerationException(string elementName, string elementTypeName, Exception innerException)
            : base(string.Format(CultureInfo.InvariantCulture, "Error while generating {0} '{1}':", elementTypeName, elementName), innerException)
        {
            // The message is formatted before these checks run, so a null name would already have
            // been written as blank into the text. The checks then reject it anyway.
            if (string.IsNullOrEmpty(elementName))
            {
                throw new ArgumentNullException(nameof(elementName));
            }

            if (string.IsNullOrEmpty(elementTypeName))
            {
                throw new ArgumentNullException(nameof(elementTypeName));
            }
        }
    }
}
